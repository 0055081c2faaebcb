/*
 * Dialog that collects an SQL Server login and tests it before closing. The constructor fills the
 * controls from the SqlLogin it is given, and the refresh button asks that object to fill the
 * server list. Anmelden writes the controls back into the same object and asks it to validate the
 * connection; the dialog closes with OK only on success. Abbrechen, or Esc, closes it with Cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MDESyncConfig
{
    /// <summary>
    /// Administrative SQL Server login: server, authentication, user and password. OK only closes
    /// the dialog once a connection with these values succeeds; the values go into the login
    /// passed in.
    /// </summary>
    public partial class frmSqlServerAnmeldung : Form
    {
        private readonly SqlLogin _sqlLogin;
        private readonly bool _isDebugMode;

        public frmSqlServerAnmeldung(ref SqlLogin sqlLogin, bool isDebugMode)
        {
            InitializeComponent();
            this._sqlLogin = sqlLogin;
            this._isDebugMode = isDebugMode;
            this.Text = MDESyncConfig.Properties.Resources.AppName;
            this.cboSqlServerName.Text = sqlLogin.SqlServerName;
            // The list holds a single entry, so index 0 is the only choice, and login never reads
            // the selection.
            this.cboServerauthentifizierung.SelectedIndex = 0;
            this.txtUser.Text = sqlLogin.SqlUser;
            this.txtPW.Text = sqlLogin.SqlPwd;
        }

        /// <summary>
        /// Any exception while listing servers shows a warning instead of propagating, and the
        /// finally block restores the cursor either way. On success the list drops down so a server
        /// can be picked at once.
        /// </summary>
        private void cmdRefreshSQLServerList_Click(object sender, EventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                this._sqlLogin.GetSqlServers(ref cboSqlServerName, false, false);
                this.cboSqlServerName.DroppedDown = true;
            }
            catch (Exception)
            {
                MessageBox.Show(MDESyncConfig.Properties.Resources.sqlServerNotAvailable, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        private void btnAnmelden_Click(object sender, EventArgs e)
        {
            // Only an empty name is rejected; a name of spaces goes on to the connection test. The
            // message is built from the label, e.g. "SQL-Servername ungültig".
            if (string.IsNullOrEmpty(this.cboSqlServerName.Text))
            {
                MessageBox.Show(string.Format("{0} ungültig", this.lblSqlServerName.Text), this.Text);
                return;
            }
            this._sqlLogin.SqlServerName = this.cboSqlServerName.Text;
            this._sqlLogin.SqlAuthModus = MdeSyncConst.ServerAuthentifizierungsModi.SqlServerAuthentifizierung;
            this._sqlLogin.SqlUser = this.txtUser.Text;
            this._sqlLogin.SqlPwd = this.txtPW.Text;
            Cursor.Current = Cursors.WaitCursor;
            // The login already holds the typed values here, so it keeps them even when the test
            // fails and the dialog stays open for another try.
            bool ok = this._sqlLogin.validateSqlDBConnection(false);
            Cursor.Current = Cursors.Default;
            if (ok)
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void InitializeComponent()
        {
            this.lblSqlServerName = new Label();
            this.cboSqlServerName = new ComboBox();
            this.cmdRefreshSQLServerList = new Button();
            this.lblSqlAuthMode = new Label();
            this.cboServerauthentifizierung = new ComboBox();
            this.lblUserInfo = new Label();
            this.txtUser = new TextBox();
            this.lblPWInfo = new Label();
            this.txtPW = new TextBox();
            this.btnAnmelden = new Button();
            this.btnAbbrechen = new Button();
            this.SuspendLayout();
            this.lblSqlServerName.SetBounds(12, 15, 150, 21);
            this.lblSqlServerName.Text = "SQL-Servername";
            this.cboSqlServerName.SetBounds(165, 12, 220, 21);
            this.cboSqlServerName.Name = "cboSqlServerName";
            this.cmdRefreshSQLServerList.SetBounds(390, 11, 30, 23);
            this.cmdRefreshSQLServerList.Text = "...";
            this.cmdRefreshSQLServerList.Click += new EventHandler(this.cmdRefreshSQLServerList_Click);
            this.lblSqlAuthMode.SetBounds(12, 45, 150, 21);
            this.lblSqlAuthMode.Text = "Authentifizierung";
            this.cboServerauthentifizierung.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboServerauthentifizierung.Items.AddRange(new object[] { "SQL Server-Authentifizierung" });
            this.cboServerauthentifizierung.SetBounds(165, 42, 220, 21);
            this.lblUserInfo.SetBounds(12, 75, 150, 21);
            this.lblUserInfo.Text = "Benutzername";
            this.txtUser.SetBounds(165, 72, 220, 21);
            this.txtUser.Name = "txtUser";
            this.lblPWInfo.SetBounds(12, 105, 150, 21);
            this.lblPWInfo.Text = "Kennwort";
            this.txtPW.SetBounds(165, 102, 220, 21);
            this.txtPW.Name = "txtPW";
            this.txtPW.PasswordChar = '*';
            this.btnAnmelden.SetBounds(165, 140, 105, 27);
            this.btnAnmelden.Name = "btnAnmelden";
            this.btnAnmelden.Text = "Anmelden";
            this.btnAnmelden.Click += new EventHandler(this.btnAnmelden_Click);
            this.btnAbbrechen.SetBounds(280, 140, 105, 27);
            this.btnAbbrechen.Text = "Abbrechen";
            this.btnAbbrechen.Click += new EventHandler(this.btnAbbrechen_Click);
            this.AcceptButton = this.btnAnmelden;
            this.CancelButton = this.btnAbbrechen;
            this.ClientSize = new Size(435, 180);
            this.Controls.AddRange(new Control[] { this.lblSqlServerName, this.cboSqlServerName, this.cmdRefreshSQLServerList, this.lblSqlAuthMode,
                this.cboServerauthentifizierung, this.lblUserInfo, this.txtUser, this.lblPWInfo, this.txtPW, this.btnAnmelden, this.btnAbbrechen });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmSqlServerAnmeldung";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
        }

        private Label lblSqlServerName;
        private ComboBox cboSqlServerName;
        private Button cmdRefreshSQLServerList;
        private Label lblSqlAuthMode;
        private ComboBox cboServerauthentifizierung;
        private Label lblUserInfo;
        private TextBox txtUser;
        private Label lblPWInfo;
        private TextBox txtPW;
        private Button btnAnmelden;
        private Button btnAbbrechen;
    }
}
