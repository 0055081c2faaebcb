/*
 * Shows and edits the connection settings of a mobile data device: the sync service host, the SQL
 * Server login, the publisher database, the local .sdf file, SSL client certificate, proxy and
 * online/offline mode. Values are copied from the shared Konfigurator into the controls on load,
 * and copied back by einstellungenSpeichern before any test, save or OK. The SSL flag and the
 * selected certificate are not copied back there; their handlers write them into Konfigurator at
 * once. The validators must pass before settings are written. OK then pings SQL Server, checks the
 * sync version and generates the local database before it closes the form.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Drawing;
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;


namespace belnetor.MDE.Device.App
{
	public class frmKonfiguratorWcf2 : Form
	{
		/// <summary>
		/// Shared settings object. Controls are loaded from it and written back to it; the test and
		/// sync calls read their endpoints from it, not from the text boxes.
		/// </summary>
		private Konfigurator _konfigurator;
		/// <summary>
		/// Supplies the SQL ping, config storage, sync version check and local database creation
		/// used by the menu handlers.
		/// </summary>
		private DBManager _dbManager;
		private Point? _defPos;
		private System.ComponentModel.IContainer components;
		private Button btnTest;
		private Button btnServerDataBase;
		private Button btnOpenFolderDialog;
		public Label label6;
		private TextBox txtDatabase;
		private Label label14;
		public Label label4;
		private TextBox txtWCFInternetURL;
		private TextBox txtWCFServiceHostPort;
		public Label label3;
		private TextBox txtWCFServiceHostIP;
		public Label label5;
		public TextBox txtLogin;
		private TextBox txtWCFCEDBName;
		public TextBox txtPw;
		public TextBox txtServer;
		public Label label22;
		public Label label21;
		public Label label19;
		private MainMenu adminMenu;
		private MenuItem btnMenuOK;
		private MenuItem btnMenuAbbrechen;
		private MenuItem btnMenuSpeichern;
		private Panel panel1;
		private TabControl tabMain;
		private TabPage tabSynchronisation;
		public Label lblSubscriber;
		public TextBox txtSubscriber;
		private CheckBox chkSSL;
		private TabPage tabPage3;
		private Button btnCertificateActualisieren;
		public ListView lstView;
		private TabPage tabProxy;
		private TextBox txtProxyPort;
		public Label label1;
		private TextBox txtProxyIP;
		public Label label7;
		private TextBox txtProxyUser;
		public Label label2;
		private TextBox txtProxyPasswort;
		private CheckBox chkMitProxy;
		private TabPage tabMode;
		private Panel panelMengeAusEAN;
		private RadioButton rbtModeOffline;
		private RadioButton rbtModeOnline;
		private Label lblMode;
		private TextBox txtServerPort;

		public frmKonfiguratorWcf2(Konfigurator konfigurator, DBManager dbManager, Point location)
		{
			InitializeComponent();
			_defPos = location;
			// On Windows CE the tab control is moved down 26 pixels.
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
			{
				tabMain.Location = new Point(0, 26);
			}

			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
				// On desktop Windows the SSL tab is inert; initCertificateList also returns early
				// there, so the certificate list stays empty.
				chkSSL.Enabled = false;
				lstView.Enabled = false;
				btnCertificateActualisieren.Enabled = false;
			}

			_konfigurator = konfigurator;
			_dbManager = dbManager;

			// Order matters: the certificate list must be filled before selectUserCertificate can
			// look up the stored thumbprint in it.
			einstellungenLaden();
			initCertificateList();
			selectUserCertificate();
			txtWCFServiceHostIP.Focus();

			// Scaling runs after the controls are filled, so it acts on the final layout.
			FormScaler.Instance.ResizeForm(this, 10);
			FormScaler.Instance.ScaleForm(this);

			//Fenstergroesse
			Size = Konfigurator.FormSize;
			WindowState = Konfigurator.WindowState;
		}

		private void CaptionsInit()
		{
			btnMenuAbbrechen.Text = Strings.String("*", 107).String;
			btnMenuSpeichern.Text = Strings.String("*", 173).String;
		}

		private void einstellungenLaden()
		{
			txtWCFServiceHostIP.Text = _konfigurator.WCFPublisherIP;
			txtWCFServiceHostPort.Text = _konfigurator.WCFPublisherPort;
			txtWCFInternetURL.Text = _konfigurator.WCFZentraleServiceUrl;
			txtServer.Text = _konfigurator.Server;
			txtServerPort.Text = _konfigurator.ServerPort;
			txtDatabase.Text = _konfigurator.ServerDatabase;
			txtLogin.Text = _konfigurator.ServerLogin;
			txtPw.Text = _konfigurator.ServerPassword;
			txtSubscriber.Text = _konfigurator.Subscriber;
			chkMitProxy.Checked = _konfigurator.WCFProxy;
			txtProxyIP.Text = _konfigurator.WCFProxyIP;
			txtProxyPort.Text = _konfigurator.WCFProxyPort;
			txtProxyUser.Text = _konfigurator.WCFProxyUser;
			txtProxyPasswort.Text = _konfigurator.WCFProxyPasswort;
			// Setting Checked raises CheckStateChanged only when the value changes, so the handler
			// is called directly to make sure the proxy fields are enabled or cleared to match.
			// With proxy off, the loaded proxy values are blanked here.
			chkMitProxy_CheckStateChanged(null, null);

			//SSL
			if (_konfigurator.MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Basic)
			{
				// If this changes Checked, chkSSL_CheckStateChanged fires; it writes the
				// credential type back, refreshes the URL and enables or disables the SQL fields.
				chkSSL.Checked = true;
			}
			else
			{
				chkSSL.Checked = false;
			}

			//CE name
			if (_konfigurator.DataBasePath != string.Empty && File.Exists(_konfigurator.DataBasePath))
			{
				// Picks the local .sdf path. An existing stored file is shown unchanged.
				txtWCFCEDBName.Text = _konfigurator.DataBasePath;
			}
			else if (_konfigurator.DataBasePath != string.Empty && !File.Exists(_konfigurator.DataBasePath) && _konfigurator.ServerDatabase != string.Empty && _konfigurator.ServerDatabase.IndexOf("(") == -1 && Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
				// On desktop Windows a stored path is kept even if the file does not exist, as
				// long as a real database name is set. A name containing "(" counts as a
				// placeholder.
				txtWCFCEDBName.Text = _konfigurator.DataBasePath;
			}
			else if (_konfigurator.DataBasePath != string.Empty && !File.Exists(_konfigurator.DataBasePath) && _konfigurator.ServerDatabase != string.Empty && _konfigurator.ServerDatabase.IndexOf("(") == -1)
			{
				// On other platforms a missing file is replaced by the database name in the same
				// folder, e.g. "\Data\Old.sdf" with database "Lager" becomes "\Data\Lager.sdf".
				string folder = Path.GetDirectoryName(_konfigurator.DataBasePath);
				txtWCFCEDBName.Text = Path.Combine(folder, _konfigurator.ServerDatabase + ".sdf");
			}
			else if (_konfigurator.DataBasePath == string.Empty && _konfigurator.ServerDatabase != string.Empty && _konfigurator.ServerDatabase.IndexOf("(") == -1)
			{
				// With no stored path, the file goes to the root of the current directory and is
				// named after the database.
				string folder = Directory.GetDirectoryRoot(Konfigurator.GetCurrentDirectory());
				txtWCFCEDBName.Text = Path.Combine(folder, _konfigurator.ServerDatabase + ".sdf");
			}
			else
			{
				// Fallback when no usable database name exists, for example an empty name or the
				// "(Datenbankname)" placeholder.
				string folder = Directory.GetDirectoryRoot(Konfigurator.GetCurrentDirectory());
				txtWCFCEDBName.Text = Path.Combine(folder, "abaMdeBelege.sdf");
			}


			// The two radio buttons share a panel, so checking one clears the other.
			if (_konfigurator.Settings.DatabaseModeOnline)
			{
				rbtModeOnline.Checked = true;
			}
			else
			{
				rbtModeOffline.Checked = true;
			}
		}


		private void einstellungenSpeichern()
		{
			// Writes every text setting back to Konfigurator in memory only; persisting needs
			// Konfigurator.Save.
			_konfigurator.DataBasePath = txtWCFCEDBName.Text.Trim();
			_konfigurator.WCFPublisherIP = txtWCFServiceHostIP.Text.Trim();
			_konfigurator.WCFPublisherPort = txtWCFServiceHostPort.Text.Trim();
			_konfigurator.Server = txtServer.Text.Trim();
			_konfigurator.ServerPort = txtServerPort.Text.Trim();
			_konfigurator.ServerDatabase = txtDatabase.Text.Trim();
			_konfigurator.ServerLogin = txtLogin.Text.Trim();
			_konfigurator.ServerPassword = txtPw.Text.Trim();

			//proxy
			_konfigurator.WCFProxy = chkMitProxy.Checked;
			// Stored even when proxy is off; by then chkMitProxy_CheckStateChanged has cleared
			// these boxes, so they are saved empty.
			_konfigurator.WCFProxyIP = txtProxyIP.Text.Trim();
			_konfigurator.WCFProxyPort = txtProxyPort.Text.Trim();
			_konfigurator.WCFProxyUser = txtProxyUser.Text.Trim();
			_konfigurator.WCFProxyPasswort = txtProxyPasswort.Text.Trim();
			_konfigurator.Subscriber = txtSubscriber.Text;

			// MdeHttpClientCredentialType and ClientCertThumbprint are not set here because their
			// own handlers already wrote them.
			_konfigurator.Settings.DatabaseModeOnline = rbtModeOnline.Checked;
		}

		/// <summary>
		/// Prüft alle Einbstellungen außer WCF
		/// </summary>
		/// <returns></returns>
		private bool serverEinstellungenPruefen()
		{
			// Requires a server and a login. Database and password are not checked. Message 5127
			// is shown once for any failure.
			bool ok = true;

			if (txtServer.Text.Trim() == string.Empty)
			{
				ok = false;
			}

			if (txtLogin.Text.Trim() == string.Empty)
			{
				ok = false;
			}

			if (!ok)
			{
				Messages.ZeigeMeldung(5127);
			}

			return ok;
		}

		/// <summary>
		/// Prüft alle WCF Einstellungen
		/// </summary>
		/// <returns></returns>
		private bool wcfEinstellungenPruefen(bool mitDb)
		{
			// Collects every failure into ok and shows message 5127 once at the end. The SSL
			// branch can show its own message as well.
			bool ok = true;

			if (txtWCFServiceHostIP.Text.Trim() == string.Empty)
			{
				ok = false;
			}
			if (txtWCFServiceHostIP.Text.Trim() == "(Server-IP-Adresse)")
			{
				ok = false;
			}

			if (txtWCFServiceHostPort.Text.Trim() == string.Empty)
			{
				ok = false;
			}

			if (txtDatabase.Text.Trim() == string.Empty)
			{
				ok = false;
			}

			// mitDb false skips only the placeholder check. An empty database name still fails, as
			// the database picker button expects a filled-in name.
			if (mitDb && txtDatabase.Text.Trim() == "(Datenbankname)")
			{
				ok = false;
			}

			if (txtWCFCEDBName.Text.Trim() == string.Empty)
			{
				ok = false;
			}
			else if (txtWCFCEDBName.Text.IndexOf(".sdf", 0) == -1)
			{
				// Side effect: a name without ".sdf" anywhere in it gets the suffix, e.g.
				// "\Data\Lager" becomes "\Data\Lager.sdf". "x.sdf.bak" is left unchanged because
				// the test is IndexOf, not EndsWith.
				txtWCFCEDBName.Text += ".sdf";
			}

			//ssl 
			if (chkSSL.Checked)
			{
				// SSL needs a certificate list with one item selected. Both an empty list and a
				// missing selection raise message 5281.
				if (lstView.Items.Count == 0)
				{
					//"Keine Zertififikate vorhanden. Beim Client müssen die Zertifikate eingetragen werden."
					Messages.ZeigeMeldung(5281);
					ok = false;
				}
				if (lstView.Items.Count > 0 && lstView.SelectedIndices.Count == 0)
				{
					Messages.ZeigeMeldung(5281);
					ok = false;
				}
			}

			//Proxy prüfen
			if (chkMitProxy.Checked)
			{
				// Proxy address and port are required; a user is required only when a password is
				// given, e.g. user "" with password "x" fails.
				if (txtProxyIP.Text == string.Empty || txtProxyPort.Text == string.Empty)
				{
					ok = false;
				}
				if (txtProxyPasswort.Text != string.Empty)
				{ //Zusätliche User prüfen
					if (txtProxyUser.Text == string.Empty)
					{
						ok = false;
					}
				}
			}

			if (!ok)
			{
				Messages.ZeigeMeldung(5127);
			}
			return ok;
		}

		/// <summary>
		/// Fills message with a fixed success text (5282) when the SQL Server answers the query, or
		/// messageError with the failure. Both stay empty if validation fails, because the
		/// validator shows its own message.
		/// </summary>
		private void showServerInfo(out string message, out string messageError)
		{
			message = String.Empty;
			messageError = String.Empty;

			//Datenbank wird nicht ausgewertet
			if (!serverEinstellungenPruefen())
			{
				// Returning here leaves both outputs empty, which btnTest_Click treats like
				// success without text.
				return;
			}

			//Ping auf den Server
			if (!_dbManager.PingSqlServer(out messageError))
			{
				// The ping fills messageError itself, so the caller sees its text.
				return;
			}

			// @@SERVERNAME and @@VERSION need no table, so the query only proves that the login
			// and the database open.
			string sqlString = "select @@SERVERNAME SERVERNAME,@@VERSION VERSION";

			// Built from Konfigurator, not from the text boxes, so einstellungenSpeichern must run
			// first.
			string connStr = "Server=" + _konfigurator.Server +
								 ";Database=" + _konfigurator.ServerDatabase +
								 ";Connect Timeout=" + _konfigurator.ServerConnectionTimeout +
								 ";User Id=" + _konfigurator.ServerLogin +
								 ";Password='" + _konfigurator.ServerPassword + "'";

			string serverText = String.Empty;
			SqlConnection conn = new SqlConnection();
			try
			{
				conn.ConnectionString = connStr;

				conn.Open();

				SqlCommand cmd = new SqlCommand(sqlString, conn);
				using (SqlDataReader dr = cmd.ExecuteReader())
				{
					// The server name and version are read only to decide success; the text shown
					// is the fixed message 5282.
					if (dr.Read())
					{
						serverText = (string)dr["SERVERNAME"];
						serverText += "\n" + (string)dr["VERSION"];
					}
					if (!dr.IsClosed)
					{
						dr.Close();
					}
				}
			}
			catch (SqlException sqlEx)
			{
				messageError = sqlEx.Message;
			}
			catch (Exception ex)
			{
				messageError = ex.Message;
			}
			finally
			{
				// The connection is closed and disposed only if Open succeeded and it is still
				// open.
				if (conn != null && conn.State == System.Data.ConnectionState.Open)
				{
					conn.Close();
					conn.Dispose();
				}
			}

			// An empty result, e.g. no row read, gives no success message and no error.
			if (serverText != string.Empty)
			{
				message = Messages.MeldungString(5282);
			}
		}

		/// <summary>
		/// Die Version des WCF Syncservices holen
		/// </summary>
		/// <param name="message"></param>
		/// <param name="messageError"></param>
		private void showWcfServerVersion(out string message, out string messageError)
		{
			// Points ZentraleServiceManager at the stored URL, credential type, thumbprint and
			// proxy, then asks the sync service for its version. message gets fixed text 5283 on a
			// non-empty version; errors go to messageError.
			string version = String.Empty;

			message = String.Empty;
			messageError = String.Empty;

			try
			{
				// An exception from Init or ServerVersion returns early with its message and no
				// success text.
				ZentraleServiceManager.Init(_konfigurator.WCFZentraleServiceUrl, _konfigurator.MdeHttpClientCredentialType, _konfigurator.ClientCertThumbprint, _konfigurator.WCFProxy, _konfigurator.WCFProxyIP, _konfigurator.WCFProxyPort,
					_konfigurator.WCFProxyUser, _konfigurator.WCFProxyPasswort);
				version = ZentraleServiceManager.ServerVersion(out messageError);
			}
			catch (System.Exception ex)
			{
				messageError = ex.Message;
				return;
			}

			if (version != string.Empty)
			{
				message = Messages.MeldungString(5283);
			}
		}

		/// <summary>
		/// Übergebe System-Alias-Dateien
		/// </summary>
		/// <param name="list"></param>
		/// <returns></returns>
		private int openAliasAuswahlForm(List<string> list)
		{
			// Shows the names in a one-column dialog and returns the selected index, or -1 when
			// the dialog ends without a selection.
			bool doIt = false;

			frmAuswahl frm = new frmAuswahl();
			frm.Text = "Datenbanken";
			frm.lstView.View = System.Windows.Forms.View.Details;

			//Schrift wegen der Schriftentsprecjung einstellen
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
				frm.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", frm.Font.Size, System.Drawing.FontStyle.Bold);
			}
			else
			{
				frm.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold);
			}

			frm.lstView.CheckBoxes = false;
			frm.lstView.FullRowSelect = true;
			System.Windows.Forms.ColumnHeader columnHeader;
			columnHeader = new System.Windows.Forms.ColumnHeader();
			columnHeader.Text = "Datenbanken";
			columnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			// -2 makes the ListView size the column to fit its header text.
			columnHeader.Width = -2;


			frm.lstView.Columns.Add(columnHeader);
			for (int i = 0; i < list.Count; i++)
			{
				System.Windows.Forms.ListViewItem item;
				item = new System.Windows.Forms.ListViewItem();
				item.Text = list[i];
				frm.lstView.Items.Add(item);
			}

			DialogResult dr;
			// OK without a selection shows message 5308 and reopens the dialog. Cancel, or any
			// other result, leaves the loop.
			do
			{
				doIt = false;
				dr = frm.ShowDialog();
				if (dr == DialogResult.OK && frm.lstView.SelectedIndices.Count == 0)
				{
					Messages.ZeigeMeldung(5308);
					doIt = true;
				}
				else if (dr == DialogResult.Cancel)
				{
					//Exit
					break;
				}
			}
			while (doIt);

			int rValue = -1;
			// The form's DialogResult holds the last result, so a non-OK exit yields -1.
			if (frm.DialogResult == DialogResult.OK && frm.lstView.SelectedIndices.Count != 0)
			{
				rValue = frm.lstView.SelectedIndices[0];
			}
			return rValue;
		}

		/// <summary>
		/// Selects the list item whose hidden thumbprint text equals the stored one. Selecting
		/// raises lstView_SelectedIndexChanged, which writes the same thumbprint back. No match
		/// leaves nothing selected.
		/// </summary>
		private void selectUserCertificate()
		{
			//Keine Zertfikatsliste
			if (lstView.Items.Count == 0)
			{
				return;
			}
			//kein Zertifikat eingestellt
			if (_konfigurator.ClientCertThumbprint == string.Empty)
			{
				return;
			}

			//Schauen, ob das eingestellte Zertigiat vorhanden ist.
			for (int i = 0; i < lstView.Items.Count; i++)
			{
				if (lstView.Items[i].Text == _konfigurator.ClientCertThumbprint)
				{
					lstView.Items[i].Selected = true;
					break;
				}
			}
		}

		/// <summary>
		/// Rebuilds the certificate list from the current user's personal store. It is also the
		/// refresh button's action, so items and columns are cleared first.
		/// </summary>
		private void initCertificateList()
		{
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
				return;
			}

			lstView.Items.Clear();
			lstView.Columns.Clear();
			lstView.View = System.Windows.Forms.View.Details;
			lstView.CheckBoxes = false;
			lstView.FullRowSelect = true;

			System.Windows.Forms.ColumnHeader columnThumbprint;
			columnThumbprint = new System.Windows.Forms.ColumnHeader();
			columnThumbprint.Text = "Thumbprint";
			columnThumbprint.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			// Width 0 hides the thumbprint column; it stays the item Text that
			// selectUserCertificate and lstView_SelectedIndexChanged read.
			columnThumbprint.Width = 0;
			lstView.Columns.Add(columnThumbprint);

			System.Windows.Forms.ColumnHeader columnHeader;
			columnHeader = new System.Windows.Forms.ColumnHeader();
			columnHeader.Text = "Name";
			columnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			columnHeader.Width = Tools.ScaleWidth(this, 150);
			lstView.Columns.Add(columnHeader);

			System.Windows.Forms.ColumnHeader columnIssuer;
			columnIssuer = new System.Windows.Forms.ColumnHeader();
			columnIssuer.Text = "Issuer By";
			columnIssuer.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			columnIssuer.Width = Tools.ScaleWidth(this, 200);
			lstView.Columns.Add(columnIssuer);

			try
			{
				X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
				store.Open(OpenFlags.ReadOnly);
				foreach (X509Certificate2 cert in store.Certificates)
				{
					// Only certificates whose subject name contains "CN=" are listed.
					int keyValue = cert.GetName().IndexOf("CN=");
					if (keyValue != -1)
					{
						System.Windows.Forms.ListViewItem item;
						item = new System.Windows.Forms.ListViewItem();
						item.Text = cert.GetCertHashString();
						item.SubItems.Add(cert.GetName().Trim());
						item.SubItems.Add(cert.GetIssuerName().Trim());
						lstView.Items.Add(item);
					}
				}
			}
			catch (System.Exception ex)
			{
				Log.Save(ex.Message + "\n" + ex.StackTrace);
				MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Fills the publisher database from the sync service's alias list. Server and sync
		/// settings are validated and written to Konfigurator first, because
		/// ZentraleServiceManager.Init reads them from there.
		/// </summary>
		private void btnServerDataBase_Click(object sender, EventArgs e)
		{

			if (!serverEinstellungenPruefen())
			{
				return;
			}
			//Datenbank wird an dieser Stelle nicht ausgewertet
			if (!wcfEinstellungenPruefen(false))
			{
				return;
			}

			einstellungenSpeichern();

			Cursor.Current = Cursors.WaitCursor;
			try
			{
				// An Init failure is ignored; the alias list is still requested.
				ZentraleServiceManager.Init(_konfigurator.WCFZentraleServiceUrl, _konfigurator.MdeHttpClientCredentialType, _konfigurator.ClientCertThumbprint, _konfigurator.WCFProxy, _konfigurator.WCFProxyIP, _konfigurator.WCFProxyPort,
					_konfigurator.WCFProxyUser, _konfigurator.WCFProxyPasswort);
			}
			catch (Exception)
			{
			}

			List<string> aliasListe = ZentraleServiceManager.GetSyncWcfAliaceList();
			Cursor.Current = Cursors.Default;

			// A null list ends the action without a message; an empty list shows message 5284.
			if (aliasListe == null)
			{
				return;
			}

			if (aliasListe.Count == 0)
			{
				//"Es stehen keine Datenbanken zur Verfügung."
				Messages.ZeigeMeldung(5284);
				return;
			}
			int index = openAliasAuswahlForm(aliasListe);
			if (index == -1)
			{
				return;
			}
			// txtDatabase is read-only, so this picker is the only way to change it in the form.
			txtDatabase.Text = aliasListe[index];
			// An empty alias leaves the local .sdf name unchanged.
			if (string.IsNullOrEmpty(aliasListe[index]))
			{
				return;
			}
			//CE Name
			setNewCeDatebaseName(aliasListe[index]);
		}

		/// <summary>
		/// Moves the local .sdf file into the chosen folder and keeps its file name. E.g.
		/// "Lager.sdf" with folder "\Storage" becomes "\Storage\Lager.sdf". "\Temp\Lager.sdf" keeps
		/// "Lager.sdf" under the new folder.
		/// </summary>
		private void btnOpenFolderDialog_Click(object sender, EventArgs e)
		{
			frmMyOpenDirectoryDialog frm = new frmMyOpenDirectoryDialog();
			frm.ShowDialog();
			if (frm.DialogResult == DialogResult.Cancel)
			{
				return;
			}
			string newFolder = frm.Directory;
			// A name without a backslash is treated as a bare file name and combined as a whole.
			if (txtWCFCEDBName.Text.IndexOf("\\") == -1)
			{
				txtWCFCEDBName.Text = Path.Combine(newFolder, txtWCFCEDBName.Text);
			}
			else
			{
				string oldFile = System.IO.Path.GetFileName(txtWCFCEDBName.Text);
				txtWCFCEDBName.Text = Path.Combine(newFolder, oldFile);
			}
			// The same ".sdf" rule as in wcfEinstellungenPruefen; an empty name gets no suffix.
			if (txtWCFCEDBName.Text.Trim() != string.Empty && txtWCFCEDBName.Text.IndexOf(".sdf", 0) == -1)
			{
				txtWCFCEDBName.Text += ".sdf";
			}
		}

		/// <summary>
		/// Renames the local file after the chosen publisher database and keeps its folder. E.g.
		/// "\Storage\Old.sdf" with "Lager" gives "\Storage\Lager" and then "\Storage\Lager.sdf".
		/// Without a backslash, the name is just "Lager.sdf".
		/// </summary>
		private void setNewCeDatebaseName(string publischerDbName)
		{
			if (txtWCFCEDBName.Text.IndexOf("\\") == -1)
			{
				txtWCFCEDBName.Text = publischerDbName;
			}
			else
			{
				string folder = string.Empty;
				folder = Path.GetDirectoryName(txtWCFCEDBName.Text);
				txtWCFCEDBName.Text = Path.Combine(folder, publischerDbName);
			}
			if (txtWCFCEDBName.Text.Trim() != string.Empty && txtWCFCEDBName.Text.IndexOf(".sdf", 0) == -1)
			{
				txtWCFCEDBName.Text += ".sdf";
			}
		}

		private void btnTest_Click(object sender, EventArgs e)
		{
			// Writes to Konfigurator in memory before testing, because both checks read their
			// settings from there. Nothing is persisted.
			einstellungenSpeichern();

			// With SSL on, the SQL fields are disabled and both the SQL validation and the SQL
			// query are skipped; only the sync service is tested.
			if (!chkSSL.Checked)
			{
				if (!serverEinstellungenPruefen())
				{
					return;
				}
			}

			if (!wcfEinstellungenPruefen(true))
			{
				return;
			}

			if (txtDatabase.Text == string.Empty)
			{
				Messages.ZeigeMeldung(5127);
				return;
			}

			string messageError = string.Empty;
			string message = string.Empty;
			Cursor.Current = Cursors.WaitCursor;

			if (!chkSSL.Checked)
			{
				//Datenbank wird überprüft
				showServerInfo(out message, out messageError);
			}

			// Lets the UI repaint between the SQL check and the sync service call.
			Application.DoEvents();
			string wcfServerVersion = string.Empty;
			string messageErrorWcf = string.Empty;
			showWcfServerVersion(out wcfServerVersion, out messageErrorWcf);


			Cursor.Current = Cursors.Default;

			//Es ist alles ok. Der SQLServer und der WCFService sind ansprechbar.
			if (string.IsNullOrEmpty(messageError) && string.IsNullOrEmpty(messageErrorWcf))
			{
				// Both checks passed. With SSL on, message is empty, so the text starts with the
				// service version line.
				MessageBox.Show(message + "\n\n" + wcfServerVersion, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
				return;
			}
			else
			{
				// Builds one error box from the two results, e.g. SQL ok and service down gives
				// the SQL success text, then "Sync Service" and the service error.
				string fullMessage = string.Empty;

				if (string.IsNullOrEmpty(messageError))
				{
					fullMessage = message;
				}
				else
				{
					fullMessage = messageError;
				}

				if (string.IsNullOrEmpty(messageErrorWcf))
				{
					fullMessage = fullMessage + "\n\n" + wcfServerVersion;
				}
				else
				{
					fullMessage = fullMessage + "\n\nSync Service\n" + messageErrorWcf;
				}
				MessageBox.Show(fullMessage, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Validates, then persists through Konfigurator.Save and DBManager.SaveConfigInDB, and
		/// stays open. Unlike OK, it runs no connection or sync step.
		/// </summary>
		private void btnMenuSpeichern_Click(object sender, EventArgs e)
		{
			if (!serverEinstellungenPruefen())
			{
				return;
			}

			if (!wcfEinstellungenPruefen(true))
			{
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			einstellungenSpeichern();
			// Konfigurator.Save is called before the DB copy.
			_konfigurator.Save();
			_dbManager.SaveConfigInDB();
			Cursor.Current = Cursors.Default;

			Messages.ZeigeMeldung(5285);
		}

		private void btnMenuAbbrechen_Click(object sender, EventArgs e)
		{
			//Fenster schließen ohne zu speichern
			DialogResult = DialogResult.Cancel;
			// Control values are discarded, but the SSL flag, thumbprint, IP and port were already
			// written to Konfigurator by their handlers.
			Close();
		}

		/// <summary>
		/// Persists the settings first, then runs the connection and sync steps in order. The form
		/// closes with OK only if every step succeeds; a failure leaves it open, with settings
		/// already saved.
		/// </summary>
		private void btnMenuOK_Click(object sender, EventArgs e)
		{
			if (!serverEinstellungenPruefen())
			{
				return;
			}

			if (!wcfEinstellungenPruefen(true))
			{
				return;
			}

			Cursor.Current = Cursors.WaitCursor;

			einstellungenSpeichern();
			_konfigurator.Save();

			string messageError = string.Empty;
			//Überprüfung des SQLServer
			if (!_dbManager.PingSqlServer(out messageError))
			{
				// Only the ping failure is shown here; the later steps return without a message of
				// their own in this method.
				MessageBox.Show(messageError, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				return;
			}


			// The sync version must validate before the local database is generated.
			bool isOk = _dbManager.ValidateSyncVersion();
			if (!isOk)
			{
				return;
			}

			isOk = _dbManager.SyncWcfGenerateSqlCEDB();
			if (!isOk)
			{
				return;
			}

			//Datum aktualisieren
			Tools tools = new Tools(_dbManager, 0);
			// After the local database exists, the publisher date and time are set and the TAN is
			// checked.
			tools.SetPublischerDateTime();
			_dbManager.ValidateTan();
			// Setting DialogResult before Close lets the caller see OK.
			DialogResult = DialogResult.OK;
			Close();
		}
		#region Validatings, GotFocus

		/// <summary>
		/// Empty text and the placeholder are accepted without parsing, so focus may leave;
		/// wcfEinstellungenPruefen rejects them later.
		/// </summary>
		private void txtWCFServiceHostIP_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			string ipString = txtWCFServiceHostIP.Text.Trim();
			bool ok = true;

			if (txtWCFServiceHostIP.Text.Trim() == string.Empty)
			{
				return;
			}
			if (txtWCFServiceHostIP.Text.Trim() == "(Server-IP-Adresse)")
			{
				return;
			}

			// A failed parse shows message 407 and sets Cancel, which keeps focus in the box.
			try
			{
				IPAddress.Parse(ipString);
			}
			catch
			{
				Messages.ZeigeMeldung(407);
				e.Cancel = true;
				ok = false;
			}
			if (!ok)
			{
				return;
			}

			// A valid IP goes into Konfigurator at once, and the read-only URL box shows the URL
			// that Konfigurator derives from it.
			try
			{
				_konfigurator.WCFPublisherIP = ipString;
				txtWCFInternetURL.Text = _konfigurator.WCFZentraleServiceUrl;
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Any text int.Parse accepts passes, e.g. "8002". Empty or "80a" shows message 407 and
		/// keeps focus.
		/// </summary>
		private void txtWCFServiceHostPort_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				int.Parse(txtWCFServiceHostPort.Text.Trim());
			}
			catch
			{
				Messages.ZeigeMeldung(407);
				e.Cancel = true;
				return;
			}

			try
			{
				// Like the IP, the port is written to Konfigurator at once to refresh the derived
				// URL. An exception here also keeps focus.
				_konfigurator.WCFPublisherPort = txtWCFServiceHostPort.Text.Trim();
				txtWCFInternetURL.Text = _konfigurator.WCFZentraleServiceUrl;
			}
			catch
			{
				e.Cancel = true;
				return;
			}
		}

		private void txtWCFServiceHostPort_GotFocus(object sender, EventArgs e)
		{
			this.txtWCFServiceHostPort.SelectAll();
		}

		private void txtServer_GotFocus(object sender, EventArgs e)
		{
			this.txtServer.SelectAll();
		}

		private void txtLogin_GotFocus(object sender, EventArgs e)
		{
			this.txtLogin.SelectAll();
		}

		private void txtPw_GotFocus(object sender, EventArgs e)
		{
			this.txtPw.SelectAll();
		}

		/// <summary>
		/// Selects all text on entry; an empty box is left as is.
		/// </summary>
		private void txtWCFServiceHostIP_GotFocus(object sender, EventArgs e)
		{
			if (txtWCFServiceHostIP.Text == string.Empty)
			{
				return;
			}
			if (txtWCFServiceHostIP.Text == null)
			{
				return;
			}
			this.txtWCFServiceHostIP.SelectAll();
		}

		#endregion

		private void txtSubscriber_GotFocus(object sender, EventArgs e)
		{
			txtSubscriber.SelectAll();
		}

		/// <summary>
		/// Maps the checkbox to the credential type (Basic with SSL, None without) and writes it
		/// into Konfigurator at once, which changes the derived service URL.
		/// </summary>
		private void chkSSL_CheckStateChanged(object sender, EventArgs e)
		{
			if (chkSSL.Checked)
			{
				_konfigurator.MdeHttpClientCredentialType = System.ServiceModel.HttpClientCredentialType.Basic;
			}
			else
			{
				_konfigurator.MdeHttpClientCredentialType = System.ServiceModel.HttpClientCredentialType.None;
			}
			//Anzeige aktualisieren
			txtWCFInternetURL.Text = _konfigurator.WCFZentraleServiceUrl;

			// SQL fields are disabled under SSL because btnTest_Click skips the SQL check then.
			if (chkSSL.Checked)
			{
				txtServer.Enabled = false;
				txtLogin.Enabled = false;
				txtPw.Enabled = false;
			}
			else
			{
				txtServer.Enabled = true;
				txtLogin.Enabled = true;
				txtPw.Enabled = true;
			}
		}

		private void btnCertificateActualisieren_Click(object sender, EventArgs e)
		{
			initCertificateList();
		}

		/// <summary>
		/// Only a single selection stores its thumbprint. Deselecting leaves the last stored
		/// thumbprint in place.
		/// </summary>
		private void lstView_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (lstView.SelectedIndices.Count > 1 || lstView.SelectedIndices.Count == 0)
			{
				return;
			}

			try
			{
				int index = lstView.SelectedIndices[0];
				string text = lstView.Items[index].Text;
				_konfigurator.ClientCertThumbprint = text;
			}
			catch
			{
				// do nothing
			}
		}

		/// <summary>
		/// Unchecking clears the proxy fields before disabling them, so the cleared values are what
		/// einstellungenSpeichern later stores.
		/// </summary>
		private void chkMitProxy_CheckStateChanged(object sender, EventArgs e)
		{
			if (chkMitProxy.Checked)
			{
				txtProxyIP.Enabled = true;
				txtProxyPort.Enabled = true;
				txtProxyUser.Enabled = true;
				txtProxyPasswort.Enabled = true;
			}
			else
			{
				txtProxyIP.Text = "";
				txtProxyPort.Text = "";
				txtProxyUser.Text = "";
				txtProxyPasswort.Text = "";

				txtProxyIP.Enabled = false;
				txtProxyPort.Enabled = false;
				txtProxyUser.Enabled = false;
				txtProxyPasswort.Enabled = false;
			}
		}

		#region Resize

		/// <summary>
		/// Restores the shared form position. On desktop Windows it hides the form last recorded in
		/// FormParent, unless that form has this form's name.
		/// </summary>
		private void frmKonfiguratorWcf2_Activated(object sender, EventArgs e)
		{
			Location = Konfigurator.FormLocation;
			Visible = true;

			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && Konfigurator.FormParent != null && Konfigurator.FormParent.Name != Name)
			{
				Konfigurator.FormParent.Visible = false;
			}
		}

		/// <summary>
		/// Saves the position for the next form. On desktop Windows it records this form as
		/// FormParent, which the next activated form hides.
		/// </summary>
		private void frmKonfiguratorWcf2_Deactivate(object sender, System.EventArgs e)
		{
			Konfigurator.FormLocation = this.Location;

			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
				Konfigurator.FormParent = this;
			}
		}

		private void frmKonfiguratorWcf2_Resize(object sender, System.EventArgs e)
		{
			//Nach einem Scrollen verändert sich die Größe des Fensters
			//Unter CE wird der Scroller deaktiviert
			//Damit kann dieses Event einfach abgebogen werden
			if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
			{
				// On Windows CE resizing is ignored. On desktop Windows the size is forced back to
				// the shared FormSize.
				return;
			}
			Size = Konfigurator.FormSize;
		}

		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// Builds four tabs (sync settings, mode, SSL, proxy) and the OK, Abbrechen and Speichern
		/// menu. It sets default port texts and attaches the Validating, GotFocus and
		/// CheckStateChanged handlers used above.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmKonfiguratorWcf2));
			this.btnTest = new System.Windows.Forms.Button();
			this.btnServerDataBase = new System.Windows.Forms.Button();
			this.btnOpenFolderDialog = new System.Windows.Forms.Button();
			this.label6 = new System.Windows.Forms.Label();
			this.txtDatabase = new System.Windows.Forms.TextBox();
			this.label14 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.txtWCFInternetURL = new System.Windows.Forms.TextBox();
			this.txtWCFServiceHostPort = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.txtWCFServiceHostIP = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.txtLogin = new System.Windows.Forms.TextBox();
			this.txtWCFCEDBName = new System.Windows.Forms.TextBox();
			this.txtPw = new System.Windows.Forms.TextBox();
			this.txtServer = new System.Windows.Forms.TextBox();
			this.label22 = new System.Windows.Forms.Label();
			this.label21 = new System.Windows.Forms.Label();
			this.label19 = new System.Windows.Forms.Label();
			this.adminMenu = new System.Windows.Forms.MainMenu();
			this.btnMenuOK = new System.Windows.Forms.MenuItem();
			this.btnMenuAbbrechen = new System.Windows.Forms.MenuItem();
			this.btnMenuSpeichern = new System.Windows.Forms.MenuItem();
			this.panel1 = new System.Windows.Forms.Panel();
			this.lblSubscriber = new System.Windows.Forms.Label();
			this.txtSubscriber = new System.Windows.Forms.TextBox();
			this.chkSSL = new System.Windows.Forms.CheckBox();
			this.tabMain = new System.Windows.Forms.TabControl();
			this.tabSynchronisation = new System.Windows.Forms.TabPage();
			this.tabMode = new System.Windows.Forms.TabPage();
			this.lblMode = new System.Windows.Forms.Label();
			this.panelMengeAusEAN = new System.Windows.Forms.Panel();
			this.rbtModeOffline = new System.Windows.Forms.RadioButton();
			this.rbtModeOnline = new System.Windows.Forms.RadioButton();
			this.tabPage3 = new System.Windows.Forms.TabPage();
			this.lstView = new System.Windows.Forms.ListView();
			this.btnCertificateActualisieren = new System.Windows.Forms.Button();
			this.tabProxy = new System.Windows.Forms.TabPage();
			this.chkMitProxy = new System.Windows.Forms.CheckBox();
			this.label7 = new System.Windows.Forms.Label();
			this.txtProxyUser = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.txtProxyPasswort = new System.Windows.Forms.TextBox();
			this.txtProxyPort = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtProxyIP = new System.Windows.Forms.TextBox();
			this.txtServerPort = new System.Windows.Forms.TextBox();
			this.panel1.SuspendLayout();
			this.tabMain.SuspendLayout();
			this.tabSynchronisation.SuspendLayout();
			this.tabMode.SuspendLayout();
			this.panelMengeAusEAN.SuspendLayout();
			this.tabPage3.SuspendLayout();
			this.tabProxy.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnTest
			// 
			this.btnTest.BackColor = System.Drawing.Color.LightGray;
			this.btnTest.Location = new System.Drawing.Point(5, 184);
			this.btnTest.Name = "btnTest";
			this.btnTest.Size = new System.Drawing.Size(223, 31);
			this.btnTest.TabIndex = 10;
			this.btnTest.Text = "Connection Test";
			this.btnTest.Click += new System.EventHandler(this.btnTest_Click);
			// 
			// btnServerDataBase
			// 
			this.btnServerDataBase.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular);
			this.btnServerDataBase.Location = new System.Drawing.Point(201, 70);
			this.btnServerDataBase.Name = "btnServerDataBase";
			this.btnServerDataBase.Size = new System.Drawing.Size(27, 17);
			this.btnServerDataBase.TabIndex = 6;
			this.btnServerDataBase.Text = "...";
			this.btnServerDataBase.Click += new System.EventHandler(this.btnServerDataBase_Click);
			// 
			// btnOpenFolderDialog
			// 
			this.btnOpenFolderDialog.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular);
			this.btnOpenFolderDialog.Location = new System.Drawing.Point(201, 158);
			this.btnOpenFolderDialog.Name = "btnOpenFolderDialog";
			this.btnOpenFolderDialog.Size = new System.Drawing.Size(27, 17);
			this.btnOpenFolderDialog.TabIndex = 9;
			this.btnOpenFolderDialog.Text = "...";
			this.btnOpenFolderDialog.Click += new System.EventHandler(this.btnOpenFolderDialog_Click);
			// 
			// label6
			// 
			this.label6.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label6.Location = new System.Drawing.Point(5, 70);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(82, 16);
			this.label6.Text = " Publ.-DB *";
			// 
			// txtDatabase
			// 
			this.txtDatabase.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtDatabase.Location = new System.Drawing.Point(88, 70);
			this.txtDatabase.Name = "txtDatabase";
			this.txtDatabase.ReadOnly = true;
			this.txtDatabase.Size = new System.Drawing.Size(112, 17);
			this.txtDatabase.TabIndex = 11;
			// 
			// label14
			// 
			this.label14.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label14.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Regular);
			this.label14.ForeColor = System.Drawing.Color.Blue;
			this.label14.Location = new System.Drawing.Point(140, 141);
			this.label14.Name = "label14";
			this.label14.Size = new System.Drawing.Size(85, 11);
			this.label14.Tag = "185";
			this.label14.Text = "* Pflichtfelder";
			// 
			// label4
			// 
			this.label4.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label4.Location = new System.Drawing.Point(5, 105);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(223, 16);
			this.label4.Text = " Internet-URL";
			// 
			// txtWCFInternetURL
			// 
			this.txtWCFInternetURL.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtWCFInternetURL.Location = new System.Drawing.Point(5, 122);
			this.txtWCFInternetURL.Name = "txtWCFInternetURL";
			this.txtWCFInternetURL.ReadOnly = true;
			this.txtWCFInternetURL.Size = new System.Drawing.Size(223, 17);
			this.txtWCFInternetURL.TabIndex = 12;
			// 
			// txtWCFServiceHostPort
			// 
			this.txtWCFServiceHostPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtWCFServiceHostPort.Location = new System.Drawing.Point(194, 2);
			this.txtWCFServiceHostPort.Name = "txtWCFServiceHostPort";
			this.txtWCFServiceHostPort.Size = new System.Drawing.Size(34, 17);
			this.txtWCFServiceHostPort.TabIndex = 2;
			this.txtWCFServiceHostPort.Text = "8002";
			this.txtWCFServiceHostPort.GotFocus += new System.EventHandler(this.txtWCFServiceHostPort_GotFocus);
			this.txtWCFServiceHostPort.Validating += new System.ComponentModel.CancelEventHandler(this.txtWCFServiceHostPort_Validating);
			// 
			// label3
			// 
			this.label3.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label3.Location = new System.Drawing.Point(5, 2);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(98, 17);
			this.label3.Text = " Service Host  IP *";
			// 
			// txtWCFServiceHostIP
			// 
			this.txtWCFServiceHostIP.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtWCFServiceHostIP.Location = new System.Drawing.Point(104, 2);
			this.txtWCFServiceHostIP.Name = "txtWCFServiceHostIP";
			this.txtWCFServiceHostIP.Size = new System.Drawing.Size(90, 17);
			this.txtWCFServiceHostIP.TabIndex = 1;
			this.txtWCFServiceHostIP.Text = "10.160.215.177";
			this.txtWCFServiceHostIP.GotFocus += new System.EventHandler(this.txtWCFServiceHostIP_GotFocus);
			this.txtWCFServiceHostIP.Validating += new System.ComponentModel.CancelEventHandler(this.txtWCFServiceHostIP_Validating);
			// 
			// label5
			// 
			this.label5.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label5.Location = new System.Drawing.Point(5, 141);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(223, 16);
			this.label5.Text = " CE Database *";
			// 
			// txtLogin
			// 
			this.txtLogin.AcceptsReturn = true;
			this.txtLogin.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtLogin.Location = new System.Drawing.Point(88, 36);
			this.txtLogin.Name = "txtLogin";
			this.txtLogin.Size = new System.Drawing.Size(140, 17);
			this.txtLogin.TabIndex = 4;
			this.txtLogin.GotFocus += new System.EventHandler(this.txtLogin_GotFocus);
			// 
			// txtWCFCEDBName
			// 
			this.txtWCFCEDBName.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtWCFCEDBName.Location = new System.Drawing.Point(5, 158);
			this.txtWCFCEDBName.Name = "txtWCFCEDBName";
			this.txtWCFCEDBName.Size = new System.Drawing.Size(195, 17);
			this.txtWCFCEDBName.TabIndex = 13;
			// 
			// txtPw
			// 
			this.txtPw.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtPw.Location = new System.Drawing.Point(88, 53);
			this.txtPw.Name = "txtPw";
			this.txtPw.PasswordChar = '*';
			this.txtPw.Size = new System.Drawing.Size(140, 17);
			this.txtPw.TabIndex = 5;
			this.txtPw.GotFocus += new System.EventHandler(this.txtPw_GotFocus);
			// 
			// txtServer
			// 
			this.txtServer.AcceptsReturn = true;
			this.txtServer.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtServer.Location = new System.Drawing.Point(88, 19);
			this.txtServer.Name = "txtServer";
			this.txtServer.Size = new System.Drawing.Size(106, 17);
			this.txtServer.TabIndex = 3;
			this.txtServer.GotFocus += new System.EventHandler(this.txtServer_GotFocus);
			// 
			// label22
			// 
			this.label22.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label22.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label22.Location = new System.Drawing.Point(5, 20);
			this.label22.Name = "label22";
			this.label22.Size = new System.Drawing.Size(82, 16);
			this.label22.Text = " Server*";
			// 
			// label21
			// 
			this.label21.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label21.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label21.Location = new System.Drawing.Point(5, 53);
			this.label21.Name = "label21";
			this.label21.Size = new System.Drawing.Size(82, 16);
			this.label21.Text = " Password";
			// 
			// label19
			// 
			this.label19.BackColor = System.Drawing.Color.LightSteelBlue;
			this.label19.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label19.Location = new System.Drawing.Point(5, 37);
			this.label19.Name = "label19";
			this.label19.Size = new System.Drawing.Size(82, 15);
			this.label19.Text = " Login *";
			// 
			// adminMenu
			// 
			this.adminMenu.MenuItems.Add(this.btnMenuOK);
			this.adminMenu.MenuItems.Add(this.btnMenuAbbrechen);
			this.adminMenu.MenuItems.Add(this.btnMenuSpeichern);
			// 
			// btnMenuOK
			// 
			this.btnMenuOK.Text = "OK";
			this.btnMenuOK.Click += new System.EventHandler(this.btnMenuOK_Click);
			// 
			// btnMenuAbbrechen
			// 
			this.btnMenuAbbrechen.Text = "Abbrechen";
			this.btnMenuAbbrechen.Click += new System.EventHandler(this.btnMenuAbbrechen_Click);
			// 
			// btnMenuSpeichern
			// 
			this.btnMenuSpeichern.Text = "Speichern";
			this.btnMenuSpeichern.Click += new System.EventHandler(this.btnMenuSpeichern_Click);
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.White;
			this.panel1.Controls.Add(this.txtServerPort);
			this.panel1.Controls.Add(this.txtServer);
			this.panel1.Controls.Add(this.lblSubscriber);
			this.panel1.Controls.Add(this.txtSubscriber);
			this.panel1.Controls.Add(this.label22);
			this.panel1.Controls.Add(this.btnTest);
			this.panel1.Controls.Add(this.label19);
			this.panel1.Controls.Add(this.btnServerDataBase);
			this.panel1.Controls.Add(this.btnOpenFolderDialog);
			this.panel1.Controls.Add(this.label21);
			this.panel1.Controls.Add(this.label6);
			this.panel1.Controls.Add(this.txtDatabase);
			this.panel1.Controls.Add(this.label14);
			this.panel1.Controls.Add(this.label4);
			this.panel1.Controls.Add(this.txtPw);
			this.panel1.Controls.Add(this.txtWCFInternetURL);
			this.panel1.Controls.Add(this.txtWCFCEDBName);
			this.panel1.Controls.Add(this.txtWCFServiceHostPort);
			this.panel1.Controls.Add(this.label3);
			this.panel1.Controls.Add(this.txtLogin);
			this.panel1.Controls.Add(this.label5);
			this.panel1.Controls.Add(this.txtWCFServiceHostIP);
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(232, 220);
			this.panel1.Tag = "";
			// 
			// lblSubscriber
			// 
			this.lblSubscriber.BackColor = System.Drawing.Color.LightSteelBlue;
			this.lblSubscriber.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.lblSubscriber.Location = new System.Drawing.Point(5, 87);
			this.lblSubscriber.Name = "lblSubscriber";
			this.lblSubscriber.Size = new System.Drawing.Size(82, 17);
			this.lblSubscriber.Text = " Subscriber *";
			// 
			// txtSubscriber
			// 
			this.txtSubscriber.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtSubscriber.Location = new System.Drawing.Point(88, 87);
			this.txtSubscriber.Name = "txtSubscriber";
			this.txtSubscriber.Size = new System.Drawing.Size(140, 17);
			this.txtSubscriber.TabIndex = 7;
			// 
			// chkSSL
			// 
			this.chkSSL.BackColor = System.Drawing.SystemColors.Info;
			this.chkSSL.Location = new System.Drawing.Point(3, 8);
			this.chkSSL.Name = "chkSSL";
			this.chkSSL.Size = new System.Drawing.Size(223, 15);
			this.chkSSL.TabIndex = 18;
			this.chkSSL.Text = "SSL activation";
			this.chkSSL.CheckStateChanged += new System.EventHandler(this.chkSSL_CheckStateChanged);
			// 
			// tabMain
			// 
			this.tabMain.Controls.Add(this.tabSynchronisation);
			this.tabMain.Controls.Add(this.tabMode);
			this.tabMain.Controls.Add(this.tabPage3);
			this.tabMain.Controls.Add(this.tabProxy);
			this.tabMain.Location = new System.Drawing.Point(0, 0);
			this.tabMain.Name = "tabMain";
			this.tabMain.SelectedIndex = 0;
			this.tabMain.Size = new System.Drawing.Size(240, 248);
			this.tabMain.TabIndex = 1;
			// 
			// tabSynchronisation
			// 
			this.tabSynchronisation.BackColor = System.Drawing.Color.White;
			this.tabSynchronisation.Controls.Add(this.panel1);
			this.tabSynchronisation.Location = new System.Drawing.Point(0, 0);
			this.tabSynchronisation.Name = "tabSynchronisation";
			this.tabSynchronisation.Size = new System.Drawing.Size(240, 225);
			this.tabSynchronisation.Text = "Synchronisation";
			// 
			// tabMode
			// 
			this.tabMode.Controls.Add(this.lblMode);
			this.tabMode.Controls.Add(this.panelMengeAusEAN);
			this.tabMode.Location = new System.Drawing.Point(0, 0);
			this.tabMode.Name = "tabMode";
			this.tabMode.Size = new System.Drawing.Size(232, 222);
			this.tabMode.Text = "Mode";
			// 
			// lblMode
			// 
			this.lblMode.BackColor = System.Drawing.SystemColors.Info;
			this.lblMode.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.lblMode.Location = new System.Drawing.Point(5, 4);
			this.lblMode.Name = "lblMode";
			this.lblMode.Size = new System.Drawing.Size(232, 20);
			this.lblMode.Text = "Database mode ";
			this.lblMode.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// panelMengeAusEAN
			// 
			this.panelMengeAusEAN.BackColor = System.Drawing.SystemColors.Info;
			this.panelMengeAusEAN.Controls.Add(this.rbtModeOffline);
			this.panelMengeAusEAN.Controls.Add(this.rbtModeOnline);
			this.panelMengeAusEAN.Location = new System.Drawing.Point(5, 27);
			this.panelMengeAusEAN.Name = "panelMengeAusEAN";
			this.panelMengeAusEAN.Size = new System.Drawing.Size(232, 83);
			// 
			// rbtModeOffline
			// 
			this.rbtModeOffline.Location = new System.Drawing.Point(12, 49);
			this.rbtModeOffline.Name = "rbtModeOffline";
			this.rbtModeOffline.Size = new System.Drawing.Size(158, 20);
			this.rbtModeOffline.TabIndex = 1;
			this.rbtModeOffline.Tag = "292";
			this.rbtModeOffline.Text = "Offline";
			// 
			// rbtModeOnline
			// 
			this.rbtModeOnline.Location = new System.Drawing.Point(12, 13);
			this.rbtModeOnline.Name = "rbtModeOnline";
			this.rbtModeOnline.Size = new System.Drawing.Size(158, 20);
			this.rbtModeOnline.TabIndex = 0;
			this.rbtModeOnline.Tag = "291";
			this.rbtModeOnline.Text = "Online";
			// 
			// tabPage3
			// 
			this.tabPage3.BackColor = System.Drawing.Color.White;
			this.tabPage3.Controls.Add(this.lstView);
			this.tabPage3.Controls.Add(this.btnCertificateActualisieren);
			this.tabPage3.Controls.Add(this.chkSSL);
			this.tabPage3.Location = new System.Drawing.Point(0, 0);
			this.tabPage3.Name = "tabPage3";
			this.tabPage3.Size = new System.Drawing.Size(232, 222);
			this.tabPage3.Text = "SSL";
			// 
			// lstView
			// 
			this.lstView.Location = new System.Drawing.Point(3, 36);
			this.lstView.Name = "lstView";
			this.lstView.Size = new System.Drawing.Size(229, 138);
			this.lstView.TabIndex = 21;
			this.lstView.View = System.Windows.Forms.View.Details;
			this.lstView.SelectedIndexChanged += new System.EventHandler(this.lstView_SelectedIndexChanged);
			// 
			// btnCertificateActualisieren
			// 
			this.btnCertificateActualisieren.BackColor = System.Drawing.Color.LightGray;
			this.btnCertificateActualisieren.Location = new System.Drawing.Point(92, 179);
			this.btnCertificateActualisieren.Name = "btnCertificateActualisieren";
			this.btnCertificateActualisieren.Size = new System.Drawing.Size(139, 33);
			this.btnCertificateActualisieren.TabIndex = 20;
			this.btnCertificateActualisieren.Text = "Aktualisieren";
			this.btnCertificateActualisieren.Click += new System.EventHandler(this.btnCertificateActualisieren_Click);
			// 
			// tabProxy
			// 
			this.tabProxy.BackColor = System.Drawing.Color.White;
			this.tabProxy.Controls.Add(this.chkMitProxy);
			this.tabProxy.Controls.Add(this.label7);
			this.tabProxy.Controls.Add(this.txtProxyUser);
			this.tabProxy.Controls.Add(this.label2);
			this.tabProxy.Controls.Add(this.txtProxyPasswort);
			this.tabProxy.Controls.Add(this.txtProxyPort);
			this.tabProxy.Controls.Add(this.label1);
			this.tabProxy.Controls.Add(this.txtProxyIP);
			this.tabProxy.Location = new System.Drawing.Point(0, 0);
			this.tabProxy.Name = "tabProxy";
			this.tabProxy.Size = new System.Drawing.Size(232, 222);
			this.tabProxy.Text = "Proxy";
			// 
			// chkMitProxy
			// 
			this.chkMitProxy.BackColor = System.Drawing.SystemColors.Info;
			this.chkMitProxy.Location = new System.Drawing.Point(3, 7);
			this.chkMitProxy.Name = "chkMitProxy";
			this.chkMitProxy.Size = new System.Drawing.Size(223, 15);
			this.chkMitProxy.TabIndex = 1;
			this.chkMitProxy.Text = "Internetzugriff mittels Proxyserver";
			this.chkMitProxy.CheckStateChanged += new System.EventHandler(this.chkMitProxy_CheckStateChanged);
			// 
			// label7
			// 
			this.label7.BackColor = System.Drawing.SystemColors.Info;
			this.label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label7.Location = new System.Drawing.Point(3, 48);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(96, 15);
			this.label7.Text = "User";
			// 
			// txtProxyUser
			// 
			this.txtProxyUser.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtProxyUser.Location = new System.Drawing.Point(102, 46);
			this.txtProxyUser.Name = "txtProxyUser";
			this.txtProxyUser.Size = new System.Drawing.Size(89, 17);
			this.txtProxyUser.TabIndex = 4;
			// 
			// label2
			// 
			this.label2.BackColor = System.Drawing.SystemColors.Info;
			this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label2.Location = new System.Drawing.Point(3, 65);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(96, 15);
			this.label2.Text = "Passwort";
			// 
			// txtProxyPasswort
			// 
			this.txtProxyPasswort.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtProxyPasswort.Location = new System.Drawing.Point(102, 63);
			this.txtProxyPasswort.Name = "txtProxyPasswort";
			this.txtProxyPasswort.PasswordChar = '*';
			this.txtProxyPasswort.Size = new System.Drawing.Size(89, 17);
			this.txtProxyPasswort.TabIndex = 5;
			// 
			// txtProxyPort
			// 
			this.txtProxyPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtProxyPort.Location = new System.Drawing.Point(192, 29);
			this.txtProxyPort.Name = "txtProxyPort";
			this.txtProxyPort.Size = new System.Drawing.Size(34, 17);
			this.txtProxyPort.TabIndex = 3;
			// 
			// label1
			// 
			this.label1.BackColor = System.Drawing.SystemColors.Info;
			this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
			this.label1.Location = new System.Drawing.Point(3, 31);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(96, 15);
			this.label1.Text = "Proxy IP";
			// 
			// txtProxyIP
			// 
			this.txtProxyIP.AcceptsTab = true;
			this.txtProxyIP.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtProxyIP.Location = new System.Drawing.Point(102, 29);
			this.txtProxyIP.Name = "txtProxyIP";
			this.txtProxyIP.Size = new System.Drawing.Size(89, 17);
			this.txtProxyIP.TabIndex = 2;
			// 
			// txtServerPort
			// 
			this.txtServerPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.txtServerPort.Location = new System.Drawing.Point(194, 19);
			this.txtServerPort.Name = "txtServerPort";
			this.txtServerPort.Size = new System.Drawing.Size(34, 17);
			this.txtServerPort.TabIndex = 18;
			this.txtServerPort.Text = "1433";
			// 
			// frmKonfiguratorWcf2
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(240, 290);
			this.Controls.Add(this.tabMain);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.adminMenu;
			this.MinimizeBox = false;
			this.Name = "frmKonfiguratorWcf2";
			this.Tag = "";
			this.Text = "Administration";
			this.Deactivate += new System.EventHandler(this.frmKonfiguratorWcf2_Deactivate);
			this.Activated += new System.EventHandler(this.frmKonfiguratorWcf2_Activated);
			this.Resize += new System.EventHandler(this.frmKonfiguratorWcf2_Resize);
			this.panel1.ResumeLayout(false);
			this.tabMain.ResumeLayout(false);
			this.tabSynchronisation.ResumeLayout(false);
			this.tabMode.ResumeLayout(false);
			this.panelMengeAusEAN.ResumeLayout(false);
			this.tabPage3.ResumeLayout(false);
			this.tabProxy.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
