/*
 * Edits the settings of a service that is configured through an .exe.config file and SQL Server
 * logins, and starts and stops that service. Startup runs in three steps: the constructor starts a
 * splash screen thread, frmMain_Load calls InitializeFormObjects, and InitializeFormObjects builds
 * the MdeSyncConfig through InitializeConfig, asks for an administrative SQL login and then fills
 * the controls with Data2Form. All later work goes through the shared _syncConfig. Validated
 * handlers copy each edited control into it and read the stored value back into the control.
 * Saving checks the settings, writes the configuration, prepares the sync databases and can
 * restart the service.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using System.Net;
using System.Reflection;
using System.Security.Principal;
using System.ServiceProcess;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;

namespace MDESyncConfig
{
    public partial class frmMain : Form
    {
        #region private-attributes

        // private attributes
        private string _appName = string.Empty;
        /// <summary>
        /// Resource-supplied file names of the service's config file and executable;
        /// InitializeConfig joins them to the current directory.
        /// </summary>
        private string _hostExeConfig = string.Empty;
        private string _hostExe = string.Empty;

        /// <summary>
        /// Opened by LoadConfig from the mapped config file, then handed to ReadConfig when loading
        /// and to SaveConfig when saving.
        /// </summary>
        private Configuration _configuration;
        private string _configFileName = string.Empty;
        private string _serviceExeFileName = string.Empty;
        /// <summary>
        /// The single settings object that every handler reads and writes; it is assigned in
        /// InitializeConfig's finally block, so it is set even when loading fails.
        /// </summary>
        private MdeSyncConfig _syncConfig = null;
        /// <summary>
        /// Chooses between a plain message box and the splash screen thread at startup, and is
        /// passed to the login dialog.
        /// </summary>
        private bool _isDebugMode = false;
        SplashScreenThreaded.SplashScreenForm _sf = new SplashScreenThreaded.SplashScreenForm();

        #endregion

        #region Form-Events

        #region constructor
        /// <summary>
        /// Hides the form and starts the splash screen before InitializeComponent; the form is
        /// shown again only at the end of frmMain_Load.
        /// </summary>
        public frmMain()
        {
            //-- 1/3 of the startup process
            this.Hide();
            if (_isDebugMode)
                MessageBox.Show("Konfigurator wird gestartet...");
            else
            {
                // The splash screen runs on its own thread, and IsBackground keeps that thread
                // from holding the process open after the form closes.
                Thread t = new Thread(new ThreadStart(SplashScreenThreaded.SplashScreen.ShowSplashScreen));
                t.IsBackground = true;
                t.Start();
            }

            InitializeComponent();

        }
        #endregion

        #region frmMain_Load
        /// <summary>
        /// Second startup step. It runs the full initialisation and either shows and activates the
        /// form or, when an exception occurs, reports it and closes the form.
        /// </summary>
        private void frmMain_Load(object sender, EventArgs e)
        {
            //-- 2/3 of startup process
            bool initError = false;
            try
            {
                SplashScreenThreaded.SplashScreen.UdpateCaptionText(MDESyncConfig.Properties.Resources.AppName);

                // InitializeFormObjects returns true or throws, so failures reach the catch block
                // below rather than this branch.
                if (!this.InitializeFormObjects())
                {
                    //-- leave form open
                    initError = true;
                    return;
                }

                //-- 3/3 end of startup process
                this.Show();  // MUST HAPPEN PRIOR TO TERMINATING SPLASH SCREEN (switches parent thread)
                SplashScreenThreaded.SplashScreen.CloseSplashScreen(); // NOTE: this instruction is executed last

            }
            catch (Exception ex)
            {
                // Marking the failure keeps the finally block from activating a form that Close is
                // about to dispose.
                initError = true;
                // NOTE: this instruction is executed last
                SplashScreenThreaded.SplashScreen.CloseSplashScreen();
                string bye = MDESyncConfig.Properties.Resources.programExit;
                string caption = MDESyncConfig.Properties.Resources.AppName;
                // The exception text and the resource farewell text are separated by a blank line;
                // Close then ends the form and the application.
                MessageBox.Show(string.Format("{0} \n\n{1}", ex.Message, bye), caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                Close();
            }
            finally
            {
                // Every path through the method reaches this call, including the early return.
                SplashScreenThreaded.SplashScreen.CloseSplashScreen();
                if (!initError)
                    this.Activate();

            }
        }
        #endregion

        #region button-klick-events
        /// <summary>
        /// Save workflow: check the form's settings, optionally confirm saving despite a failed SQL
        /// check, write the config, prepare the sync databases and the secure-connection
        /// reservation, then offer a service restart. Any failed step sets missingDatabases, which
        /// keeps the form open with an error note instead of exiting.
        /// </summary>
        private void btnSpeichern_Click(object sender, EventArgs e)
        {
            bool missingDatabases = false;
            string strMessage = string.Empty;
            // Status text shown while the save runs; it is replaced by a success or error note at
            // the end.
            this.txtUpdateInfo.Text = "Scripte werden ausgeführt...";
            try
            {
                // einstellungenPruefen already shows its own message, so the save just stops here.
                if (!this.einstellungenPruefen(this._syncConfig))
                    return;

                if (this._syncConfig.ServiceSqlLogin.SqlAuthModus == MdeSyncConst.ServerAuthentifizierungsModi.SqlServerAuthentifizierung)
                {
                    // The first check is made with true; when it fails, it is repeated with false
                    // and the flag records the failure for the question below.
                    bool dbcheck = this._syncConfig.ServiceSqlLogin.validateSqlDBConnection(true);
                    if (!dbcheck)
                    {
                        missingDatabases = true;
                        dbcheck = this._syncConfig.ServiceSqlLogin.validateSqlDBConnection(false);
                    }

                    //-- kein Datenbankabgleich, wenn Datenbanken oder Benutzer fehlen
                    if (missingDatabases)
                    {
                        // Resource texts hold the two characters backslash and n as line markers;
                        // Replace turns them into real line breaks, so "A\nB" is shown on two
                        // lines.
                        strMessage = MDESyncConfig.Properties.Resources.saveConfigWithoutValidation;
                        strMessage = strMessage.Replace(@"\n", Environment.NewLine);
                        // Cancel is the default button, and any answer except Yes ends the save
                        // before anything is written.
                        if (MessageBox.Show(strMessage, _appName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question,
                            MessageBoxDefaultButton.Button3) != DialogResult.Yes)
                            return;
                        // Saving was confirmed despite the failed check, so this failure no longer
                        // counts as an error for the final message.
                        missingDatabases = false;
                    }
                }

                //-- Lege die Konfiguration fest
                if (!this._syncConfig.SaveConfig(this._configuration))
                    return;

                //-- Abfrage ob Datenbankeneslisten gefüllt sind?
                DataTable dt = this._syncConfig.GetSyncDatenbanken();
                // With no sync databases the user is only informed; this is not counted as an
                // error.
                if (dt == null || dt.Rows.Count == 0)
                {
                    strMessage = MDESyncConfig.Properties.Resources.noDatabasesDefined;
                    strMessage = strMessage.Replace(@"\n", Environment.NewLine);
                    MessageBox.Show(strMessage, _appName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    //-- Bereite die Syncdatenbanken vor
                    if (!this._syncConfig.UpdateSyncDatabases())
                        missingDatabases = true;
                }

                // The reservation is updated only when a secure connection is configured; a
                // failure there is counted like a database failure.
                if (_syncConfig.IsSichereVerbindung)
                {
                    if (!this._syncConfig.UpdateNameSpaceReservationForUser())
                        missingDatabases = true;
                }

                // The error case adds a second resource text behind a literal backslash-n, which
                // the Replace below turns into a line break too.
                if (!missingDatabases)
                    strMessage = MDESyncConfig.Properties.Resources.syncConfigChanged_RestartService;
               else
                {
                    strMessage = MDESyncConfig.Properties.Resources.prepareDatabasesFailed;
                    strMessage = strMessage + @"\n" + MDESyncConfig.Properties.Resources.sync_RestartServiceWithError;
                }
                strMessage = strMessage.Replace(@"\n", Environment.NewLine);
                // Only Yes restarts the service; No and Cancel skip the restart but still reach
                // the exit or error note below.
                if (MessageBox.Show(strMessage, _appName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    //-- Starte Dienst neu
                    try
                    {
                        // Only a running service is stopped here; every other state is left
                        // unchanged.
                        switch (this._syncConfig.GetDiensStatus())
                        {
                            case System.ServiceProcess.ServiceControllerStatus.Running:
                                this._syncConfig.DienstStop();
                                break;
                            case System.ServiceProcess.ServiceControllerStatus.Stopped:
                                break;
                            case System.ServiceProcess.ServiceControllerStatus.StartPending:
                                break;
                            case System.ServiceProcess.ServiceControllerStatus.StopPending:
                                break;
                            case System.ServiceProcess.ServiceControllerStatus.Paused:
                                break;
                            case System.ServiceProcess.ServiceControllerStatus.PausePending:
                                break;
                            case System.ServiceProcess.ServiceControllerStatus.ContinuePending:
                                break;
                        }
                        // The status is read again, so the service is started only if it is
                        // stopped now; a service still in a pending or paused state is not
                        // started.
                        if (this._syncConfig.GetDiensStatus() == System.ServiceProcess.ServiceControllerStatus.Stopped)
                            this._syncConfig.DienstStart();

                    }
                    catch (Exception ex)
                    {
                        // The flag is set before rethrowing; the outer catch then shows the
                        // message and the form stays open.
                        missingDatabases = true;
                        throw ex;
                    }
                }
                // Without errors the application exits directly after the restart question.
                if (!missingDatabases)
                {
                    this.txtUpdateInfo.Text = "Ausführung beendet.";
                    Application.Exit();
                }
                else
                {
                    this.txtUpdateInfo.Text = "Es sind Fehler bei der Ausführung aufgetreten. Bitte korrigieren.";
                }
            }
            catch (Exception ex)
            {
                // The inner exception's message, when present, goes on its own line below the
                // outer one.
                strMessage = ex.Message;
                if (ex.InnerException != null && ex.InnerException.Message != null)
                {
                    strMessage += Environment.NewLine;
                    strMessage += ex.InnerException.Message;
                }
                MessageBox.Show(strMessage, _appName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Checks the service login and then reloads the sync database grid with the current
        /// settings.
        /// </summary>
        private void btnVerbindungTest_Click(object sender, EventArgs e)
        {
            bool isOk = this._syncConfig.ServiceSqlLogin.validateSqlDBConnection(false);
            RefreshSyncDatabasesGrid(this._syncConfig);
        }

        /// <summary>
        /// The settings are checked and saved first; when either step fails, the service is not
        /// started.
        /// </summary>
        private void btnDienstStart_Click(object sender, EventArgs e)
        {
            if (!this.einstellungenPruefen(this._syncConfig))
                return;

            if (!this._syncConfig.SaveConfig(this._configuration))
                return;

            this._syncConfig.DienstStart();
            // With false, a failure to read the service status is also reported in a message box.
            this.refreshBtnDienstStatus(false);
        }

        private void btnDienstStop_Click(object sender, EventArgs e)
        {
            this._syncConfig.DienstStop();
            this.refreshBtnDienstStatus(false);
        }

        /// <summary>
        /// Handler of a button that the designer creates hidden.
        /// </summary>
        private void btnURLtest_Click(object sender, EventArgs e)
        {
            this._syncConfig.ValidateServiceUrl(false);
        }
        #endregion

        #region checkbox-Events
        /// <summary>
        /// The protocol is switched in the config first, and the controls then follow the resulting
        /// IsSichereVerbindung value, not the checkbox value.
        /// </summary>
        private void chkSichereVerbindung_CheckedChanged(object sender, EventArgs e)
        {
            this._syncConfig.ChangeIpProtokoll(chkSichereVerbindung.Checked);
            enableControlsForSichereVerbindung(this._syncConfig.IsSichereVerbindung);
            refreshBtnDienstStatus(true);
        }
        #endregion

        #region cboSqlServerName
        /// <summary>
        /// Fills the server box from the administrative login and opens its list; any exception is
        /// shown as server-not-available, and the cursor is reset in every case.
        /// </summary>
        private void cmdRefreshSQLServerList_Click(object sender, EventArgs e)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                this._syncConfig.AdminSqlLogin.GetSqlServers(ref cboSqlServerName, false, false);
                this.cboSqlServerName.DroppedDown = true;
            }
            catch (Exception)
            {
                MessageBox.Show(MDESyncConfig.Properties.Resources.sqlServerNotAvailable, _appName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }
        #endregion

        #region cboDatenbank

        /// <summary>
        /// Loads the databases on the first click only while the list is empty; with true, the
        /// refresh runs without messages.
        /// </summary>
        private void cboDatenbank_Click(object sender, EventArgs e)
        {
            //-- Wenn noch keine Datenbanken drin, versuch neu einzulesen
            if (this.cboDatenbank.Items.Count == 0)
                this.refreshDatenbanken(true);
        }

        private void cboDatenbank_TextChanged(object sender, EventArgs e)
        {
        }

        private void cboDatenbank_Validating(object sender, CancelEventArgs e)
        {
        }

        private void cboDatenbank_Validated(object sender, EventArgs e)
        {
            // The comparison keeps the grid from reloading when the text did not change.
            if (this._syncConfig.ServiceSqlLogin.DatabaseName != this.cboDatenbank.Text)
            {
                this._syncConfig.ServiceSqlLogin.DatabaseName = this.cboDatenbank.Text;
                // The text is read back from the property so the box shows the value the login
                // actually holds.
                this.cboDatenbank.Text = this._syncConfig.ServiceSqlLogin.DatabaseName;
                RefreshSyncDatabasesGrid(_syncConfig);
            }
        }
        #endregion

        #region cboIPAdressModus
        /// <summary>
        /// Only enables or disables the IP field here; the mode itself is stored in the Validated
        /// handler.
        /// </summary>
        private void cboIPAdressModus_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.enableControlsForIPAddress();
        }

        private void cboIPAdressModus_Validated(object sender, EventArgs e)
        {
            // Index 0 means the local-host mode and index 1 a chosen address, matching the two
            // designer items; the display is refreshed only when the mode really changes.
            if (cboIPAdressModus.SelectedIndex == 0)
            {
                if (this._syncConfig.ServiceIPAdressModus != MdeSyncConst.ServiceIPAdressModi.UseLocalHost)
                {
                    this._syncConfig.ServiceIPAdressModus = MdeSyncConst.ServiceIPAdressModi.UseLocalHost;
                    // Redraws the whole network section, which shows "localhost" in the IP field
                    // in this mode.
                    this.Data2FormSubIPAdress(this._syncConfig);
                }
            }
            else if (cboIPAdressModus.SelectedIndex == 1)
            {
                if (this._syncConfig.ServiceIPAdressModus != MdeSyncConst.ServiceIPAdressModi.UseIPAddress)
                {
                    this._syncConfig.ServiceIPAdressModus = MdeSyncConst.ServiceIPAdressModi.UseIPAddress;
                    this.Data2FormSubIPAdress(this._syncConfig);
                }
            }
        }

        private void cboIPAdressModus_Validating(object sender, CancelEventArgs e)
        {
        }
        #endregion

        #region cboServerauthentifizierung
        private void cboServerauthentifizierung_SelectedValueChanged(object sender, EventArgs e)
        {
          
        }

        /// <summary>
        /// The box has a single item, so index 0 always enables the user and password fields.
        /// </summary>
        private void cboServerauthentifizierung_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.enableControlsForSqlUser();
        }

        private void cboServerauthentifizierung_Validated(object sender, EventArgs e)
        {
            // Index 0 is the box's only item, SQL Server authentication.
            if (cboServerauthentifizierung.SelectedIndex == 0)
                this._syncConfig.ServiceSqlLogin.SqlAuthModus = MdeSyncConst.ServerAuthentifizierungsModi.SqlServerAuthentifizierung;

            // Rewrites every SQL field from the config, including user and password.
            this.Data2FormSubSql(this._syncConfig);
        }
        #endregion

        #region cboSqlServerName

        /// <summary>
        /// A changed server name reloads the database list without messages and then the sync grid,
        /// both of which depend on the server.
        /// </summary>
        private void cboSqlServerName_Validated(object sender, EventArgs e)
        {
            if (this._syncConfig.ServiceSqlLogin.SqlServerName != cboSqlServerName.Text)
            {
                this._syncConfig.ServiceSqlLogin.SqlServerName = this.cboSqlServerName.Text;
                this.cboSqlServerName.Text = this._syncConfig.ServiceSqlLogin.SqlServerName;
                // refreshDatenbanken reads the server name from the box, so the box text is set
                // before it is called.
                this.refreshDatenbanken(true);
                RefreshSyncDatabasesGrid(_syncConfig);
            }
        }
        #endregion

        #region cmdCancel
        /// <summary>
        /// Exits without saving; edits already copied into _syncConfig are not written to the file.
        /// </summary>
        private void cmdCancel_Click(object sender, EventArgs e)
        {
            Application.Exit();
        }
        #endregion

        #region txtIP
        /// <summary>
        /// An address is required only in the chosen-address mode; setting Cancel keeps the focus
        /// in the field until a valid address is typed.
        /// </summary>
        private void txtIP_Validating(object sender, CancelEventArgs e)
        {

            //-- wenn ausgewählte IP-Adresse enthalten sein soll, muss gültige IP-Adresse vorliegen
            if (this._syncConfig.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseIPAddress)
            {
                if (!this.IsValidIP(this.txtIP.Text))
                {
                    MessageBox.Show(MDESyncConfig.Properties.Resources.IPAddressInvalid, _appName);
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// A valid address updates the config and refreshes the service status silently; the field
        /// is then always rewritten from the stored address, so text that does not parse is
        /// replaced by it, or cleared when none is stored.
        /// </summary>
        private void txtIP_Validated(object sender, EventArgs e)
        {
            if (this.IsValidIP(txtIP.Text))
                if (this._syncConfig.IPAddress != IPAddress.Parse(txtIP.Text))
                {
                    this._syncConfig.IPAddress = IPAddress.Parse(txtIP.Text);
                    this.refreshBtnDienstStatus(true);
                }
            if (this._syncConfig.IPAddress == null)
                this.txtIP.Text = null;
            else
                this.txtIP.Text = this._syncConfig.IPAddress.ToString();
        }
        #endregion

        #region cmdRefreshDatabaseList
        /// <summary>
        /// Unlike the combo box click, this refresh always runs and shows messages, then opens the
        /// list.
        /// </summary>
        private void cmdRefreshDatabaseList_Click(object sender, EventArgs e)
        {
            this.refreshDatenbanken(false);
            this.cboDatenbank.DroppedDown = true;
        }

        #endregion

        #region txtPort

        /// <summary>
        /// int.TryParse allows surrounding spaces, so " 8080 " stores 8080 and the field then shows
        /// "8080"; text that does not parse leaves the stored port in place.
        /// </summary>
        private void txtPort_Validated(object sender, EventArgs e)
        {
            int myPort = 0;
            if (int.TryParse(this.txtPort.Text, out myPort))
            {
                this._syncConfig.Port = myPort;
                this.refreshBtnDienstStatus(true);
            }
            this.txtPort.Text = this._syncConfig.Port.ToString();
        }

        /// <summary>
        /// Only checks that the text is an integer; "-5" passes here and is rejected later by
        /// einstellungenPruefen, which requires a port above 0.
        /// </summary>
        private void txtPort_Validating(object sender, CancelEventArgs e)
        {
            int myPort = 0;
            if (!int.TryParse(this.txtPort.Text, out myPort))
            {
                MessageBox.Show(string.Format("{0} ungültig", this.lblPort.Text), _appName);
                e.Cancel = true;
            }
        }

        #endregion

        #region txtUser
        /// <summary>
        /// Copied into the service login as typed, including an empty text; einstellungenPruefen
        /// rejects an empty user when saving.
        /// </summary>
        private void txtUser_Validated(object sender, EventArgs e)
        {
            this._syncConfig.ServiceSqlLogin.SqlUser = this.txtUser.Text;
        }
        #endregion

        #region txtPW
        private void txtPW_Validated(object sender, EventArgs e)
        {
            this._syncConfig.ServiceSqlLogin.SqlPwd = this.txtPW.Text;
        }

        #endregion

        #endregion

        #region-Methoden

        /// <summary>
        /// Reads the settings, requires the administrative SQL login, fills the form and reads the
        /// service status. It returns true on success; any failure is rethrown as an
        /// ApplicationException with the inner message attached.
        /// </summary>
        private bool InitializeFormObjects()
        {
            SplashScreenThreaded.SplashScreen.UdpateStatusText("Starte Konfigurator...");
            _appName = MDESyncConfig.Properties.Resources.AppName;
            _hostExeConfig = MDESyncConfig.Properties.Resources.HostExeConfig;
            _hostExe = MDESyncConfig.Properties.Resources.HostExe;
            this._syncConfig = null;
            // These two locals are not read afterwards in this method.
            Assembly thisExe = System.Reflection.Assembly.GetExecutingAssembly();
            AssemblyName appName = thisExe.GetName();

            this.Text = _appName;
            try
            {
                SplashScreenThreaded.SplashScreen.UdpateStatusText("Lese Konfiguration...");
                bool configInitOk = this.InitializeConfig();
                // The admin login starts with the service's server name, when one is configured,
                // as its server name.
                SqlLogin adminSqlLogin = new SqlLogin();

                if (configInitOk)
                {
                    if (this._syncConfig.ServiceSqlLogin != null)
                        if (!String.IsNullOrEmpty(this._syncConfig.ServiceSqlLogin.SqlServerName))
                            adminSqlLogin.SqlServerName = this._syncConfig.ServiceSqlLogin.SqlServerName;
                }
                // Cancelling the login dialog aborts startup with the login-required message.
                if (ShowAdminSqlLoginDialog(ref adminSqlLogin, this._isDebugMode) == DialogResult.OK)
                {
                    this._syncConfig.AdminSqlLogin = adminSqlLogin;
                }
                else
                    throw new ApplicationException(MDESyncConfig.Properties.Resources.loginRequired);

                // After login, the admin's server name wins: a different service server name is
                // overwritten with it.
                if (configInitOk)
                {

                    if (this._syncConfig.AdminSqlLogin != null)
                        if (!String.IsNullOrEmpty(this._syncConfig.AdminSqlLogin.SqlServerName))
                            if (this._syncConfig.ServiceSqlLogin != null)
                                if (this._syncConfig.ServiceSqlLogin.SqlServerName != this._syncConfig.AdminSqlLogin.SqlServerName)
                                    this._syncConfig.ServiceSqlLogin.SqlServerName = this._syncConfig.AdminSqlLogin.SqlServerName;
                }


                // Data2Form must run after the login is set, because the grid refresh inside it
                // needs AdminSqlLogin.
                this.Data2Form(this._syncConfig);
                SplashScreenThreaded.SplashScreen.UdpateStatusText("Lese Dienststatus...");
                this.refreshBtnDienstStatus(true);
                return true;
            }
            catch (Exception ex)
            {
                string strInfo = ex.Message;
                if (ex.InnerException != null && ex.InnerException.Message != null)
                {
                    strInfo += ex.InnerException.Message;
                }
                 // Unlike Data2Form, this join adds no line break between the two messages.
                 throw new ApplicationException(strInfo);
            }
        }

        /// <summary>
        /// Shows the modal login dialog for the given login object and returns how it was closed; a
        /// null login throws ArgumentNullException before any dialog is created.
        /// </summary>
        private static DialogResult ShowAdminSqlLoginDialog(ref SqlLogin adminSqlLogin, bool isDebugMode)
        {
            if (adminSqlLogin == null)
            {
                throw new ArgumentNullException("adminSqlLogin");
            }

            frmSqlServerAnmeldung frmSql = null;
            try
            {
                // The login is passed by reference to the dialog, which is where it gets filled
                // in.
                frmSql = new frmSqlServerAnmeldung( ref adminSqlLogin, isDebugMode);
                SplashScreenThreaded.SplashScreen.UdpateStatusText("Administrative Anmeldung wird vorbereitet ...");
                frmSql.ShowDialog();
            }
            catch (Exception)
            {
                throw;
            }
            return frmSql.DialogResult;
        }

        /// <summary>
        /// Fills all three form sections from the config; any error is shown in a message box and
        /// not rethrown, so startup continues with a partly filled form.
        /// </summary>
        private void Data2Form(MdeSyncConfig syncConfig)
        {
            try
            {
                this.Data2FormSubSql(syncConfig);
                this.Data2FormSubIPAdress(syncConfig);
                this.RefreshSyncDatabasesGrid(syncConfig);

            }
            catch (Exception ex)
            {
                string strInfo = ex.Message;
                if (ex.InnerException != null && ex.InnerException.Message != null)
                {
                    strInfo += Environment.NewLine;
                    strInfo += ex.InnerException.Message;
                }
                MessageBox.Show(strInfo, _appName);
            }
        }

        /// <summary>
        /// FindStringExact returns -1 for a name missing from the list; the text is then set
        /// directly, so a stored name is shown even before the list is loaded.
        /// </summary>
        private void Data2FormSubSql(MdeSyncConfig syncConfig)
        {
            try
            {
                this.cboSqlServerName.SelectedIndex = this.cboSqlServerName.FindStringExact(syncConfig.ServiceSqlLogin.SqlServerName);
                if (this.cboSqlServerName.SelectedIndex == -1)
                    this.cboSqlServerName.Text = syncConfig.ServiceSqlLogin.SqlServerName;

                this.cboDatenbank.SelectedIndex = this.cboDatenbank.FindStringExact(syncConfig.ServiceSqlLogin.DatabaseName);
                if (this.cboDatenbank.SelectedIndex == -1)
                    this.cboDatenbank.Text = syncConfig.ServiceSqlLogin.DatabaseName;

                // Setting the index raises SelectedIndexChanged, which enables the user fields as
                // well.
                this.cboServerauthentifizierung.SelectedIndex = 0;
                this.txtUser.Text = syncConfig.ServiceSqlLogin.SqlUser;
                this.txtPW.Text = syncConfig.ServiceSqlLogin.SqlPwd;

                this.enableControlsForSqlUser();

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Changing SelectedIndex or Checked here raises the same events as user input: the
        /// checkbox handler calls ChangeIpProtokoll with the stored value and refreshes the service
        /// status.
        /// </summary>
        private void Data2FormSubIPAdress(MdeSyncConfig syncConfig)
        {
            try
            {
                if (syncConfig.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseLocalHost)
                {
                    this.cboIPAdressModus.SelectedIndex = 0;
                    this.txtIP.Text = "localhost";
                }
                else
                {
                    this.cboIPAdressModus.SelectedIndex = 1;
                    if (syncConfig.IPAddress == null)
                        this.txtIP.Text = null;
                    else
                        this.txtIP.Text = syncConfig.IPAddress.ToString();
                }
                // The port is shown in every mode; only the IP field depends on the mode.
                this.txtPort.Text = syncConfig.Port.ToString();
                this.chkSichereVerbindung.Checked = syncConfig.IsSichereVerbindung;
                this.enableControlsForIPAddress();
                this.enableControlsForSichereVerbindung(syncConfig.IsSichereVerbindung);

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The old data source is cleared first, so when there is no admin login or its check
        /// fails, the grid stays empty instead of showing stale rows.
        /// </summary>
        private void RefreshSyncDatabasesGrid(MdeSyncConfig syncConfig)
        {
            DataGridView dgv = this.dataGridViewSyncDatabases;
            //-- Alte Datasource löschen
            dgv.DataSource = null;
            //-- Versuche Datenbanken abzufragen
            if (this._syncConfig.AdminSqlLogin != null)
                if (this._syncConfig.AdminSqlLogin.validateSqlDBConnection(true))
                    dgv.DataSource = syncConfig.GetSyncDatenbanken();

        }

        /// <summary>
        /// Konfiguration initialisieren
        /// </summary>
        /// <returns></returns>
        private bool InitializeConfig()
        {
            // Builds a new config object; the finally block stores it in _syncConfig whether
            // loading succeeds or throws.
            MdeSyncConfig syncConfig = new MdeSyncConfig();
            string errorMessage = string.Empty;
            bool isCofigfileFound = false;
            Exception configErr = null;
            bool configItemsMissing = true;

            try
            {
                // The paths are built from the current directory, not from the executable's
                // folder.
                this._configFileName = Directory.GetCurrentDirectory() + "\\" + _hostExeConfig;
                this._serviceExeFileName = Directory.GetCurrentDirectory() + "\\" + _hostExe;
                this.ReadServiceVersion();

                try
                {
                    // A load error is held back here and rethrown below, after the found flag has
                    // been checked.
                    isCofigfileFound = this.LoadConfig();
                }
                catch (Exception ex)
                {
                    configErr = ex;
                }

                if (isCofigfileFound)
                {
                    syncConfig.ReadConfig(this._configuration);
                    // All three settings must be present: for example, a file with a database and
                    // server but port 0 still counts as incomplete.
                    if (!string.IsNullOrEmpty(syncConfig.ServiceSqlLogin.DatabaseName))
                        if (!(string.IsNullOrEmpty(syncConfig.ServiceSqlLogin.SqlServerName)))
                            if (syncConfig.Port > 0)
                                configItemsMissing = false;

                    // SetDefaultValues replaces every default-managed setting, including values
                    // that were already read from the file.
                    if (configItemsMissing)
                        SetDefaultValues(syncConfig);
                    return true;
                }
                else
                {
                    if (configErr != null)
                        throw configErr;
                    else
                    {
                        // Defaulteinträge wurden angelegt.
                        SetDefaultValues(syncConfig);
                        return true;
                    }
                }

            }
            catch (Exception ex)
            {
              string strInfo = ex.Message;
                if (ex.InnerException != null && ex.InnerException.Message != null)
                {
                    strInfo += Environment.NewLine;
                    strInfo += ex.InnerException.Message;
                }
                throw new ApplicationException(strInfo);
            }
            finally
            {
                // Assigned even on failure, so later code sees the partly read object.
                this._syncConfig = syncConfig;
            }
        }

        /// <summary>
        /// Runs from InitializeConfig, before the admin login dialog, so the installed server name
        /// is asked from the service login (the admin login does not exist yet).
        /// </summary>
        private static void SetDefaultValues(MdeSyncConfig syncConfig)
        {
            //-- Ermittle software- und instanznamen und setze Defaults
            syncConfig.ServiceSqlLogin.SqlServerName = syncConfig.ServiceSqlLogin.getSqlServerNameInstalled();
            //-- Versuche aktuelle IP-Adresse zu ermitteln und setze Defaults
            syncConfig.IPAddress = syncConfig.GetCurrentIPAddress();
            // When no current address can be found, a fixed address is used.
            if (syncConfig.IPAddress == null)
                syncConfig.IPAddress = new IPAddress(new byte[] { 192, 168, 0, 1 });
            //-- Port nehmen wie in der Datei angelegt
            syncConfig.Port = syncConfig.GetDefaultPort();
            syncConfig.ServiceSqlLogin.DatabaseName = syncConfig.GetDefaultDatabase();
            syncConfig.IsSichereVerbindung = false;
        }

        /// <summary>
        /// Returns true when the config file exists and opens it as an exe configuration; a missing
        /// file throws an ApplicationException naming the path.
        /// </summary>
        private bool LoadConfig()
        {
            if (File.Exists(this._configFileName))
            {
                ExeConfigurationFileMap fileMap = new ExeConfigurationFileMap();
                fileMap.ExeConfigFilename = this._configFileName;
                this._configuration = ConfigurationManager.OpenMappedExeConfiguration(fileMap, ConfigurationUserLevel.None);
                return true;
            }
            throw new ApplicationException(string.Format(MDESyncConfig.Properties.Resources.configError_ConfigFileNotFound, this._configFileName).Replace(@"\n", Environment.NewLine));
        }

        /// <summary>
        /// Reads the service assembly's name and version, or builds a file-not-found text; errors
        /// are caught here so they never stop config loading.
        /// </summary>
        private void ReadServiceVersion()
        {
            try
            {
                if (File.Exists(this._serviceExeFileName))
                {
                    var appName = AssemblyName.GetAssemblyName(_serviceExeFileName);
                    string strInfo = string.Format("{0} - Version {1}.{2}.{3}.{4}", appName.Name, appName.Version.Major, appName.Version.Minor, appName.Version.Build, appName.Version.Revision);
                }
                else
                {
                    string strInfo = string.Format(MDESyncConfig.Properties.Resources.errFile_X0_NotFound, this._serviceExeFileName);
                }
            }
            catch (Exception ex)
            {
                string fileErrorInfo = ex.Message;
            }
        }

        /// <summary>
        /// Empty or null text is invalid; otherwise IPAddress.TryParse decides, so text such as
        /// "abc" fails while both IPv4 and IPv6 notations pass.
        /// </summary>
        public bool IsValidIP(string addr)
        {
            if (string.IsNullOrEmpty(addr))
                return false;

            return (IPAddress.TryParse(addr, out _));
        }

        /// <summary>
        /// The list is emptied first, so an empty server name or a null list from the config leaves
        /// the box empty.
        /// </summary>
        private void refreshDatenbanken(bool silent)
        {
            this.cboDatenbank.Items.Clear();
            if (string.IsNullOrEmpty(this.cboSqlServerName.Text))
                return;

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            List<string> dbList = this._syncConfig.GetSqlDatenbankList(silent);
            if (dbList == null)
                return;
            for (int i = 0; i < dbList.Count; i++)
            {
                this.cboDatenbank.Items.Add(dbList[i]);
            }
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

        }

        /// <summary>
        /// Sets the start and stop buttons and the status label from the service state; states
        /// other than Running and Stopped are shown as stopped with Start enabled. When the status
        /// cannot be read, both buttons are disabled, and with silent false the reason is shown as
        /// well.
        /// </summary>
        private void refreshBtnDienstStatus(bool silent)
        {
            try
            {
                switch (this._syncConfig.GetDiensStatus())
                {
                    case System.ServiceProcess.ServiceControllerStatus.Stopped:
                        this.btnDienstStart.Enabled = true;
                        this.btnDienstStop.Enabled = false;
                        this.lblDiensStatus.Text = "Beendet";
                        break;
                    case System.ServiceProcess.ServiceControllerStatus.Running:
                        this.btnDienstStart.Enabled = false;
                        this.btnDienstStop.Enabled = true;
                        this.lblDiensStatus.Text = "Gestartet";
                        break;
                    default:
                        this.btnDienstStart.Enabled = true;
                        this.btnDienstStop.Enabled = false;
                        this.lblDiensStatus.Text = "Beendet";
                        break;
                }
            }
            catch (Exception ex)
            {
                this.btnDienstStart.Enabled = false;
                this.btnDienstStop.Enabled = false;
                this.lblDiensStatus.Text = "Unbekannt";
                if (!silent)
                    MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.serviceNotAvailableWithReason, ex.Message), _appName);
            }
        }

        /// <summary>
        /// Checks the stored settings and some control texts and returns false after showing the
        /// first problem in a message box. Each failure throws an ApplicationException with the
        /// label text plus "ungültig", and the catch turns it into the message.
        /// </summary>
        private bool einstellungenPruefen(MdeSyncConfig syncConfig)
        {
            try
            {
                if (string.IsNullOrEmpty(syncConfig.ServiceSqlLogin.SqlServerName))
                    throw new ApplicationException(string.Format("{0} ungültig", this.lblSqlServerName.Text));

                // Both the stored database name and the box text must be non-empty.
                if (string.IsNullOrEmpty(syncConfig.ServiceSqlLogin.DatabaseName) || string.IsNullOrEmpty(this.cboDatenbank.Text))
                    throw new ApplicationException(string.Format("{0} ungültig", this.lblDatenbank.Text));

                // The box always sits at index 0 after Data2FormSubSql, so a user name is required
                // in practice.
                if (syncConfig.ServiceSqlLogin.SqlAuthModus == MdeSyncConst.ServerAuthentifizierungsModi.SqlServerAuthentifizierung ||
                    this.cboServerauthentifizierung.SelectedIndex == 0)
                {
                    if (string.IsNullOrEmpty(syncConfig.ServiceSqlLogin.SqlUser))
                        throw new ApplicationException(string.Format("{0} ungültig", this.lblUserInfo.Text));
                }

                if (syncConfig.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseLocalHost || this.cboServerauthentifizierung.SelectedIndex == 0)
                {
                    if (syncConfig.IPAddress != null)
                    {
                        if (string.IsNullOrEmpty(txtIP.Text))
                        {
                            //-- ist okay
                        }
                    }
                }

                if (syncConfig.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseIPAddress ||
                   this.cboServerauthentifizierung.SelectedIndex == 0)
                {
                    if (syncConfig.IPAddress != null)
                    {
                        if (IsValidIP(syncConfig.IPAddress.ToString()))
                        {
                             if (string.IsNullOrEmpty(txtIP.Text))
                            {
                                //-- ist okay
                            }
                        }
                    }
                }

                // int.Parse throws a FormatException for a non-number port text; the catch below
                // shows its message the same way.
                if (syncConfig.Port <= 0 || int.Parse(this.txtPort.Text) <= 0)
                    throw new ApplicationException(string.Format("{0} ungültig", this.lblPort.Text));

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, MDESyncConfig.Properties.Resources.konfigInvalid);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Only index 0 is handled; no other index changes the controls.
        /// </summary>
        private void enableControlsForSqlUser()
        {
            //-- SQL-Server Konto aktiv
            if (this.cboServerauthentifizierung.SelectedIndex == 0)
            {
                this.lblUserInfo.Enabled = true;
                this.lblPWInfo.Enabled = true;
                this.txtUser.Enabled = true;
                this.txtPW.Enabled = true;
            }
            //-- NT-Authentifizierung aktiv
            //-- nix zu tun;
        }

        /// <summary>
        /// Index 0 disables the IP field and index 1 enables it; a box with no selection leaves
        /// both unchanged.
        /// </summary>
        private void enableControlsForIPAddress()
        {
            if (this.cboIPAdressModus.SelectedIndex == 0)
            {
                this.lblIPAdr.Enabled = false;
                this.txtIP.Enabled = false;
            }
            else if (this.cboIPAdressModus.SelectedIndex == 1)
            {
                this.lblIPAdr.Enabled = true;
                this.txtIP.Enabled = true;
            }
        }
        /// <summary>
        /// When called with false, the checkbox and its label are hidden as well as disabled, so
        /// after the setting is cleared the checkbox stays hidden until IsSichereVerbindung is true
        /// again.
        /// </summary>
        private void enableControlsForSichereVerbindung(bool enable)
        {
            if (enable)
            {
                lblSichereVerbindung.Visible = true;
                chkSichereVerbindung.Visible = true;
                lblSichereVerbindung.Enabled = true;
                chkSichereVerbindung.Enabled = true;
            }
            else
            {
                this.lblSichereVerbindung.Enabled = false;
                this.chkSichereVerbindung.Enabled = false;
                this.lblSichereVerbindung.Visible = false;
                this.chkSichereVerbindung.Visible = false;
            }
        }
        #endregion
    }
}
