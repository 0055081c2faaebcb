/*
 * Wraps a local SQL Server Compact database on the device and a central SQL Server. The central
 * server is reached directly through SqlClient, or through ZentraleServiceManager when certificate
 * credentials are configured. Local changes run against the CE file and are also written as Base64
 * lines into a per-machine DML file, which SendSql later replays in one server transaction or
 * uploads compressed, and passes to a FAIL folder when it is rejected. SyncWcfGenerateSqlCEDB
 * replaces the CE file with a server-built zipped copy and then writes the settings back into it.
 * All local queries share one lazily created SqlCeConnection, and the publisher query methods
 * share one flag that limits their error dialogs.
 */
using System;
using System.IO;
using System.Data;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Collections;
using System.Security.Cryptography.X509Certificates;
using System.Data.SqlServerCe;
using System.Data.SqlClient;
using System.ServiceModel;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Reflection;
using ZentraleService = belnetor.MDE.Device.App;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Every call reads paths, server names, credentials and the credential type from the
    /// Konfigurator, so changes there take effect on the next call. The one exception is the CE
    /// connection string, which is fixed once the connection object has been created.
    /// </summary>
    public class DBManager
    {
        private Konfigurator _konfigurator;
        /// <summary>
        /// The one connection to the local database that every CE query method reuses. It is null
        /// until OpenConnectionCE creates it and becomes null again after CloseConnection.
        /// </summary>
        private SqlCeConnection _lokaleVerbindung;
        /// <summary>
        /// Maps Tabelle to the last Tan for this machine. MdeTanLoad fills it and MdeTanClear sets
        /// it to null, so getTanFromDictionary only works between those two calls.
        /// </summary>
        private Dictionary<string, int> _dictionaryTan;

        /// <summary>
        /// Tri-state caches for the table probes, where null means not yet probed. OpenConnectionCE
        /// resets both to null on each call, and most local queries call it, so a cached answer
        /// only lasts until the next local query.
        /// </summary>
        private bool? _mitRueckverfolgbarkeit = null;
        private bool? _mitAbaArtikelEAN = null;
        /// <summary>
        /// Counts failed sendSql transactions. A successful commit resets it to zero, and after a
        /// failure it is checked before the DML file is handed to sendSqlFail.
        /// </summary>
        private int _send_sql_attempt = 0;
        /// <summary>
        /// Shared by executeProcedure, getDataSetFromPublisher and getDataTableFromPublisher. After
        /// one failure dialog it is false, so later failures stay silent until any of these methods
        /// succeeds and sets it back to true.
        /// </summary>
        private bool _showErrorMessage = true;

        /// <summary>
        /// Returns the shared connection as it is, without opening it, so it may be null or closed.
        /// </summary>
        internal SqlCeConnection LokaleVerbindung
        {
            get
            {
                return _lokaleVerbindung;
            }
        }

        internal Konfigurator Konfiguration
        {
            get
            {
                return _konfigurator;
            }
        }

        public bool MitRueckverfolgbarkeit
        {
            get
            {
                // The probe runs only when the cache is empty. getDataTableFromCE returns null
                // when the query throws, so a missing abaPaletten table means false and any
                // successful query means true, even one with no rows.
                if(!_mitRueckverfolgbarkeit.HasValue)
                {
                    // The Mandant = -1 filter has no effect on the result; only whether the query
                    // fails or succeeds matters.
                    if (this.getDataTableFromCE("SELECT 1 FROM abaPaletten WHERE Mandant = -1","abaPaletten") == null)
                    {
                        _mitRueckverfolgbarkeit = false;
                    }
                    else
                    {
                        _mitRueckverfolgbarkeit = true;
                    }
                }

                if (_mitRueckverfolgbarkeit == true)
                    return true;
                else
                    return false;
            }
        }

        public bool MitAbaArtikelEAN
        {
            get
            {
                if (!_mitAbaArtikelEAN.HasValue)
                {
                    // WHERE 1 = 2 never returns rows, but the query still fails when abaArtikelEAN
                    // is missing, which is what the null check detects.
                    if (this.getDataTableFromCE("SELECT 1 FROM abaArtikelEAN WHERE 1 = 2", "abaArtikelEAN") == null)
                    {
                        _mitAbaArtikelEAN = false;
                    }
                    else
                    {
                        _mitAbaArtikelEAN = true;
                    }
                }

                if (_mitAbaArtikelEAN == true)
                    return true;
                else
                    return false;
            }
        }

        public DBManager(Konfigurator konfigurator)
        {
            _konfigurator = konfigurator;
            // ServicePointManager.CertificatePolicy is process-wide, so this assignment affects
            // every HttpWebRequest made afterwards, including the downloads in
            // SyncWcfGenerateSqlCEDB and ListOpenSollBelegkoepfe.
            System.Net.ServicePointManager.CertificatePolicy = new CustomCertificatePolicy();
        }

        /// <summary>
        /// Methode um die lokale Verbindung zur Datenbank zu öffnen
        /// </summary>
        public void OpenConnectionCE(string databasePath)
        {
            //check if the database exists because the sqlce automaticly creates a new one by opening the connection
            if (File.Exists(databasePath) == false)
            {
                // Returning here leaves the probe caches and the connection untouched. If the
                // connection is still null, callers that then create commands on it will fail.
                return;
            }

            // Clearing the caches forces the next MitRueckverfolgbarkeit or MitAbaArtikelEAN read
            // to probe again, because the database behind the connection may have been replaced.
            _mitRueckverfolgbarkeit = null;
            _mitAbaArtikelEAN = null;

            try
            {
                // databasePath is used only when the connection object is created. If a connection
                // already exists, a different path is ignored, so CloseConnection must run first
                // to switch to another file.
                if (_lokaleVerbindung == null)
                {
                    _lokaleVerbindung = new SqlCeConnection();
                    _lokaleVerbindung.ConnectionString = this.GetServerCEConnectionString(databasePath);
                }

                if (_lokaleVerbindung.State != System.Data.ConnectionState.Open)
                {
                    _lokaleVerbindung.Open();
                }
            }
            catch (SqlCeException ex)
            {
                // Errors are shown in a dialog and not rethrown, so the caller goes on with a
                // connection that is not open.
                DBManager.ShowErrors(ex);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.ToString(), "Error");
            }
        }

        /// <summary>
        /// Methode um die lokale Verbindung zur Datenbank zu öffnen
        /// </summary>
        public void OpenConnectionCE()
        {
            // Uses the configured DataBasePath. Most query methods call this before each command,
            // so explicit opening is rarely needed.
            OpenConnectionCE(_konfigurator.DataBasePath);
        }

        /// <summary>
        /// Methode um die lokale Verbindung zur Datenbank zu schließen
        /// </summary>
        public void CloseConnection()
        {
            try
            {
                if(_lokaleVerbindung != null)
                {
                    if (_lokaleVerbindung.State != System.Data.ConnectionState.Closed)
                    {
                        // Close runs only when the state is not Closed, so calling CloseConnection
                        // twice, or on a connection that never opened, does no harm.
                        _lokaleVerbindung.Close();
                    }

                    // Setting the field to null makes the next OpenConnectionCE build a new
                    // connection from the current path. SyncWcfGenerateSqlCEDB and
                    // LoadConfigFromDB depend on this after the file changes.
                    _lokaleVerbindung = null;
                    GC.Collect();
                }    
            }
            catch (SqlCeException ex)
            {
                DBManager.ShowErrors(ex);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.ToString(), "Error");
            }
        }

        /// <summary>
        /// Sends an HTTPS GET with the client certificate from Security.GetCertificate and
        /// deserializes the response body into a list of SollBelegkopf. Exceptions from GetResponse
        /// or from deserialization propagate to the caller.
        /// </summary>
        public List<belnetor.MDE.BelegeServices.SollBelegkopf> ListOpenSollBelegkoepfe(string machineId, string belegKennzeichen)
        {
            string url = "https://mde-server.example:8001/mde/belegservice/opensollbelegkoepfe?mandant=88&machine=&browserId=7";
            X509Certificate clientCertificate = Security.GetCertificate("CLIENT_CERT_THUMBPRINT");
            HttpWebRequest request = Communication.CreateSecureHttpGetRequest(url, clientCertificate);
            List<belnetor.MDE.BelegeServices.SollBelegkopf> list = new List<belnetor.MDE.BelegeServices.SollBelegkopf>();
            using (Stream streamResponse = request.GetResponse().GetResponseStream())
            {
                list = Communication.Deserialize<List<belnetor.MDE.BelegeServices.SollBelegkopf>>(streamResponse);
            }
            return list;
        }

        private string getPublisherSyncVersion()
        {
            // Reads the publisher's version row for the app 'mde'. The method returns an empty
            // string when the query fails, returns no row, or the version is NULL.
            string query = "SELECT version FROM abaSysSync where app = 'mde'";
            DataTable dt = this.GetDataTableFromPublisher(query, "abaSysSync");
            string retSyncVersion = string.Empty;
            if (dt != null)
            {
                if (dt.Rows.Count > 0)
                {
                    if (dt.Rows.Count > 0)
                    {
                        retSyncVersion = (dt.Rows[0].IsNull("version")) ? string.Empty : (string)dt.Rows[0]["version"];
                    }
                }
            }
            return retSyncVersion;
        }

        /// <summary>
        /// Returns true when the publisher has no version. Otherwise the first three version parts
        /// must equal the running assembly's parts; on a mismatch the user sees a dialog and false
        /// is returned.
        /// </summary>
        public bool ValidateSyncVersion()
        {
            bool isValid = true;
            string publisherSyncVersion = this.getPublisherSyncVersion();
            if (publisherSyncVersion == string.Empty)
            {
                return isValid;
            }
            AssemblyName myAssemblyName = Assembly.GetExecutingAssembly().GetName();
            int appMajor = myAssemblyName.Version.Major;
            int appMinor = myAssemblyName.Version.Minor;
            int appBuild = myAssemblyName.Version.Build;
            int appRevision = myAssemblyName.Version.Revision;
            string currVersion = myAssemblyName.Version.Major + "." + myAssemblyName.Version.Minor + "." + myAssemblyName.Version.Build + "." + myAssemblyName.Version.Revision;
            // The publisher version must have at least four dot-separated integer parts. Fewer
            // parts make the index throw, and a non-numeric part makes int.Parse throw, and
            // neither is caught here.
            string[] pubversion_arr = publisherSyncVersion.Split('.');
            int pubMajor = int.Parse(pubversion_arr[0]);
            int pubMinor = int.Parse(pubversion_arr[1]);
            int pubBuild = int.Parse(pubversion_arr[2]);
            int pubRevision = int.Parse(pubversion_arr[3]);

            if (appMajor != pubMajor || appMinor != pubMinor || appBuild != pubBuild)
            {
                isValid = false;
            }
            if (isValid)
            {
                return isValid;
            }
            string msgError = "Achtung! \nDie Synchronisierung wurde abgebrochen. \nDie Version der Gerätesoftware {0} stimmt nicht mit der Version der Datenbank {1} überein.";
            msgError = string.Format(msgError, currVersion, publisherSyncVersion);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            MessageBox.Show(msgError, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            return isValid;
        }

        /// <summary>
        /// Erstellt anhand der übergebenen Parameter SqlCe Datenbank
        /// </summary>
        /// <returns></returns>
        public bool SyncWcfGenerateSqlCEDB()
        {
            // Asks the central service to build a fresh CE database for this machine, downloads it
            // as a zip, replaces the local file, then writes the settings back and reopens. It
            // returns false on any failure and reports errors in dialogs, not exceptions.
            bool isSuccessful = true;

            // The connection has to be closed so the .sdf file can be deleted or overwritten
            // during extraction.
            this.CloseConnection();
            string tmpDatabasePath = string.Empty;
            string pathZIP = string.Empty;
            string dbZipFile = string.Empty;
            DateTime dtStart = DateTime.Now;

            // Initialises the static ZentraleServiceManager with the current settings so the other
            // service calls, such as UploadSql and ExecuteSql, use the same endpoint and
            // credentials.
            ZentraleService.ZentraleServiceManager.Init(this._konfigurator.WCFZentraleServiceUrl, this._konfigurator.MdeHttpClientCredentialType, this._konfigurator.ClientCertThumbprint, 
                                                        this._konfigurator.WCFProxy, this._konfigurator.WCFProxyIP, this._konfigurator.WCFProxyPort, this._konfigurator.WCFProxyUser, this._konfigurator.WCFProxyPasswort);
            try
            {
                System.ServiceModel.BasicHttpBinding basicHttpBinding = new System.ServiceModel.BasicHttpBinding();
                // Transport security with client certificates is set up only for the Certificate
                // credential type; otherwise the binding uses its default security.
                if (this._konfigurator.MdeHttpClientCredentialType == HttpClientCredentialType.Certificate)
                {
                    basicHttpBinding.Security.Mode = System.ServiceModel.BasicHttpSecurityMode.Transport;
                    basicHttpBinding.Security.Transport.ClientCredentialType = System.ServiceModel.HttpClientCredentialType.Certificate;
                }

                // Raising the size limits to int.MaxValue stops WCF from rejecting large responses
                // at its default message size quota.
                basicHttpBinding.MaxReceivedMessageSize = int.MaxValue;
                basicHttpBinding.MaxBufferPoolSize = int.MaxValue;
                basicHttpBinding.MaxBufferSize = int.MaxValue;
                // Building the database on the server can take long, so send and receive time out
                // only after 59 minutes.
                basicHttpBinding.ReceiveTimeout = new TimeSpan(0, 59, 0);
                basicHttpBinding.SendTimeout = new TimeSpan(0, 59, 0);

                System.ServiceModel.EndpointAddress endpointAddress = new System.ServiceModel.EndpointAddress(this._konfigurator.WCFZentraleServiceUrl);
                ZentraleService.ZentraleServiceClient zentraleServiceClient =
                    new ZentraleService.ZentraleServiceClient(basicHttpBinding, endpointAddress);

                if (this._konfigurator.MdeHttpClientCredentialType == HttpClientCredentialType.Certificate)
                {
                    zentraleServiceClient.ClientCredentials.ClientCertificate.SetCertificate(System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser, System.Security.Cryptography.X509Certificates.StoreName.My,
                        System.Security.Cryptography.X509Certificates.X509FindType.FindByThumbprint, this._konfigurator.ClientCertThumbprint);
                }

                // The server returns a path for the database it created. Only an empty or null
                // result is treated as failure; the path itself is used only when deleting on a
                // later general exception.
                tmpDatabasePath = zentraleServiceClient.CreateSqlCeDB(_konfigurator.MachineID, this._konfigurator.ServerDatabase, this._konfigurator.Settings.DatabaseModeOnline);
                if (tmpDatabasePath == null || tmpDatabasePath == string.Empty)
                {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    // Message 5207 is shown and the method returns false before the old database
                    // is reopened, so the connection stays closed here.
                    Messages.ZeigeMeldung(5207); return false;
                }

                // Example: with WCFFileServiceUrl "{base}" and MachineID "M01", the download URL
                // becomes "{base}/database=M01.zip".
                var fileServiceUriForClient = this._konfigurator.WCFFileServiceUrl + @"/database={0}.zip";
                fileServiceUriForClient = string.Format(fileServiceUriForClient, this._konfigurator.MachineID);

                System.Net.HttpWebRequest webRequest = (HttpWebRequest)System.Net.WebRequest.Create(fileServiceUriForClient);
                // The timeout is in milliseconds, so 600000 allows ten minutes for the download.
                webRequest.Timeout = 600000;
                if (this._konfigurator.MdeHttpClientCredentialType == HttpClientCredentialType.Certificate)
                {
                    // The certificate already loaded into the WCF client from the CurrentUser My
                    // store is reused for the plain HTTP download.
                    webRequest.ClientCertificates.Add(zentraleServiceClient.ClientCredentials.ClientCertificate.Certificate);
                }
                pathZIP = Path.GetDirectoryName(_konfigurator.DataBasePath);
                // The zip is stored next to the database with the extension swapped; for example,
                // "\Storage\MDE\mde.sdf" becomes "\Storage\MDE\mde.zip". Replace changes every
                // ".sdf" in the path, not only the last one.
                dbZipFile = _konfigurator.DataBasePath.Replace(".sdf", ".zip");
                using (Stream dataStream = webRequest.GetResponse().GetResponseStream())
                {
                    // FileManager.Save writes the response stream to dbZipFile.
                    FileManager.Save(dbZipFile, dataStream);
                    dataStream.Close();
                    dataStream.Dispose();
                }
            }
            catch (Microsoft.Tools.ServiceModel.CFFaultException fex)
            {
                // A fault whose FaultMessage contains "FailedAuthentication" shows message 5209;
                // any other fault shows its raw message. FaultMessage, message, inner message and
                // stack trace are logged.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                if(fex.FaultMessage != null && fex.FaultMessage.Contains("FailedAuthentication"))
                {
                    Messages.ZeigeMeldung(5209); 
                }
                else
                {
                    MessageBox.Show(fex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }

                string ex = string.Empty;
                if (fex.FaultMessage != null && fex.FaultMessage != string.Empty)
                    ex = ex + fex.FaultMessage;

                ex = ex + "\n" + fex.Message;
                if (fex.InnerException != null && fex.InnerException.Message != string.Empty)
                    ex = ex + "\n" + fex.InnerException.Message;
                ex = ex + "\n" + fex.StackTrace;
                Log.Save(ex);
                isSuccessful = false;
            }
            catch (System.IO.IOException ex1)
            {
                // IOException, SoapException and WebException are handled in the same way: the
                // message is shown, then the message, stack trace and inner message are logged.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                string ex = ex1.Message;
                MessageBox.Show(ex, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                ex = ex1.Message + "\n" + ex1.StackTrace;
                if (ex1.InnerException != null && ex1.InnerException.Message != string.Empty)
                    ex = ex + "\n" + ex1.InnerException.Message;
                Log.Save(ex);
                isSuccessful = false;
            }
            catch(System.Web.Services.Protocols.SoapException vex)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                MessageBox.Show(vex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                string ex = vex.Message + "\n" + vex.StackTrace;
                if (vex.InnerException != null && vex.InnerException.Message != string.Empty)
                    ex = ex + "\n" + vex.InnerException.Message;
                Log.Save(ex);
                isSuccessful = false;
            }
            catch(System.Net.WebException wex)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                MessageBox.Show(wex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                string ex = string.Empty;
                ex = wex.Message + "\n" + wex.StackTrace;
                if (wex.InnerException != null && wex.InnerException.Message != string.Empty)
                    ex = ex + "\n" + wex.InnerException.Message;
                Log.Save(ex);
                isSuccessful = false;
            }
            catch (System.ServiceModel.EndpointNotFoundException ceex)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                string ex = String.Empty;
                // An unreachable endpoint shows message 5208. The log gets the inner exception
                // message when there is one, otherwise the outer message.
                Messages.ZeigeMeldung(5208);
                if (ceex.InnerException != null && ceex.InnerException.Message != string.Empty)
                {
                    ex = ceex.InnerException.Message;
                }
                else
                {
                    ex = ceex.Message;
                    if (ceex.InnerException != null && ceex.InnerException.Message != string.Empty)
                        ex = ex + "\n" + ceex.InnerException.Message;
                }
                Log.Save(ex);
                isSuccessful = false;
            }
            catch (Exception ex1)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                // Only this general catch deletes the file at tmpDatabasePath, and only when that
                // path exists on the device.
                if (tmpDatabasePath != string.Empty && File.Exists(tmpDatabasePath))
                    File.Delete(tmpDatabasePath);

                string ex = string.Empty;

                ex = ex1.Message + "\n" + ex1.StackTrace;
                if (ex1.InnerException != null && ex1.InnerException.Message != string.Empty)
                    ex = ex + "\n" + ex1.InnerException.Message;

                MessageBox.Show(ex1.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                Log.Save(ex);

                isSuccessful = false;
            }

            // On any failure so far the old database, if still present, is reopened and the method
            // returns before the zip is extracted.
            if (!isSuccessful)
            {
                if (File.Exists(_konfigurator.DataBasePath))
                {
                    this.OpenConnectionCE();
                }
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                return false;
            }

            try
            {
                // On Win32NT the zip is extracted by Compressor directly to DataBasePath; on other
                // platforms DotNetZip is used entry by entry.
                if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                {
                    Compressor.DecompressFile(dbZipFile, _konfigurator.DataBasePath);
                }
                else
                {
                    using (Ionic.Zip.ZipFile zip = Ionic.Zip.ZipFile.Read(dbZipFile))
                    {
                        foreach (Ionic.Zip.ZipEntry ze in zip)
                        {
                            // For each entry the current database is closed and deleted first.
                            // With more than one entry, each moved entry replaces the previous
                            // one, so the last entry wins.
                            if (File.Exists(_konfigurator.DataBasePath))
                            {
                                this.CloseConnection();
                                File.Delete(_konfigurator.DataBasePath);
                            }
                            // An empty directory name means the database sits at the root, so the
                            // entry is extracted into "\".
                            if (pathZIP == string.Empty) pathZIP = "\\";
                            ze.Extract(pathZIP, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently);
                            // File.Move throws when the target exists, so the delete above is what
                            // makes this move work when a database is already present.
                            File.Move(Path.Combine(pathZIP, ze.FileName), _konfigurator.DataBasePath);
                        }
                    }
                }
                // The zip is deleted only after successful extraction; an extraction error leaves
                // it on disk.
                if (File.Exists(dbZipFile))
                {
                    File.Delete(dbZipFile);
                }    
            }
            catch (Exception ex1)
            {
                // An extraction failure shows message 5274 and sets the result to false, but the
                // method still goes on to save the settings and reopen the connection below.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                Messages.ZeigeMeldung(5274, ex1.Message);
                string ex3 = "Fehler beim Datenbank entpacken " + "\n " + ex1.StackTrace;
                Log.Save(ex3);
                isSuccessful = false;
            }

            DateTime dtEnd = DateTime.Now;
            TimeSpan ts = dtEnd - dtStart;
            string message = "Dauer: " + ts.TotalSeconds.ToString() + " - Sekunden";

            System.Windows.Forms.Application.DoEvents();
            // The settings go into the database that was just extracted, so a downloaded file
            // without abaMdeEinstellungen gets the table and the device's current configuration.
            this.SaveConfigInDB();
            this.OpenConnectionCE();

            return isSuccessful;
        }

        /// <summary>
        /// Methode um zu Testen ob die angegebene Datenbank auf dem
        /// Server aufrufbar ist
        /// </summary>
        /// <returns>true = online, false = offline</returns>
        public bool IstOnline()
        {
            // A quick TCP connect to the server port rules out an unreachable host first; then a
            // real login and a trivial query confirm that the database accepts this connection
            // string.
            bool retVal = true;
            string message = string.Empty;
            if (this.PingSqlServer(out message) == false)
            {
                return false;
            }
            SqlConnection cn = new SqlConnection();
            SqlCommand cmd = new SqlCommand();
            try
            {
                DataTable dt = new DataTable("Online");

                cn.ConnectionString = GetServerConnectionString();
                cn.Open();

                // SELECT GETDATE() needs no table, so only the connection and the login are
                // tested.
                cmd.CommandText = "SELECT GETDATE()";
                cmd.Connection = cn;

                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.AcceptChangesDuringFill = false;
                da.Fill(dt);
                da.Dispose();
                da = null;
                cn.Close();
            }
            catch (Exception ex)
            {
                retVal = false;
                Log.Save("IstOnline - " + ex.Message);
            }
            finally
            {
                if (cn != null && cn.State == ConnectionState.Open)
                {
                    cn.Close();
                }
            }

            if (retVal == false)
            {
                if(cn != null) cn.Dispose();
                if(cmd != null) cmd.Dispose();
            }

            return retVal;
        }

        /// <summary>
        /// Methode zum Testen ob eine Verbindung zu den angegebenen SqlServer besteht.
        /// </summary>
        /// <returns>true = online, false = offline</returns>
        public bool PingSqlServer(out string message)
        {
            // Reports whether a TCP connection to the server host and ServerPort can be made. On
            // failure it fills message with a text naming the server and returns false, without
            // throwing.
            bool isOnline = true;
            message = string.Empty;
            IPAddress ipAddr = new IPAddress(0);
            string host = string.Empty;
            try
            {
                #region Ping

                // A named instance is stripped to its host part; for example, "srv01\SQLEXPRESS"
                // becomes "srv01".
                host = _konfigurator.Server.Split('\\')[0];
                // The TcpClient constructor connects at once, so a refused connection, an unknown
                // host or a ServerPort that int.Parse cannot read all end in the catch block.
                TcpClient tcpIP = new TcpClient(host, int.Parse(_konfigurator.ServerPort));

                #endregion
            }
            catch (Exception ex)
            {
                isOnline = false;
                // host equals Server only when Server has no instance part, so the longer message
                // is used only for named instances.
                if (_konfigurator.Server == host)
                {
                    message = "Server '" + _konfigurator.Server + "'\nexistiert nicht oder Zugriff verweigert.\n" + ex.Message;
                }
                else
                {
                    message = "Server '" + _konfigurator.Server + "'\nhost-(" + host + ") existiert nicht oder Zugriff verweigert.\n" + ex.Message;
                }

                Log.Save("PingSqlServer - " + message);
            }

            return isOnline;
        }

        /// <summary>
        /// Methode zum Versenden der DML Datei auf den Server
        /// </summary>
        /// <returns>true = erfolgreich, false = gab einen Fehler</returns>
        public bool SendSql()
        {
            // Chooses the upload path by credential type. Any exception that escapes the chosen
            // method is logged and counted as failure.
            bool retVal = true;
            try
            {
                if (_konfigurator.MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Certificate)
                {
                    retVal = this.sendSqlWcf();
                }
                else
                {
                    retVal = this.sendSql();
                }
            }
            catch(Exception ex)
            {
                retVal = false;
                Log.Save("SendSql\n" + ex.Message);
            }
            return retVal;
        }

        /// <summary>
        /// Decrypts the DML file, compresses it and uploads it through the service. The .dat file
        /// is deleted when the upload does not throw; an upload result of -1 also passes it to the
        /// FAIL folder and makes the result false.
        /// </summary>
        private bool sendSqlWcf()
        {
            int rowsAffected = 0;
            string sendSqlPathDat = string.Empty;
            string sendSqlPathTmpSql = string.Empty;
            bool retVal = true;

            // When the service is not reachable, true is returned and the DML file stays in place
            // for the next call.
            if (ZentraleService.ZentraleServiceManager.IsOnline() == false)
            {
                return retVal;
            }

            try
            {
                DateTime dtStart = DateTime.Now;
                // Example: with current directory "\App", database "MDE" and MachineID "M01", the
                // paths are "\App\DML\MDE\M01.dat" and "\App\DML\MDE\M01.sql".
                sendSqlPathDat = string.Format(@"{0}\DML\{1}\{2}.dat", Konfigurator.GetCurrentDirectory(), _konfigurator.ServerDatabase, _konfigurator.MachineID);
                sendSqlPathTmpSql = string.Format(@"{0}\DML\{1}\{2}.sql", Konfigurator.GetCurrentDirectory(), _konfigurator.ServerDatabase, _konfigurator.MachineID);

                FileManager.DecryptFile(sendSqlPathDat, sendSqlPathTmpSql);

                byte[] data = FileManager.ReadFully(sendSqlPathTmpSql);

                byte[] zipData = Compressor.Compress(data);

                // UploadSql receives the compressed bytes and their length, and its integer result
                // is logged. A result of -1 is the only value treated as rejection.
                rowsAffected = ZentraleService.ZentraleServiceManager.UploadSql(_konfigurator.ServerDatabase, _konfigurator.MachineID + ".sql", zipData.Length, zipData);
                Log.Save("sendSqlWcf-RowsAffected - " + rowsAffected.ToString());

                DateTime dtEnd = DateTime.Now;
                TimeSpan ts = dtEnd - dtStart;
            }
            catch (Exception ex)
            {
                retVal = false;
                Log.Save("sendSqlWcf-ZentraleServiceManager.UploadSql " + ex.Message);
                Log.Save("sendSqlWcf-RowsAffected - " + rowsAffected.ToString());
            }

            // The decrypted .sql copy is removed whether the upload succeeded or not, so only the
            // .dat file remains on the device.
            if (File.Exists(sendSqlPathTmpSql))
                File.Delete(sendSqlPathTmpSql);

            // A rejected upload is handed to sendSqlFail while the .dat file still exists, because
            // the deletion below runs afterwards.
            if (rowsAffected == -1)
            {
                this.sendSqlFail(sendSqlPathDat);
            }

            // retVal is still true after a -1 result, so the .dat file is deleted here as well;
            // the false result is set only after the deletion.
            if (retVal)
            {
                if (File.Exists(sendSqlPathDat))
                {
                    Log.Save("sendSqlWcf File.Delete " + sendSqlPathDat);
                    File.Delete(sendSqlPathDat);
                }
                else
                {
                    Log.Save("sendSqlWcf File.Delete " + sendSqlPathDat + " file not found");
                }
            }

            if (rowsAffected == -1)
            {
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Replays the whole DML file in one SqlClient transaction. Returns true when there is
        /// nothing to do, when the file was committed, or when the error looks transient; returns
        /// false when the error is permanent, in which case the file goes to sendSqlFail.
        /// </summary>
        private bool sendSql()
        {
            bool retVal = true;

            SqlConnection sqlCon = new SqlConnection();
            SqlCommand cmd = new SqlCommand();

            //Wenn kein Server vorhanden
            if (this.IstOnline() == false)
            {
                // Returning true with the file left in place means the statements are retried at
                // the next SendSql call.
                return retVal;
            }

            //Prüfen ob DML-File vorhanden ist
            string sendSqlPath = string.Format(@"{0}\DML\{1}\{2}.dat", Konfigurator.GetCurrentDirectory(), Konfiguration.ServerDatabase, Konfiguration.MachineID);
            // A missing DML file means no pending statements, which counts as success.
            if (File.Exists(sendSqlPath) == false)
            {
                return retVal;
            }

            string tempMessage = string.Empty;

            #region Verbindung aufbauen

            try
            {
                sqlCon.ConnectionString = GetServerConnectionString();
                sqlCon.Open();
            }
            catch (Exception ex)
            {
                tempMessage = ex.Message;
                Log.Save("sendSql-OpenConnection " + ex.Message);
            }

            // An open failure shows message 5349 with the error text and returns false; the DML
            // file is left in place and is not passed to the FAIL folder.
            if (sqlCon.State != ConnectionState.Open)
            {
                Log.Save("sendSql-OpenConnection ConnectionState != Open");
                retVal = false;

                if (sqlCon != null && sqlCon.State == ConnectionState.Open)
                {
                    sqlCon.Close();
                }
                if(sqlCon != null) sqlCon.Dispose();
                Messages.ZeigeMeldung(5349, "sendSql.OpenConnection" + "\n" + tempMessage);
                return retVal;
            }

            #endregion

            if (sqlCon != null && sqlCon.State == ConnectionState.Open)
            {
                SqlTransaction t = null;
                Boolean transactionStarted = false;
                try
                {
                    // Every batch runs in this one transaction, so either the whole file reaches
                    // the server or nothing does.
                    t = sqlCon.BeginTransaction();
                    transactionStarted = true;
                    Log.Save("sendSql-BeginTransaction");

                    #region Öffnen des Streams und anzeigeln der SQL-Statements
                    string line;
                    int rowsAffected = 0;

                    StringBuilder strbuSql = new StringBuilder();
                    int sqlInsertCounter = 0;

                    using (StreamReader readFile = new System.IO.StreamReader(sendSqlPath, Encoding.UTF8))
                    {
                        while (readFile.Peek() >= 0)
                        {
                            // Statements go out in batches of 500 lines. For example, 1200 lines
                            // run as 500, 500 and a final 200 after the loop.
                            if(sqlInsertCounter == 500)
                            {
                                if(strbuSql.ToString() != string.Empty)
                                {
                                    rowsAffected = executeNonQueryForPublisher(sqlCon, t, ref strbuSql);
                                    Log.Save("sendSql-RowsAffected - " + rowsAffected);
                                }
                                sqlInsertCounter = 0;
                                strbuSql.Length = 0;
                            }

                            line = readFile.ReadLine();
                            // Each line is Base64-decoded and appended without a separator; the
                            // trailing space that DmlSave adds before encoding keeps consecutive
                            // statements apart.
                            line = Tools.FromBase64String(line);
                            strbuSql.Append(line);
                            sqlInsertCounter++;
                        }
                    }//using

                    // Runs the last partial batch, or the only batch when the file has 500 lines
                    // or fewer.
                    if (strbuSql != null && strbuSql.ToString() != string.Empty)
                    {
                        rowsAffected = executeNonQueryForPublisher(sqlCon, t, ref strbuSql);
                        Log.Save("sendSql-RowsAffected - " + rowsAffected);
                    }
                    strbuSql.Length = 0;

                    #endregion

                    Log.Save("SendSql-CommitTransaction");
                    // Only after the commit are the attempt counter reset and the file deleted. A
                    // crash between the commit and the delete would leave the file to be sent
                    // again.
                    t.Commit();
                    transactionStarted = false;
                    this._send_sql_attempt = 0;

                    if (File.Exists(sendSqlPath))
                    {
                        Log.Save("sendSql File.Delete " + sendSqlPath);
                        File.Delete(sendSqlPath);
                    }
                    else
                    {
                        Log.Save("sendSql File.Delete " + sendSqlPath + " file not found");
                    }
                }
                catch (SqlException sqlex)
                {
                    // The rollback undoes all batches already executed, so the server is left as
                    // it was before this call.
                    if (transactionStarted && sqlCon != null && sqlCon.State == ConnectionState.Open)
                    {
                        t.Rollback();
                        transactionStarted = false;
                    }
                    Log.Save("SqlException.SqlException - '" + sqlex.Number + "' - " + sqlex.Message);
                    Log.Save("SendSql-RollbackTransaction");
                    // Messages longer than 200 characters are cut to their first 199 characters
                    // for the dialog shown at the end.
                    if (sqlex.Message.Length > 200)
                    {
                        tempMessage = sqlex.Message.Substring(0, 199);
                    }
                    else
                    {
                        tempMessage = sqlex.Message;
                    }

                    // Messages that mention unknown, network, server, timeout or memory errors, or
                    // error numbers -1 and -2, count as transient. The method then returns true,
                    // and the file stays for the next try without being passed to the FAIL folder.
                    string lowerCaseExMessage = sqlex.Message.ToLower();
                    if (lowerCaseExMessage.IndexOf("Unknown error".ToLower()) != -1 || lowerCaseExMessage.IndexOf("Unbekannter Fehler".ToLower()) != -1 || lowerCaseExMessage.IndexOf("network error".ToLower()) != -1 || lowerCaseExMessage.IndexOf("Netzwerkfehler".ToLower()) != -1
                        || lowerCaseExMessage.IndexOf("SQL server".ToLower()) != -1 || lowerCaseExMessage.IndexOf("Timeout".ToLower()) != -1 || lowerCaseExMessage.IndexOf("memory".ToLower()) != -1 || lowerCaseExMessage.IndexOf("Systemarbeitsspeicher".ToLower()) != -1 || lowerCaseExMessage.IndexOf("Arbeitsspeicher".ToLower()) != -1
                        || sqlex.Number == -1 || sqlex.Number == -2)
                    {
                        retVal = true;
                    }
                    else
                    {
                        retVal = false;
                    }
                    this._send_sql_attempt++;
                }
                catch (Exception ex)
                {
                    // Any other exception, such as a Base64 decoding error, counts as permanent
                    // and leads to the FAIL handling below.
                    if (transactionStarted && sqlCon != null && sqlCon.State == ConnectionState.Open)
                    {
                        t.Rollback();
                        transactionStarted = false;
                    }
                    Log.Save(ex.Message);
                    Log.Save("SendSql-RollbackTransaction");
                    if (ex.Message.Length > 200)
                    {
                        tempMessage = ex.Message.Substring(0, 199);
                    }
                    else
                    {
                        tempMessage = ex.Message;
                    }

                    retVal = false;
                    this._send_sql_attempt++;
                }
                finally
                {
                    // Rolls back when an exception escaped both catch blocks before they could
                    // roll back, then closes and disposes the connection in every case.
                    if (transactionStarted && sqlCon != null && sqlCon.State == ConnectionState.Open)
                    {
                        t.Rollback();
                        transactionStarted = false;
                    }
                    if (sqlCon != null && sqlCon.State == ConnectionState.Open)
                    {
                        sqlCon.Close();
                    }
                    if (sqlCon != null) sqlCon.Dispose();
                }
            }

            // A permanent failure hands the file to sendSqlFail.
            if(retVal == false && this._send_sql_attempt >= 1)
            {
                this.sendSqlFail(sendSqlPath);
            }

            System.Windows.Forms.Application.DoEvents();

            // Any stored error text is shown with message 5349 after the connection has been
            // released.
            if (tempMessage != string.Empty)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                Messages.ZeigeMeldung(5349, tempMessage);
            }

            return retVal;
        }

        /// <summary>
        /// Does nothing when fileName does not exist. Otherwise it builds a unique target path in
        /// the DML\{database}\FAIL folder and hands both paths to FileManager.SendSqlFail.
        /// </summary>
        private void sendSqlFail(string fileName)
        {
            if (File.Exists(fileName) == false)
                return;

            string failPath = string.Format(@"{0}\DML\{1}\FAIL", Konfigurator.GetCurrentDirectory(), Konfiguration.ServerDatabase);
            if (Directory.Exists(failPath) == false)
            { Directory.CreateDirectory(failPath); }

            // GetTan also appends its own upsert statement to the DML file, so when fileName is
            // that DML file, the new line is already in it when it is handed over.
            int tan = this.GetTan("sendSqlFail");
            // The name has the form MachineID---yyMMddHHmmss---tan, for example
            // "M01---<timestamp>---7". The tan keeps two failures within the same second apart.
            string failFileName = Konfiguration.MachineID + "---" + DateTime.Now.ToString("yyMMddHHmmss") + "---" + tan.ToString();
            string tempFail = string.Format(@"{0}\DML\{1}\FAIL\{2}.sql", Konfigurator.GetCurrentDirectory(), Konfiguration.ServerDatabase, failFileName);
            bool cursorChanged = true;

            if (System.Windows.Forms.Cursor.Current != System.Windows.Forms.Cursors.WaitCursor)
            {
                cursorChanged = true;
            }

            System.Windows.Forms.Application.DoEvents();

            if (cursorChanged)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            }

            // The wait cursor is set around the hand-over and reset to the default cursor
            // afterwards.
            FileManager.SendSqlFail(fileName, tempFail);

            if (cursorChanged)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// Runs one batch on the given connection inside the given transaction and returns the
        /// affected row count. Exceptions are not caught here, so they reach the transaction
        /// handling in sendSql.
        /// </summary>
        private int executeNonQueryForPublisher(SqlConnection con, SqlTransaction t, ref StringBuilder sql)
        {
            int retVal = 0;
            SqlCommand cmd = con.CreateCommand();
            cmd.Transaction = t;
            cmd.CommandText = sql.ToString();
            retVal = cmd.ExecuteNonQuery();
            cmd.Dispose();
            cmd = null;
            return retVal;
        }

        /// <summary>
        /// Splits the text at '\n', decrypts each line separately with TrippleDESCSP and joins the
        /// results without separators.
        /// </summary>
        private string decryptSql(string sql)
        {
            //Expression für Multiline
            string[] sqlArr = sql.Split('\n');
            string[] decArr = new string[sqlArr.Length];
            StringBuilder strbuSql = new StringBuilder();
            for (int i = 0; i < sqlArr.Length; i++)
            {
                decArr[i] = TrippleDESCSP.DecryptText(sqlArr[i]);
                strbuSql.Append(decArr[i]);
            }

            return strbuSql.ToString();
        }

        /// <summary>
        /// Methode zum Versenden der Unterschriften auf den Server
        /// </summary>
        public void SendUnterschriften()
        {
            // Uploads each signature image in the Unterschriften folder to its abaMdeBelege row
            // and deletes the file once the update returns a non-zero count. The folder is created
            // when it is missing.
            string unterschriften = Konfigurator.GetCurrentDirectory() + @"\Unterschriften";

            if (!Directory.Exists(unterschriften))
            { Directory.CreateDirectory(unterschriften); }

            string[] dateien = Directory.GetFiles(unterschriften);

            foreach (string file in dateien)
            {
                // Each image is loaded and saved again as BMP into memory, so the bytes sent are a
                // bitmap whatever format the file had.
                Bitmap b = new Bitmap(file);

                System.IO.MemoryStream ms = new MemoryStream();

                b.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
                ms.Position = 0;
                byte[] imgData = ms.ToArray();
                ms.Close(); ms.Dispose(); ms = null;
                b.Dispose(); b = null;


                string mandant;
                string machineid;
                string sessionid;
                string mdebelid;
                int position = 0;
                int position1 = 0;

                // The first four brace pairs in the full path give mandant, machineid, sessionid
                // and mdebelid. For example, "...\{1}{M01}{42}{1001}.bmp" gives 1, "M01", 42 and
                // 1001. A brace anywhere earlier in the directory path would shift these fields.
                position = file.IndexOf("{", 0);
                position1 = file.IndexOf("}", position);
                mandant = file.Substring(position + 1, position1 - position - 1);

                position = file.IndexOf("{", position1);
                position1 = file.IndexOf("}", position);
                machineid = file.Substring(position + 1, position1 - position - 1);

                position = file.IndexOf("{", position1);
                position1 = file.IndexOf("}", position);
                sessionid = file.Substring(position + 1, position1 - position - 1);

                position = file.IndexOf("{", position1);
                position1 = file.IndexOf("}", position);
                mdebelid = file.Substring(position + 1, position1 - position - 1);

                int removeUnterschrift = 0;

                // A file with fewer than four brace pairs, or with non-numeric fields, makes
                // Substring or Parse throw. That ends the loop, so later files are not sent.
                removeUnterschrift = this.sendUnterschrift(Int16.Parse(mandant), machineid, Int32.Parse(sessionid), Int64.Parse(mdebelid), imgData);

                // The file is kept when the update returned 0, and the next SendUnterschriften
                // call tries it again.
                if (removeUnterschrift != 0)
                {
                    try
                    {
                        File.Delete(file);
                    }
                    catch (Exception ex)
                    {
                        Log.Save("SendUnterschriften - " + file + "\n" + ex.Message);
                    }
                }
            }//foreach
        }

        /// <summary>
        /// Methode fürs Versenden der Unterschrift
        /// </summary>
        private int sendUnterschrift(System.Int16 mandant, string machineid, int sessionid, long mdebelid, byte[] image)
        {
            // The image goes in as a parameter, and the key values are written directly into the
            // WHERE clause, with machineid passed through Tools.Str2Sql.
            SqlParameter par = new SqlParameter("@Unterschrift", image);
            SqlParameter[] param = new SqlParameter[] { par };

            string sql = "UPDATE abaMdeBelege SET Unterschrift=@Unterschrift " +
                                "WHERE Mandant=" + mandant.ToString() +
                                " AND MachineID= " + Tools.Str2Sql(machineid) +
                                " AND SessionID=" + sessionid.ToString() +
                                " AND MdeBelID=" + mdebelid.ToString();

            int ret = this.executeNonQueryPublisher(sql, param);

            return ret;
        }

        public int SendCab(byte[] cab)
        {
            // The binary parameter is sized to the full array length and written into the
            // abaMdeGeraeteSetup row with ID 5. The return value is the affected row count, or -1
            // on error.
            SqlParameter par = new SqlParameter("@Cab", System.Data.SqlDbType.Binary, cab.Length, System.Data.ParameterDirection.Input, false, 0, 0, null, System.Data.DataRowVersion.Current, cab);
            SqlParameter[] param = new SqlParameter[] { par };

            string sql = "UPDATE abaMdeGeraeteSetup SET CabFile=@Cab WHERE ID=5";

            int ret = this.executeNonQueryPublisher(sql, param);

            return ret;
        }


        /// <summary>
        /// Methode fürs Ansprechen der Datenbank
        /// </summary>
        public ArrayList starte_SqlAnfrage(string sqlAnfrage, bool bNullZulassig)
        {
            // Runs a query on the local database and returns one myHashtable per row, keyed by
            // column name. Errors are shown in a dialog, and the rows read up to that point are
            // returned.
            ArrayList alRS = new ArrayList();

            this.OpenConnectionCE();

            #region SELECT

            SqlCeDataReader dr;
            SqlCeCommand cmd = new SqlCeCommand(sqlAnfrage, _lokaleVerbindung);
            cmd.CommandType = System.Data.CommandType.Text;
            try
            {
                dr = cmd.ExecuteReader();
                while (dr.Read())
                {
                    myHashtable ht = new myHashtable();
                    fuelle_Hashtable(dr, ht, bNullZulassig);
                    alRS.Add(ht);
                }

                dr.Close();
                dr.Dispose();
            }
            catch (SqlCeException ex)
            {
                DBManager.ShowErrors(ex);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.ToString(), "Error");
            }
            finally
            {
                cmd.Dispose();
                cmd = null;
                dr = null;
            }

            #endregion

            GC.Collect();

            return alRS;
        }

        /// <summary>
        /// Methode zum Füllen einer Hashtable mit den Strings des SqlceReaders
        /// </summary>
        private void fuelle_Hashtable(SqlCeDataReader dr, myHashtable ht, bool bNullZulassig)
        {
            // Adds one entry per column, typed by the SqlCe type name. When bNullZulassig is
            // false, a DBNull becomes the type's default value (0, false, "", default DateTime,
            // Guid.Empty, a new object); when it is true, it becomes null.
            int i;
            for (i = 0; i < dr.FieldCount; i++)
            {
                if (dr.GetDataTypeName(i).CompareTo("BigInt") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), 0L);
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetInt64(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Bit") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), false);
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetBoolean(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Char") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), "");
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetString(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("DateTime") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new DateTime());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetDateTime(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Decimal") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new decimal());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetDecimal(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Float") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new double());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetDouble(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Int") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), 0);
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetInt32(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Money") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new decimal());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetDecimal(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("NChar") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), "");
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetString(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("NText") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), "");
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetString(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("NVarChar") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), "");
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetString(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Real") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new System.Single());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetFloat(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("SmallDateTime") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new DateTime());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetDateTime(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("SmallInt") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new System.Int16());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetInt16(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("SmallMoney") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new decimal());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetDecimal(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("Text") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), "");
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetString(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("TinyInt") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new System.Byte());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetByte(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("UniqueIdentifier") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new System.Guid());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetGuid(i));
                    }
                }
                else if (dr.GetDataTypeName(i).CompareTo("VarChar") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), "");
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetString(i));
                    }
                }

                else if (dr.GetDataTypeName(i).CompareTo("Variant") == 0)
                {
                    if (dr.IsDBNull(i) & !bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), new object());
                    }
                    else if (dr.IsDBNull(i) & bNullZulassig)
                    {
                        ht.Add(dr.GetName(i), null);
                    }
                    else
                    {
                        ht.Add(dr.GetName(i), dr.GetValue(i));
                    }
                }
                else
                {
                    // Any type name not matched above, such as binary columns, is always stored as
                    // null, even when the column has a value.
                    ht.Add(dr.GetName(i), null);
                }
            }
        }

        public int GetTan(string tabelle)
        {
            // Public entry point for getTan. Each call uses up one number for the table and writes
            // the new value both locally and to the DML file.
            return this.getTan(tabelle);
        }

        /// <summary>
        /// Returns the next Tan for the table and this machine, starting at 1. The local abaMdeTan
        /// row is incremented or inserted, and the same value is queued for the server as a DML
        /// upsert.
        /// </summary>
        private int getTan(string tabelle)
        {
            int retTan = 0;
            string strSql = string.Empty;

            // A null or empty table name returns 0 and writes nothing.
            if (tabelle == null)
                return retTan;
            if (tabelle == "")
                return retTan;

            DataTable dTab1 = new DataTable("abaMdeTan");
            DataRow dRow1 = null;
            string machineId = _konfigurator.MachineID;

            strSql = "SELECT Tabelle,MachineID,Tan FROM abaMdeTan WHERE Tabelle = " + Tools.Str2Sql(tabelle) + " AND MachineID = " + Tools.Str2Sql(machineId);

            SqlCeCommand cmd1 = new SqlCeCommand(strSql);

            this.OpenConnectionCE();
            cmd1.Connection = _lokaleVerbindung;

            SqlCeDataAdapter da = new SqlCeDataAdapter(cmd1);
            da.Fill(dTab1);
            cmd1.Dispose();
            da.Dispose();
            cmd1 = null;
            da = null;

            cmd1 = new SqlCeCommand();
            cmd1.Connection = _lokaleVerbindung;

            // Only exactly one matching row counts as existing; no rows, or more than one, leads
            // to an INSERT with Tan 1.
            if (dTab1.Rows.Count == 1)
            {
                dRow1 = dTab1.Rows[0];
                retTan = (int)dRow1["Tan"];
                retTan++;
                strSql = "UPDATE abaMdeTan SET Tan = " + retTan + " WHERE Tabelle = " + Tools.Str2Sql(tabelle) + " AND MachineID = " + Tools.Str2Sql(machineId);
            }
            else
            {
                retTan = 1;
                strSql = "INSERT INTO abaMdeTan(Tabelle,MachineID,Tan,RowGuid) VALUES( " + Tools.Str2Sql(tabelle) + "," + Tools.Str2Sql(machineId) + "," + retTan + ",NEWID())";
            }

            dRow1 = null;
            dTab1 = null;

            // The local write is not caught here, so a failure throws before the DML line is
            // written or the Tan is returned.
            cmd1.CommandText = strSql;
            cmd1.ExecuteNonQuery();
            cmd1.Dispose();
            cmd1 = null;

            // The server row is inserted when missing, otherwise raised only when its Tan is
            // lower, so replaying this line can never lower the server counter. For example, local
            // 41 becomes 42, and a server value of 45 stays 45.
            strSql = @"if not exists(select [tan] from abaMdeTan where Tabelle = {0} and MachineID = {1}) insert into abaMdeTan(Tabelle,MachineID,Tan,RowGuid) values({0},{1},{2},NEWID()) else  update abaMdeTan SET Tan = {2} WHERE Tabelle = {0} and MachineID = {1} and Tan < {2}";

            strSql = string.Format(strSql, Tools.Str2Sql(tabelle), Tools.Str2Sql(machineId), retTan.ToString());

            this.DmlSave(strSql);

            return retTan;
        }

        /// <summary>
        /// Works like getTan but takes the current value from _dictionaryTan, not from the
        /// database. It writes only to the local table, not the DML file, and needs MdeTanLoad to
        /// have run first.
        /// </summary>
        private int getTanFromDictionary(string tabelle)
        {
            int retTan = 0;
            string machineId = _konfigurator.MachineID;

            string strSql = string.Empty;

            if (_dictionaryTan.ContainsKey(tabelle) == true)
            {
                retTan = _dictionaryTan[tabelle];
                _dictionaryTan[tabelle] = (retTan = retTan + 1);
                strSql = "UPDATE abaMdeTan SET Tan = " + retTan + " WHERE Tabelle = " + Tools.Str2Sql(tabelle) + " AND MachineID = " + Tools.Str2Sql(machineId);
            }
            else
            {
                retTan = 1;
                _dictionaryTan.Add(tabelle, retTan);
                strSql = "INSERT INTO abaMdeTan(Tabelle,MachineID,Tan,RowGuid) VALUES( " + Tools.Str2Sql(tabelle) + "," + Tools.Str2Sql(machineId) + "," + retTan + ",NEWID())";
            }

            this.OpenConnectionCE();
            SqlCeCommand cmd = new SqlCeCommand(strSql);
            cmd.Connection = _lokaleVerbindung;
            cmd.ExecuteNonQuery();
            cmd.Dispose();
            cmd = null;
            return retTan;
        }

        /// <summary>
        /// Rebuilds _dictionaryTan from all local abaMdeTan rows of this machine. A failed query
        /// returns null and makes the loop throw, and a duplicate Tabelle makes Add throw.
        /// </summary>
        public void MdeTanLoad()
        {
            string machineId = _konfigurator.MachineID;
            string strSql = "SELECT Tabelle,Tan FROM abaMdeTan WHERE MachineID = " + Tools.Str2Sql(machineId);
            DataTable dTab1 = this.getDataTableFromCE(strSql, "abaMdeTan");

            if (_dictionaryTan != null)
                _dictionaryTan.Clear();

            _dictionaryTan = new Dictionary<string, int>();
            for (int i = 0; i < dTab1.Rows.Count; i++)
            {
                string tabelle = (string)dTab1.Rows[i]["Tabelle"];
                int tan = (int)dTab1.Rows[i]["Tan"];
                _dictionaryTan.Add(tabelle, tan);
            }
        }

        /// <summary>
        /// Calling this without MdeTanLoad having run first does nothing.
        /// </summary>
        public void MdeTanClear()
        {
            if (_dictionaryTan == null)
                return;

            _dictionaryTan.Clear();
            _dictionaryTan = null;
        }

        /// <summary>
        /// Methode um eine Liste für Belegart Messages auszulesen
        /// </summary>
        public void SetBelegartenMessages()
        {
            // Loads the document-type messages from the local database into Messages. A failed
            // query passes null on.
            DataTable dTab1;
            string sql = "SELECT ID,Belegkennzeichen,Type,Icon,[Default],Property FROM abaMdeBelegartenMessages";
            dTab1 = this.getDataTableFromCE(sql.ToString(), "abaMdeBelegartenMessages");
            Messages.SetBelegartenMessages(dTab1);
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        public SqlCeDataReader ExecuteReader(string sql)
        {
            // Logs the SQL and returns a reader on the shared connection without opening it, so
            // OpenConnectionCE must have run. The caller has to close the reader.
            Log.Save("ExecuteReader " + sql);
            SqlCeCommand cmd = new SqlCeCommand(sql, _lokaleVerbindung);
            return cmd.ExecuteReader();
        }

        /// <summary>
        /// Methode zum Speichern der Einstellungen in der lokalen Datenbank
        /// </summary>
        public void SaveConfigInDB()
        {
            // Copies all entries of HTSettings into abaMdeEinstellungen as string pairs, replacing
            // whatever was stored. It does nothing when the database file is missing.
            if (File.Exists(_konfigurator.DataBasePath) == false)
            {
                return;
            }

            this.OpenConnectionCE();
            // The silent variant is used because a missing table is an expected case here; null
            // then leads to creating the table.
            DataTable dt = this.getDataTableFromCE2("SELECT * FROM abaMdeEinstellungen", "abaMdeEinstellungen");
            SqlCeCommand cmd = null;

            if (dt == null)
            {
                string createSql = "CREATE TABLE  abaMdeEinstellungen (Parameter nvarchar(255), Wert nvarchar(255))";
                cmd = _lokaleVerbindung.CreateCommand();
                cmd.CommandText = createSql;
                try
                {
                    // An error while creating the table is swallowed. If the table really is
                    // missing, the DELETE below fails and message 5275 is shown.
                    cmd.ExecuteNonQuery();
                }
                catch (SqlCeException)
                {
                }
            }

            try
            {
                string strSql = string.Empty;
                SqlCeCommand cmd1 = new SqlCeCommand();
                cmd1.Connection = LokaleVerbindung;
                // The DELETE and the INSERTs run without a transaction, so a failure partway
                // leaves the table with only some of the settings.
                strSql = "DELETE FROM abaMdeEinstellungen";
                cmd1.CommandText = strSql;
                cmd1.ExecuteNonQuery();

                foreach (DictionaryEntry entry in _konfigurator.HTSettings)
                {
                    strSql = "INSERT INTO abaMdeEinstellungen VALUES (@Parameter, @Wert)";
                    cmd1.CommandText = strSql;
                    cmd1.Parameters.Clear();
                    cmd1.Parameters.AddWithValue("@Parameter", Convert.ToString(entry.Key));
                    cmd1.Parameters.AddWithValue("@Wert", Convert.ToString(entry.Value));
                    cmd1.ExecuteNonQuery();
                }
            }
            catch
            {
                Messages.ZeigeMeldung(5275);
            }
        }

        /// <summary>
        /// Methode zum Speichern einer SQL-Anweisung in der DML Datei
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        public void DmlSave(string sql)
        {
            // Appends one statement as one Base64 line to DML\{ServerDatabase}\{MachineID}.dat
            // under the current directory, creating the folder and the file when needed. The
            // statement only runs on the server when SendSql replays the file.
            string fileName = _konfigurator.MachineID + ".dat";
            string directory = Konfigurator.GetCurrentDirectory() + @"\DML\" + Konfiguration.ServerDatabase + @"\";
            string path = "";

            // The space added before encoding is what separates statements when sendSql joins the
            // decoded lines.
            sql = Tools.ToBase64String(sql + " ");

            if (directory != "" && Directory.Exists(directory) == false)
            {
                Directory.CreateDirectory(directory);
            }

            if (directory == "")
                path = fileName;
            else
                path = directory + @"\" + fileName;

            if (File.Exists(path) == false)
            {
                using (StreamWriter sw = File.CreateText(path))
                {
                    sw.WriteLine(sql);
                    sw.Close();
                }
            }
            else
            {
                using (StreamWriter sw = File.AppendText(path))
                {
                    sw.WriteLine(sql);
                    sw.Close();
                }
            }
        }

        /// <summary>
        /// Methode zum Neuladen der Meldungen und Texte
        /// </summary>
        public void ReloadResurces()
        {
            // When the device is online and the server answers, the messages and strings come from
            // the server, and GetDataTable falls back to the local copy on error. Otherwise they
            // come from the local database.
            if (_konfigurator.Settings.Online && this.IstOnline())
            {
                Messages.SetSysMessages(null);
                DataTable dtMessages = this.GetDataTable("SELECT [ID],[Language],[Message],[Type],[Icon],[Default] FROM abaSysMessages", "abaSysMessages");
                Messages.SetSysMessages(dtMessages);
                dtMessages = null;
                Strings.SetSysStrings(null);
                DataTable dtStrings = this.GetDataTable("SELECT ID,Resource,Language,String FROM abaSysStrings", "abaSysStrings");
                Strings.SetSysStrings(dtStrings);
                dtStrings = null;
                return;
            }

            Messages.SetSysMessages(null);
            DataTable dtMessagesCE = this.getDataTableFromCE("SELECT [ID],[Language],[Message],[Type],[Icon],[Default] FROM abaSysMessages", "abaSysMessages");
            Messages.SetSysMessages(dtMessagesCE);
            dtMessagesCE = null;
            Strings.SetSysStrings(null);
            DataTable dtStringsCE = this.getDataTableFromCE("SELECT ID,Resource,Language,String FROM abaSysStrings", "abaSysStrings");
            Strings.SetSysStrings(dtStringsCE);
            dtStringsCE = null;
        }

        /// <summary>
        /// Methode zum Laden der Einstellungen aus der lokalen Datenbank
        /// </summary>
        public void LoadConfigFromDB()
        {
            // Reads all Parameter/Wert pairs from the local settings table and passes them to
            // Konfigurator.Init. When the table cannot be read, the method returns without calling
            // Init.
            string strSql;
            myHashtable ht = new myHashtable();
            DataTable dt = null;

            // Closing first makes the next query build a new connection from the current
            // DataBasePath, which may have changed.
            this.CloseConnection();
            strSql = "SELECT Parameter, Wert FROM abaMdeEinstellungen";
            dt = this.getDataTableFromCE(strSql, "abaMdeEinstellungen");
            if (dt == null)
                return;

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // NULL parameters or values become empty strings, so Init always gets string
                // values.
                string parameter = dt.Rows[i].IsNull("Parameter") ? string.Empty : (string)dt.Rows[i]["Parameter"];
                string wert = dt.Rows[i].IsNull("Wert") ? string.Empty : (string)dt.Rows[i]["Wert"];
                ht.Add(parameter, wert);
            }

            _konfigurator.Init(ht);
        }

        /// <summary>
        /// Speichert die SQL-Anweisung in der DML Datei
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        public int ExecuteNonQuery(string sql)
        {
            // Despite its name, this only writes the statement to the DML file and does not run it
            // anywhere. It always returns 0, even when writing fails.
            int iRetVal = 0;

            try
            {
                this.DmlSave(sql);
            }
            catch (SqlCeException ex)
            {
                DBManager.ShowErrors(ex);
                Log.Save(ex.Message + "\r\n");
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.ToString(), "Error");
                Log.Save(ex.Message + "\r\n");
            }

            GC.Collect();
            return iRetVal;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung in der lokalen Datenbank
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        /// <param name="saveDml">Anweisung zusätzlich in der DML Datei speichern</param>
        public int ExecuteNonQueryCE(string sql, bool saveDml)
        {
            // Runs the statement locally, then adds it to the DML file when saveDml is true. The
            // DML line is written even when the local run failed, because that failure is caught
            // and returns 0.
            int iRetVal = this.ExecuteNonQueryCE(sql);

            if (saveDml)
            {
                this.DmlSave(sql);
            }

            return iRetVal;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung in der lokalen Datenbank
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        public int ExecuteNonQueryCE(string sql)
        {
            // Runs the statement on the shared local connection and returns the affected row
            // count. On error it shows a dialog, logs the message and returns 0.
            int iRetVal = 0;

            this.OpenConnectionCE();
            SqlCeCommand cmd = new SqlCeCommand();
            cmd.Connection = _lokaleVerbindung;
            cmd.CommandText = sql;

            try
            {
                iRetVal = cmd.ExecuteNonQuery();
            }
            catch (SqlCeException ex)
            {
                DBManager.ShowErrors(ex);
                Log.Save(ex.Message + "\r\n");
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.ToString(), "Error");
                Log.Save(ex.Message + "\r\n");
            }
            finally
            {
                cmd.Dispose();
                cmd = null;
            }

            GC.Collect();
            return iRetVal;
        }

        /// <summary>
        /// Speichert die SQL-Anweisung in der DML Datei
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        /// <param name="t">Transaction</param>
        public int ExecuteNonQuery(string sql, SqlCeTransaction t)
        {
            // The command is bound to the transaction but never executed; only DmlSave runs. When
            // that fails, the result is -1 and the transaction's TrackingContext is set to the
            // fixed Guid from GetTransactionErrorNummer.
            int iRetVal = 0;

            this.OpenConnectionCE();
            SqlCeCommand cmd = new SqlCeCommand();
            cmd.Connection = _lokaleVerbindung;
            cmd.CommandText = sql;
            cmd.Transaction = t;

            try
            {
                this.DmlSave(sql);
            }
            catch (SqlCeException ex)
            {
                iRetVal = -1;
                DBManager.ShowErrors(ex);
                Log.Save(ex.Message + "\r\n");
                t.TrackingContext = this.GetTransactionErrorNummer();
            }
            catch (Exception ex)
            {
                iRetVal = -1;
                MessageBox.Show("Error: " + ex.ToString(), "Error");
                Log.Save(ex.Message + "\r\n");
                t.TrackingContext = this.GetTransactionErrorNummer();
            }
            finally
            {
                cmd.Dispose();
                cmd = null;
            }

            GC.Collect();
            return iRetVal;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung in der Publisher - SQL Datenbank
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        public int ExecuteNonQueryPublisher(string sql)
        {
            // With certificate credentials the statement runs through the service; otherwise it
            // runs on a direct SqlClient connection.
            int iRetVal = 0;

            if (_konfigurator.MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Certificate)
            {
                iRetVal = ZentraleService.ZentraleServiceManager.ExecuteSql(_konfigurator.ServerDatabase, sql);
            }
            else
            {
                iRetVal = this.executeNonQueryPublisher(sql);
            }

            return iRetVal;
        }
     
        /// <summary>
        /// Ausführen von SQL-Anweisung
        /// </summary>
        /// <param name="sql">Sql-Statement</param>
        /// <returns>Wie viele Datensätze wurden durch Anweisung betroffen</returns>    
        private int executeNonQueryPublisher(string sql)
        {
            // Opens a new connection for this one statement and returns the affected row count. On
            // error it shows a dialog, logs the message together with the SQL, and returns -1.
            int iRetVal = 0;

            SqlCommand myCommand = new SqlCommand();
            SqlConnection con = new SqlConnection();

            try
            {
                string connectionString = GetServerConnectionString();
                con.ConnectionString = connectionString;
                con.Open();
                myCommand.Connection = con;
                myCommand.CommandText = sql;
                iRetVal = myCommand.ExecuteNonQuery();
            }
            catch (SqlException sqlex)
            {
                iRetVal = -1;
                MessageBox.Show(sqlex.Message, "belnetor MDE");
                Log.Save("executeNonQueryPublisher " + sqlex.Message + "\r\n " + sql);
            }
            catch (Exception ex)
            {
                iRetVal = -1;
                MessageBox.Show("Error: " + ex.ToString(), "belnetor MDE");
                Log.Save("executeNonQueryPublisher " + ex.Message + "\r\n " + sql);
            }
            finally
            {
                if (myCommand != null) myCommand.Dispose();
                if (con != null && con.State == ConnectionState.Open)
                {
                    con.Close();
                    con.Dispose();
                }
                if (con != null) con.Dispose();
                myCommand = null;
            }

            GC.Collect();
            return iRetVal;
        }

        /// <summary>
        /// Same as the overload above, but the given parameters are added to the command first.
        /// </summary>
        private int executeNonQueryPublisher(string sql, SqlParameter[] parameters)
        {
            int iRetVal = 0;

            SqlCommand myCommand = new SqlCommand();
            SqlConnection con = new SqlConnection();

            try
            {
                string connectionString = GetServerConnectionString();
                con.ConnectionString = connectionString;
                con.Open();
                myCommand.Connection = con;
                myCommand.CommandText = sql;
                // The parameters are added to this command's collection, so the same SqlParameter
                // objects cannot be reused for another command.
                foreach (SqlParameter param in parameters)
                {
                    myCommand.Parameters.Add(param);
                }
                
                iRetVal = myCommand.ExecuteNonQuery();
            }
            catch (SqlException sqlex)
            {
                iRetVal = -1;
                MessageBox.Show(sqlex.Message, "belnetor MDE");
                Log.Save("executeNonQueryPublisher " + sqlex.Message + "\r\n " + sql);
            }
            catch (Exception ex)
            {
                iRetVal = -1;
                MessageBox.Show("Error: " + ex.ToString(), "belnetor MDE");
                Log.Save("executeNonQueryPublisher " + ex.Message + "\r\n " + sql);
            }
            finally
            {
                if (myCommand != null) myCommand.Dispose();
                if (con != null && con.State == ConnectionState.Open)
                {
                    con.Close();
                    con.Dispose();
                }
                if (con != null) con.Dispose();
                myCommand = null;
            }

            GC.Collect();
            return iRetVal;
        }

        public DataSet ExecuteProcedure(string sProcedureName, List<System.Data.SqlClient.SqlParameter> parameters)
        {
            DataSet ds = new DataSet();

            if (_konfigurator.MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Certificate)
            {
                ds = ZentraleService.ZentraleServiceManager.ExecuteSp(_konfigurator.ServerDatabase, sProcedureName, parameters);
            }
            else
            {
                ds = this.executeProcedure(sProcedureName, parameters);
            }

            return ds;
        }

        /// <summary>
        /// Runs a stored procedure into a DataSet and writes the resulting parameters, including
        /// output values, back into the caller's list. On failure it returns null and offers at
        /// most one retry.
        /// </summary>
        public DataSet executeProcedure(string sProcedureName, List<System.Data.SqlClient.SqlParameter> parameters)
        {
            bool retry = false;
            int retryAttempt = 0;
            DataSet ds = null;

            string connectionString = GetServerConnectionString();
            
            do
            {
                #region Parameter definieren

                List<SqlParameter> saveParameters = null;

                // Fresh copies are built on each attempt, because a SqlParameter that already
                // belongs to one command's collection cannot be added to another.
                if (parameters != null && parameters.Count > 0)
                {
                    saveParameters = new List<SqlParameter>();
                    foreach (SqlParameter param in parameters)
                    {
                        SqlParameter p1 = new SqlParameter();
                        p1.ParameterName = param.ParameterName;
                        p1.Direction = param.Direction;
                        p1.DbType = param.DbType;
                        p1.SqlDbType = param.SqlDbType;
                        p1.Size = param.Size;
                        p1.Value = param.Value;
                        p1.IsNullable = param.IsNullable;
                        saveParameters.Add(p1);
                    }
                }

                #endregion

                retry = false;

                using (SqlConnection con = new SqlConnection())
                {
                    using (SqlCommand myCommand = new SqlCommand())
                    {
                        ds = new DataSet();
                        try
                        {
                            
                            con.ConnectionString = connectionString;
                            con.Open();
                            myCommand.Connection = con;
                            myCommand.CommandText = sProcedureName;
                            myCommand.CommandType = System.Data.CommandType.StoredProcedure;

                            if (saveParameters != null && saveParameters.Count > 0)
                            {
                                foreach (SqlParameter param in saveParameters)
                                {
                                    myCommand.Parameters.Add(param);
                                }
                            }

                            SqlDataAdapter da = new SqlDataAdapter(myCommand);
                            da.Fill(ds);

                            // The caller's list is cleared and refilled with the command's
                            // parameter objects, so output values become visible to the caller.
                            // This runs only when parameters were passed.
                            if (myCommand != null && myCommand.Parameters != null && myCommand.Parameters.Count > 0)
                            {
                                parameters.Clear();
                                foreach (SqlParameter param in myCommand.Parameters)
                                {
                                    parameters.Add(param);
                                }
                            }
                            da.Dispose();
                            da = null;
                            // A success re-enables the error dialog for later failures in any of
                            // the three publisher query methods.
                            _showErrorMessage = true;
                        }
                        catch (Exception ex)
                        {
                            ds = null;
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                            string log = ex.Message + "\n Exception.StackTrace-" + ex.StackTrace;
                            if (ex.InnerException != null && ex.InnerException.Message != string.Empty)
                                log = log + "\n InnerException " + ex.InnerException.Message;

                            // The dialog appears only when the previous publisher call succeeded.
                            // Answering Yes retries once; the retry's own failure finds the flag
                            // false, so no second dialog appears and no further retry happens.
                            if (this._showErrorMessage)
                            {
                                DialogResult dialogResult = Messages.ZeigeMeldung(5276, ex.Message + "\n " + sProcedureName);
                                if (dialogResult == DialogResult.Yes)
                                {
                                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                                    retryAttempt = 0;
                                    retry = true;
                                }
                                this._showErrorMessage = false;
                            }
                            else
                            {
                                retry = false;
                            }

                            string connectionStatus = string.Empty;
                            if (con != null && con.State == ConnectionState.Open)
                            {
                                connectionStatus = "SQL Connection successful.";
                            }
                            else if (con != null && con.State != ConnectionState.Open)
                            {
                                connectionStatus = "SQL Connection failled.";
                            }
                            else if (con == null)
                            {
                                connectionStatus = "SQL Connection failled.";
                            }
                            string logMsg = connectionStatus + "\nexecuteProcedure " + sProcedureName + " " + log + "\nattempt-" + retryAttempt.ToString();
                            Log.Save(logMsg);
                        }
                        finally
                        {
                            if (con != null && con.State == ConnectionState.Open)
                            {
                                con.Close();
                                con.Dispose();
                            }
                            if (myCommand != null)
                            {
                                myCommand.Dispose();
                            }
                        }

                        // A first Yes leaves retryAttempt at 0, which is then raised to 1 for the
                        // retry. The check allows only that single extra pass.
                        if (retry && retryAttempt >= 1)
                        {
                            retry = false;
                        }

                        if (retry)
                        {
                            retryAttempt++;
                        }
                    }//using
                }//using
            }
            while ((retry));
            // The cursor is reset only when a retry happened, because only the Yes branch set the
            // wait cursor.
            if(retryAttempt>0)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }

            return ds;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung
        /// </summary>
        /// <param name="query">SQL Anweisung bzw. Tabellenname</param>
        /// <param name="table">Name der Tabelle im DataSet</param>
        /// <returns>DataSet mit den Ergebnis</returns>
        public DataSet GetDataSet(string query, string table)
        {
            // Fills a named table in a new DataSet from the local database and returns null on any
            // error, without a dialog or log entry.
            DataSet dataSet = new DataSet();
            SqlCeCommand cmd = new SqlCeCommand(query);

            this.OpenConnectionCE();
            cmd.Connection = _lokaleVerbindung;

            SqlCeDataAdapter da = new SqlCeDataAdapter(cmd);
            da.AcceptChangesDuringFill = false;
            try
            {
                da.Fill(dataSet, table);
            }
            catch
            {
                dataSet = null;
            }

            cmd.Dispose();
            cmd = null;
            da.Dispose();
            da = null;

            GC.Collect();

            return dataSet;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung
        /// </summary>
        /// <param name="query">SQL Anweisung bzw. Tabellenname</param>
        /// <param name="table">Welche Datatable</param>
        /// <returns>DataTable mit den Ergebnis</returns>
        public DataTable GetDataTable(string query, string table)
        {
            // In online mode the server is tried first and the local database is used when the
            // server returns null. Offline, only the local database is queried.
            DataTable dt = null;

            if (_konfigurator.Settings.Online)
            {
                dt = this.GetDataTableFromPublisher(query, table);
                if (dt == null)
                {
                    dt = this.getDataTableFromCE(query, table);
                }
            }
            else
            {
                dt = this.getDataTableFromCE(query, table);
            }

            return dt;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung
        /// </summary>
        /// <param name="query">SQL Anweisung bzw. Tabellenname</param>
        /// <param name="table">Welche Datatable</param>
        /// <returns>DataTable mit den Ergebnis</returns>
        public DataTable getDataTableFromCE(string query, string table)
        {
            // Callers treat null as "query failed", and MitRueckverfolgbarkeit and
            // MitAbaArtikelEAN use it to detect missing tables, so the error is only logged and
            // never shown.
            this.OpenConnectionCE();
            DataTable dataTable = new DataTable(table);
            SqlCeCommand cmd = new SqlCeCommand(query);
            cmd.Connection = _lokaleVerbindung;

            SqlCeDataAdapter da = new SqlCeDataAdapter(cmd);
            da.AcceptChangesDuringFill = false;
            try
            {
                da.Fill(dataTable);
            }
            catch (Exception ex)
            {
                dataTable = null;
                string msg = "getDataTableFromCE " + ex.Message + "\ntable - " + table + "\nquery - " + query + "\nException.StackTrace - " + ex.StackTrace;
                Log.Save(msg);
                Log.Save(ex.Message);
            }

            cmd.Dispose();
            cmd = null;
            da.Dispose();
            da = null;
            GC.Collect();

            return dataTable;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung
        /// </summary>
        /// <param name="query">SQL Anweisung bzw. Tabellenname</param>
        /// <param name="table">Welche Datatable</param>
        /// <returns>DataTable mit den Ergebnis</returns>
        public DataTable getDataTableFromCE2(string query, string table)
        {
            // Same as getDataTableFromCE but logs nothing on failure, for callers where a missing
            // table is expected.
            this.OpenConnectionCE();
            DataTable dataTable = new DataTable(table);
            SqlCeCommand cmd = new SqlCeCommand(query);
            cmd.Connection = _lokaleVerbindung;

            SqlCeDataAdapter da = new SqlCeDataAdapter(cmd);
            da.AcceptChangesDuringFill = false;
            try
            {
                da.Fill(dataTable);
            }
            catch
            {
                dataTable = null;
            }

            cmd.Dispose();
            cmd = null;
            da.Dispose();
            da = null;

            GC.Collect();

            return dataTable;
        }

        /// <summary>
        /// Ausführen von SQL-Anweisung
        /// </summary>
        /// <param name="query">SQL Anweisung bzw. Tabellenname</param>
        /// <param name="table">Welche Datatable</param>
        /// <returns>DataSet mit den Ergebnis</returns>
        public DataSet GetDataSetFromPublisher(string query, string table)
        {
            // With certificate credentials the query runs through the service; otherwise it runs
            // on a direct SqlClient connection.
            DataSet ds = new DataSet();

            if (_konfigurator.MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Certificate)
            {
                ds = ZentraleService.ZentraleServiceManager.GetDataSet(_konfigurator.ServerDatabase, query, table);
            }
            else
            {
                ds = this.getDataSetFromPublisher(query, table);
            }

            return ds;
        }


        /// <summary>
        /// Fills the named table in a DataSet from the central server, with the same single-retry
        /// and shared-dialog rules as executeProcedure. Returns null after a failure that is not
        /// retried.
        /// </summary>
        private DataSet getDataSetFromPublisher(string query, string table)
        {
            bool retry = false;
            int retryAttempt = 0;

            DataSet ds = null;
            do
            {
                retry = false;
                ds = new DataSet(table);
                string connectionString = GetServerConnectionString();

                using (SqlConnection con = new SqlConnection())
                {
                    try
                    {
                        con.ConnectionString = connectionString;
                        con.Open();

                        SqlCommand cmd = new SqlCommand(query, con);
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        da.AcceptChangesDuringFill = false;
                        da.Fill(ds, table);
                        da.Dispose();
                        da = null;

                        _showErrorMessage = true;
                    }
                    catch (Exception ex)
                    {
                        ds = null;
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                        if (this._showErrorMessage)
                        {
                            DialogResult dialogResult = Messages.ZeigeMeldung(5276, ex.Message);
                            if (dialogResult == DialogResult.Yes)
                            {
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                                retryAttempt = 0;
                                retry = true;
                            }
                            this._showErrorMessage = false;
                        }
                        else
                        {
                            retry = false;
                        }

                        string connectionStatus = string.Empty;
                        if (con != null && con.State == ConnectionState.Open)
                        {
                            connectionStatus = "SQL Connection successful.";
                        }
                        else if (con != null && con.State != ConnectionState.Open)
                        {
                            connectionStatus = "SQL Connection failled.";
                        }
                        else if (con == null)
                        {
                            connectionStatus = "SQL Connection failled.";
                        }

                        string log = connectionStatus + "\ngetDataSetFromPublisher " + ex.Message + "\n attempt-" + retryAttempt.ToString() + "\n " + query + "\n Exception.StackTrace-" + ex.StackTrace;
                        Log.Save(log);
                    }
                    finally
                    {
                        if (con != null && con.State == ConnectionState.Open)
                        {
                            con.Close();
                            con.Dispose();
                        }
                    }

                    // As in executeProcedure, only one retry is possible after a Yes.
                    if (retry && retryAttempt >= 1)
                    {
                        retry = false;
                    }

                    if (retry)
                    {
                        retryAttempt++;
                    }
                }
            } while (retry);
            if(retryAttempt>0)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            GC.Collect();
            return ds;
        }


        /// <summary>
        /// Methode zum Ausführen einer Anfrage in der Publisher - SQL Datenbank
        /// </summary>
        /// <param name="query">SQL Anweisung bzw. Tabellenname</param>
        /// <param name="table">Welche Datatable</param>
        /// <returns>DataTable mit den Ergebnis</returns>
        public DataTable GetDataTableFromPublisher(string query, string table)
        {
            // The DataTable created here is replaced by either branch's result, so a failure still
            // returns null.
            DataTable dt = new DataTable(table);

            if (_konfigurator.MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Certificate)
            {
                dt = ZentraleService.ZentraleServiceManager.GetDataTable(_konfigurator.ServerDatabase, query, table);
            }
            else
            {
                dt = this.getDataTableFromPublisher(query, table);
            }

            return dt;
        }

        /// <summary>
        /// Fills a DataTable from the central server, with the same retry and dialog rules as
        /// getDataSetFromPublisher. Returns null on failure.
        /// </summary>
        private DataTable getDataTableFromPublisher(string query, string table)
        {
            bool retry = false;
            int retryAttempt = 0;

            DataTable dt = null;
            do
            {
                retry = false;
                dt = new DataTable(table);
                string connectionString = GetServerConnectionString();

                using (SqlConnection con = new SqlConnection())
                {
                    try
                    {
                        con.ConnectionString = connectionString;
                        con.Open();

                        SqlCommand cmd = new SqlCommand(query, con);
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        da.AcceptChangesDuringFill = false;
                        da.Fill(dt);
                        da.Dispose();
                        da = null;
                        _showErrorMessage = true;
                    }
                    catch (Exception ex)
                    {
                        dt = null;
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;


                        if (this._showErrorMessage)
                        {
                            DialogResult dialogResult = Messages.ZeigeMeldung(5276, ex.Message);
                            if (dialogResult == DialogResult.Yes)
                            {
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                                retryAttempt = 0;
                                retry = true;
                            }
                            this._showErrorMessage = false;
                        }
                        else
                        {
                            retry = false;
                        }

                        string connectionStatus = string.Empty;
                        if (con != null && con.State == ConnectionState.Open)
                        {
                            connectionStatus = "SQL Connection successful.";
                        }
                        else if (con != null && con.State != ConnectionState.Open)
                        {
                            connectionStatus = "SQL Connection failled.";
                        }
                        else if (con == null)
                        {
                            connectionStatus = "SQL Connection failled.";
                        }
                        string log = connectionStatus + "\ngetDataTableFromPublisher " + ex.Message + "\n attempt-" + retryAttempt.ToString() + "\n " + query + "\n Exception.StackTrace-" + ex.StackTrace;
                        Log.Save(log);
                    }
                    finally
                    {
                        if (con != null && con.State == ConnectionState.Open)
                        {
                            con.Close();
                            con.Dispose();
                        }
                    }

                    if (retry && retryAttempt >= 1)
                    {
                        retry = false;
                    }

                    if (retry)
                    {
                        retryAttempt++;
                    }
                }
            } while (retry);
            if (retryAttempt > 0)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            return dt;
        }


        /// <summary>
        /// Methode zum Öffnen einer Verbindung zur Publisher - SQL Datenbank
        /// </summary>
        /// <returns>Sql connection</returns>
        public SqlConnection GetSqlConnection()
        {
            // Returns an open connection that the caller must close, or null after message 5287
            // when a SqlException occurs. Other exceptions, such as a malformed connection string,
            // propagate.
            string connectionString = GetServerConnectionString();
            SqlConnection retConnection = new SqlConnection();

            try
            {
                retConnection.ConnectionString = connectionString;
                retConnection.Open();
            }
            catch (SqlException sqlex)
            {
                retConnection = null;
                string exMessage = sqlex.Message + "\n SqlException.Number-" + sqlex.Number;
                if (sqlex.InnerException != null && sqlex.InnerException.Message != string.Empty)
                    exMessage = exMessage + "\n InnerException " + sqlex.InnerException.Message;

                Messages.ZeigeMeldung(5287, sqlex.Message);
                Log.Save("GetSqlConnection " + exMessage);
            }

            return retConnection;
        }

        /// <summary>
        /// Aligns the local Tan counters of both tables with the server so that new numbers do not
        /// repeat values the server already holds.
        /// </summary>
        public void ValidateTan()
        {
            this.ValidateTan("abaMdeSessions");
            this.ValidateTan("abaChargenWareneinsatz");
        }

        /// <summary>
        /// Asks the server for its Tan through abaMDEsp_GetTan. Any failure, or an empty result,
        /// leaves the local counter unchanged, and no error is shown or logged.
        /// </summary>
        private void ValidateTan(string tabelle)
        {
            DataSet ds = null;
            try
            {
                #region Parameter

                List<SqlParameter> parameters = new List<SqlParameter>();
                SqlParameter p = new SqlParameter("@table", System.Data.SqlDbType.VarChar);
                p.Value = tabelle;
                parameters.Add(p);

                SqlParameter p1 = new SqlParameter("@machineID", System.Data.SqlDbType.VarChar);
                p1.Value = _konfigurator.MachineID;
                parameters.Add(p1);

                #endregion
                ds = this.ExecuteProcedure("abaMDEsp_GetTan", parameters);
            }
            catch (Exception)
            {
            }

            if (ds == null)
                return;

            if (ds.Tables.Count == 0)
                return;

            if (ds.Tables[0].Rows.Count == 0)
                return;

            string strSql = "SELECT Tan FROM abaMdeTan WHERE Tabelle = " + Tools.Str2Sql(tabelle) + " AND MachineID = " + Tools.Str2Sql(_konfigurator.MachineID);

            int localTan = 0;
            int publisherTan = 0;

            try
            {
                DataTable dt = this.getDataTableFromCE(strSql, "abaMdeTan");

                if (dt != null && dt.Rows.Count > 0)
                {
                    // No local row counts as 0, so any positive server value triggers the update
                    // below.
                    localTan = (int)dt.Rows[0][0];
                }

                publisherTan = (int)ds.Tables[0].Rows[0]["TAN"];

                // Example: local 10 and server 15. GetTan raises local to 11 and queues an upsert
                // of 11, which leaves the server's 15 alone. The UPDATE then sets local to 16, so
                // the next GetTan returns 17.
                if (publisherTan > localTan)
                {
                    // Calling GetTan first makes sure a local row exists for the UPDATE to change,
                    // because getTan inserts one when missing.
                    GetTan(tabelle);
                    strSql = "UPDATE abaMdeTan SET Tan = " + (publisherTan + 1).ToString() + " WHERE Tabelle = " + Tools.Str2Sql(tabelle) + " AND MachineID = " + Tools.Str2Sql(_konfigurator.MachineID);
                    SqlCeCommand cmd1 = new SqlCeCommand(strSql);
                    this.OpenConnectionCE();
                    cmd1.Connection = _lokaleVerbindung;
                    cmd1.CommandText = strSql;
                    cmd1.ExecuteNonQuery();
                    cmd1.Dispose();
                    cmd1 = null;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Liefert eine feste Fehlernummer für fehlgeschlagene Transaktionen
        /// </summary>
        /// <returns>die Fehlernummer</returns>
        public System.Guid GetTransactionErrorNummer()
        {
            // The 16 ASCII bytes of this fixed string become the Guid's bytes, so every call
            // returns an equal Guid that callers can compare against TrackingContext.
            string transactionErrorNummer = @"1111111111111111";
            byte[] g = new byte[16];

            System.Text.Encoding.ASCII.GetBytes(transactionErrorNummer, 0, 16, g, 0);
            System.Guid uid = new System.Guid(g);

            return uid;
        }

        /// <summary>
        /// Builds the CE connection string from the file path, an optional temp directory and fixed
        /// size limits.
        /// </summary>
        private string GetServerCEConnectionString(string DatabasePath)
        {
            string retVal;
            string sTempPath;
            retVal = "Data source = " + DatabasePath;

            sTempPath = GetTempDatabaseLocation(DatabasePath);
            if (sTempPath != "")
                retVal = retVal + ";" + sTempPath;

            retVal = retVal + ";Max Database Size = 1024;Temp File Max Size = 32;Max Buffer Size = 4096";

            return retVal;
        }

        public string GetServerConnectionString()
        {
            string retVal;
            // Uses SQL authentication with the configured login. The password is wrapped in single
            // quotes, and the timeout comes from ServerConnectionTimeout.
            retVal = "Server=" + this._konfigurator.Server + ";Database=" + this._konfigurator.ServerDatabase + ";Connect Timeout=" + _konfigurator.ServerConnectionTimeout + ";User Id=" + this._konfigurator.ServerLogin + ";Password='" + this._konfigurator.ServerPassword + "'";
            return retVal;
        }

        /// <summary>
        /// Returns a "Temp File Directory =" setting for the folder of dbPath. It returns an empty
        /// string on Win32NT, for a path without a backslash, or for a file directly at the root
        /// such as "\mde.sdf".
        /// </summary>
        private string GetTempDatabaseLocation(string dbPath)
        {
            string tempPath = "";
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                return String.Empty;
            }
            if (dbPath.IndexOf(@"\") == -1)
                return tempPath;

            //first and last index of the slash
            int firstIndx = dbPath.IndexOf(@"\");
            // Examples: "\Storage\MDE\mde.sdf" gives "Temp File Directory =\Storage\MDE\", and
            // "Data\mde.sdf" gives "Data\", which is formatted as "Temp File Directory =\Data\".
            int lastIndx = dbPath.LastIndexOf(@"\");
            //if the only slash is the first character, there is no temp path
            if (firstIndx == 0 && firstIndx == lastIndx)
                return tempPath;

            //cut out the filename
            if (firstIndx == 0 && firstIndx != lastIndx)
                tempPath = dbPath.Substring(0, lastIndx + 1);
            else if (firstIndx != 0 && firstIndx != lastIndx + 1)
                tempPath = dbPath.Substring(0, lastIndx + 1);

            #region formatting the outcome...

            // A folder that does not start with a backslash gets one added, so the setting always
            // names a path from the root.
            if (tempPath.IndexOf(@"\") == 0)
                tempPath = "Temp File Directory =" + tempPath;
            else
                tempPath = @"Temp File Directory =\" + tempPath;
            #endregion

            return tempPath;
        }

        /// <summary>
        /// Returns a reader on the given connection, which the caller must have opened; the caller
        /// also has to close the reader.
        /// </summary>
        public static SqlCeDataReader ExecuteReader(string sql, SqlCeConnection con)
        {
            SqlCeCommand cmd = new SqlCeCommand(sql, con);
            return cmd.ExecuteReader();
        }

        /// <summary>
        /// Zeige Fehlermeldungen der SQL Exception an
        /// </summary>
        /// <param name="ex">Exception</param>
        internal static void ShowErrors(SqlCeException ex)
        {
            // Shows one dialog for a SqlCeException. Known codes are checked by code in a fixed
            // order, regardless of their position in Errors, and the first match shows a fixed
            // text and ends the method.
            string message = null;

            // An exception with no error entries gets only a generic dialog.
            if (0 >= ex.Errors.Count)
            {
                MessageBox.Show("SqlCeException but no count of errors.");
                return;
            }

            for (int i = 0; i < ex.Errors.Count; i++)
            {
                // Each code check scans all errors before the next code is tried, so an 18456
                // anywhere in the list wins over a 28037 that comes earlier.
                if (ex.Errors[i].HResult == 18456)
                {
                    message = "Falsches Kennwort oder falscher Benutzername.\n" + ex.Errors[i].Message;

                    MessageBox.Show(message, "belnetor MDE",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    return;
                }
            }

            for (int i = 0; i < ex.Errors.Count; i++)
            {
                if (ex.Errors[i].NativeError == 28037)
                {
                    message = "Keine Verbindung zum Web-Server(IIS)";
                    MessageBox.Show(message, "belnetor MDE",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    return;
                }
            }
            for (int i = 0; i < ex.Errors.Count; i++)
            {
                if (ex.Errors[i].NativeError == 28017)
                {
                    message = "Es ist ein Fehler aufgetreten.\nMöglicherweise ist das Virtuelle Verzeichnis im IIS nicht bereit oder nicht eingerichtet.";
                    MessageBox.Show(message, "belnetor MDE",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    return;
                }
            }

            for (int i = 0; i < ex.Errors.Count; i++)
            {
                if (ex.Errors[i].HResult == 20084 || ex.Errors[i].HResult == 17)
                {
                    message = "SQL-Server existiert nicht oder Zugriff verweigert.";
                    MessageBox.Show(message, "belnetor MDE",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    return;
                }
            }

            for (int i = 0; i < ex.Errors.Count; i++)
            {
                if (ex.Errors[i].HResult == -2147201021) //creating snapshot but not avaiable yet
                {
                    message = "Der Anfangssnapshot für die Veröffentlichung ist noch nicht verfügbar. Starten Sie den Snapshot-Agent.";
                    MessageBox.Show(message, "belnetor MDE",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    return;
                }
            }

            for (int i = 0; i < ex.Errors.Count; i++)
            {
                if (ex.Errors[i].HResult == 21040)
                {
                    message = "Die Veröffentlichung ist nicht vorhanden.";
                    MessageBox.Show(message, "belnetor MDE",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                    return;
                }
            }

            for (int i = 0; i < ex.Errors.Count; i++)
            {
                // Error 29045 is skipped only when other errors are present, so a lone 29045 is
                // still shown.
                if (ex.Errors[i].NativeError == 29045 && ex.Errors.Count > 1)
                {
                    // Dieser Fehler kommt bei einem absturz der Db vor.
                    // Ist aber für den Nutzer nicht Sinnvoll (Trotzdem dämlich,
                    // daß SqlCE dann auch bei fehlenden Verbindungen mit diesem Fehler reagiert.
                    continue;
                }
                int i1;
                i1 = (i + 1);
                // When no known code matched, each remaining error gets its own dialog with
                // HResult, NativeError, message and source, followed by its parameters.
                message += "HR: " + ex.Errors[i].HResult +
                            "\nNative Error: " + ex.Errors[i].NativeError +
                            "\nMessage: " + ex.Errors[i].Message +
                            "\nSource: " + ex.Errors[i].Source + "\n";
                for (int j = 0; j < ex.Errors[i].NumericErrorParameters.Length; j++)
                {
                    i1 = j + 1;
                    message = message + "Parameter " +
                        i1 + ": " +
                        ex.Errors[i].NumericErrorParameters[j] + "\n";
                }

                for (int j = 0; j < ex.Errors[i].ErrorParameters.Length; j++)
                {
                    // Numeric parameters are numbered from 1 and string parameters from 4, so with
                    // three numeric parameters the labels run on from 1 to 3 and then 4, 5, and so
                    // on.
                    i1 = j + 4;
                    message = message + "Parameter " +
                        i1 + ": " +
                        ex.Errors[i].ErrorParameters[j] + "\n";
                }

                MessageBox.Show(message, "SQL CE Fehler");
                // The text is reset so the next error's dialog holds only that error.
                message = "";
            }
        }
    }
}
