/*
 * Backs a Windows Forms tool that edits the sync service's .config file, prepares the SQL
 * databases the service serves, and checks or controls the Windows service. ReadConfig fills
 * ServiceSqlLogin, the protocol flag, the IP mode, the address and Port from one connection string
 * and the WCF base addresses, and SaveConfig writes those same members back before calling
 * Configuration.Save. A separate admin login, set by the caller, is used to list databases, read
 * the abaMdeSyncConfig table and run the SqlFiles scripts. Configuration methods and RunBatchFile
 * report failure as wrapped ApplicationExceptions, while the database, batch and URL checks show
 * message boxes and return false.
 */
using belnetor.MDE.BelegeTools;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Security.Permissions;
using System.Security.Principal;
using System.ServiceModel.Configuration;
using System.ServiceProcess;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace MDESyncConfig
{
    /// <summary>
    /// Several methods show modal message boxes, so a call made on the UI thread blocks until the
    /// user closes them.
    /// </summary>
    class MdeSyncConfig
    {
        #region ----- private Felder -----
        /// <summary>
        /// GetMdeUserName builds its names from the same literal text rather than from this
        /// constant.
        /// </summary>
        private const string MDE_USER_NAME = "abaMdeUser";
        private readonly string _hostName;
        private readonly string _domainName;
        /// <summary>
        /// Read from USERDNSDOMAIN and used only by the domain controller test in the constructor.
        /// </summary>
        private readonly string _dnsDomainName;
        /// <summary>
        /// Decides whether GetMdeUserName prefixes the account with the domain name or with the
        /// host name.
        /// </summary>
        private readonly bool _isDomainController;
        /// <summary>
        /// Address written into the base addresses and test URLs when the mode is UseIPAddress;
        /// ReadConfig sets it to null when the stored host is localhost.
        /// </summary>
        private IPAddress _IPAdr;
        /// <summary>
        /// First IPv4 address of this machine, taken once at construction; it is copied into _IPAdr
        /// when the mode is switched to UseIPAddress and no address is set yet.
        /// </summary>
        private readonly IPAddress _hostIPAdr;
        /// <summary>
        /// Chooses https over http for the base addresses and test URLs, and also decides whether
        /// UpdateSyncDatabases runs the user grant scripts.
        /// </summary>
        private bool _isSichereVerbindung;
        private MdeSyncConst.ServiceIPAdressModi _serviceIPAdressModus;
        /// <summary>
        /// Stays null until the caller assigns a login; while it is null the database methods
        /// return false, an empty list or null instead of connecting.
        /// </summary>
        private SqlLogin _adminSqlLogin;
        /// <summary>
        /// Mirrors the service connection string: ReadConfig fills it from the file and SaveConfig
        /// writes it back.
        /// </summary>
        private SqlLogin _serviceSqlLogin;
        private readonly string _appName = MDESyncConfig.Properties.Resources.AppName;

        /// <summary>
        /// These script and batch paths are relative and are combined with the process's current
        /// directory, not with the executable's folder.
        /// </summary>
        private const string SQL_FILENAME_DB = "SqlFiles\\CreateMdeUser.sql";
        private const string SQL_FILENAME_GLOBAL_DB = "SqlFiles\\CreateMdeUserGlobalDB.sql";
        private const string BAT_FILENAME_INSTALL_ZERTIFIKATE_HTTPCFG = "Bat\\Install_Zertifikate_HttpCfg.bat";
        private const string BAT_FILENAME_UNINSTALL_ZERTIFIKATE_HTTPCFG = "Bat\\Uninstall_Zertifikate_HttpCfg.bat";
        private const string SQL_FILENAME_VALIDATE_SYNC = "SqlFiles\\abaSync_abaMdeBelegerfassungCE35.sql";
        private const string SQL_FILENAME_MDE_MESSAGES = "SqlFiles\\abaSync_Messages.sql";
        private const string SQL_FILENAME_MDE_STRINGS = "SqlFiles\\abaSync_Strings.sql";
        private const string SQL_FILENAME_MDE_TEXTE = "SqlFiles\\abaSync_Texte.sql";
        private const string SQL_FILENAME_ABA_EIGENSCHAFTEN = "SqlFiles\\abaEigenschaften.sql";
        #endregion

        #region ----- MdeSyncConfig -----
        /// <summary>
        /// Collects machine facts once: host name, domain names, domain controller status and the
        /// first IPv4 address, and sets localhost mode and Windows authentication as defaults.
        /// </summary>
        public MdeSyncConfig()
        {
            try
            {
                // The wait cursor is reset in the finally block, so it is restored even when a
                // lookup throws.
                Cursor.Current = Cursors.WaitCursor;
                this._hostName = Dns.GetHostName();
                // Both variables are unset or empty on a machine outside a domain; the fields then
                // stay null.
                if (Environment.GetEnvironmentVariable("USERDNSDOMAIN") != null && !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("USERDNSDOMAIN")))
                {
                    this._dnsDomainName = Environment.GetEnvironmentVariable("USERDNSDOMAIN");
                }
                if (Environment.GetEnvironmentVariable("USERDOMAIN") != null && !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("USERDOMAIN")))
                {
                    this._domainName = Environment.GetEnvironmentVariable("USERDOMAIN");
                }

                this._isDomainController = false;
                // A machine counts as a domain controller only if it has a DNS domain and the
                // folder %WinDir%\SYSVOL\sysvol\<USERDNSDOMAIN> exists.
                if (!string.IsNullOrEmpty(_dnsDomainName) && Directory.Exists(Environment.ExpandEnvironmentVariables("%WinDir%\\SYSVOL\\sysvol\\%USERDNSDOMAIN%")))
                {
                    this._isDomainController = true;
                }

                // May be null when the host has no IPv4 address, in which case switching to
                // UseIPAddress leaves IPAddress null as well.
                _hostIPAdr = GetCurrentIPAddress();
                this._serviceIPAdressModus = MdeSyncConst.ServiceIPAdressModi.UseLocalHost;//Default
                this._adminSqlLogin = null;
                this._serviceSqlLogin = new SqlLogin()
                {
                    SqlAuthModus = MdeSyncConst.ServerAuthentifizierungsModi.WindowsAuthentifizierung//Default
                };
            }
            catch (Exception)
            {
                // The catch only rethrows; the try block exists so the finally can reset the
                // cursor.
                throw;
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        public SqlLogin AdminSqlLogin
        {
            get { return this._adminSqlLogin; }
            set { this._adminSqlLogin = value; }
        }
        public SqlLogin ServiceSqlLogin
        {
            get { return this._serviceSqlLogin; }
            set { this._serviceSqlLogin = value; }
        }
        public string HostName
        {
            get { return this._hostName; }
        }
        public string DomainName
        {
            get { return this._domainName; }
        }
        public bool IsDomainController
        {
            get { return this._isDomainController; }
        }
        public bool IsSichereVerbindung
        {
            get { return this._isSichereVerbindung; }
            set 
            {
                // Only stores the value; changing the flag alters nothing in the file until
                // SaveConfig is called.
                if (!this._isSichereVerbindung.Equals(value))
                {
                    this._isSichereVerbindung = value;
                }
            }
        }
        public MdeSyncConst.ServiceIPAdressModi ServiceIPAdressModus
        {
            get { return this._serviceIPAdressModus; }
            set
            {
                // ReadConfig writes the backing field directly, so this auto-fill runs only for
                // changes made by callers.
                if (!this._serviceIPAdressModus.Equals(value))
                {
                    this._serviceIPAdressModus = value;
                    // Switching to UseIPAddress fills in the host's address if none is set;
                    // switching back to UseLocalHost keeps the stored address.
                    if (this._serviceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseIPAddress && this._IPAdr == null)
                    {
                        this._IPAdr = this._hostIPAdr;
                    }
                }
            }
        }

        public IPAddress IPAddress
        {
            get { return this._IPAdr; }
            set { this._IPAdr = value; }
        }
        
        public IPAddress HostIPAddress
        {
            get { return this._hostIPAdr; }
        }

        /// <summary>
        /// Stays 0 until ReadConfig parses a port or a caller sets it; ValidateServiceUrl rejects
        /// any value of 0 or below.
        /// </summary>
        public int Port;
        #endregion

        #region ----- Methoden -----
        public int GetDefaultPort()
        {
            // int.Parse throws FormatException if the resource text is not a plain integer.
            return int.Parse(MDESyncConfig.Properties.Resources.defaultPort);
        }
        public string GetDefaultDatabase()
        {
            return MDESyncConfig.Properties.Resources.defaultDatabase;
        }

        /// <summary>
        /// Loads the settings in two steps, first the named connection string and then the WCF
        /// service base addresses; a failure in either step surfaces as an ApplicationException
        /// whose inner exception is the step's own ApplicationException, which in turn wraps the
        /// original error.
        /// </summary>
        public void ReadConfig(Configuration config)
        {
            bool dbFound = false;
            bool http = false;
            bool https = false;
            try
            {
                #region Datenbankverbindung aus app.config in SqlLogin übernehmen
                string sqlPwd;
                string port;
                try
                {
                    if (config.ConnectionStrings.ConnectionStrings.Count > 0)
                    {
                        foreach (ConnectionStringSettings connectionString in config.ConnectionStrings.ConnectionStrings)
                        {
                            // Only the first connection string with the resource name is read; any
                            // later one with the same name is ignored because of the break.
                            if (connectionString.Name == MDESyncConfig.Properties.Resources.SyncConfig_BelegServiceConnectionString)
                            {
                                port = connectionString.ConnectionString;
                                SqlConnectionStringBuilder sqlConnectionStringBuilder = new SqlConnectionStringBuilder(connectionString.ConnectionString);
                                ServiceSqlLogin.SqlServerName = sqlConnectionStringBuilder.DataSource;
                                ServiceSqlLogin.DatabaseName = sqlConnectionStringBuilder.InitialCatalog;
                                // With integrated security the user and password are cleared, so a
                                // value kept from an earlier SQL login cannot be saved back by
                                // SaveConfig.
                                if (sqlConnectionStringBuilder.IntegratedSecurity)
                                {
                                    ServiceSqlLogin.SqlAuthModus = MdeSyncConst.ServerAuthentifizierungsModi.WindowsAuthentifizierung;
                                    ServiceSqlLogin.SqlUser = string.Empty;
                                    ServiceSqlLogin.SqlPwd = string.Empty;
                                }
                                else
                                {
                                    ServiceSqlLogin.SqlAuthModus = MdeSyncConst.ServerAuthentifizierungsModi.SqlServerAuthentifizierung;
                                    ServiceSqlLogin.SqlUser = sqlConnectionStringBuilder.UserID;
                                    // The file holds the password encrypted; ServiceSqlLogin keeps
                                    // it in plain text and SaveConfig encrypts it again.
                                    sqlPwd = EncryptHelper.DecryptStringAsUnsecure(sqlConnectionStringBuilder.Password);
                                    ServiceSqlLogin.SqlPwd = sqlPwd;
                                }
                                dbFound = true;
                                break;
                            }
                        }
                    }
                    // Reached with no match both when the section is empty and when no name
                    // matches.
                    if (!dbFound)
                    {
                        throw new ApplicationException(MDESyncConfig.Properties.Resources.configError_Invalid_ConnectionString);
                    }
                }
                catch (Exception ex)
                {
                    string errText = ex.Message;
                    if (ex.InnerException != null && ex.InnerException.Message != null)
                    {
                        errText += Environment.NewLine;
                        errText += ex.InnerException.Message;
                    }
                    throw new ApplicationException(MDESyncConfig.Properties.Resources.config_Error_ReadDbConfig_Failed, ex);
                }
                #endregion

                #region Daten für Web Service aus app.config in (Seriver-Seriveservcie)SqlLogin übernehmen
                try
                {
                    // Only the services whose names match the Beleg or File service resource are
                    // looked at; all others in the section are skipped.
                    foreach (ServiceElement serviceElement in ServiceModelSectionGroup.GetSectionGroup(config).Services.Services)
                    {
                        if (serviceElement.Name == MDESyncConfig.Properties.Resources.syncConfig_BelegServiceName || serviceElement.Name == MDESyncConfig.Properties.Resources.syncConfig_FileServiceName)
                        {
                            try
                            {
                                string baseAdr = string.Empty;
                                string baseAdrTemplate = string.Empty;
                                string mdeBelegServiceUrlTemplate = MDESyncConfig.Properties.Resources.syncConfig_BelegServiceUrlTemplate;
                                string mdeFileServiceUrlTemplate = MDESyncConfig.Properties.Resources.syncConfig_FileServiceUrlTemplate;
                                // Removing the scheme, host and port placeholders leaves the path
                                // part of each template, which is then searched for in the stored
                                // addresses; for a template "{0}://{1}:{2}/X/Y" the search text
                                // would be "/X/Y".
                                mdeBelegServiceUrlTemplate = mdeBelegServiceUrlTemplate.Replace("{0}://{1}:{2}", "");
                                mdeFileServiceUrlTemplate = mdeFileServiceUrlTemplate.Replace("{0}://{1}:{2}", "");
                                foreach (BaseAddressElement baseAddress in serviceElement.Host.BaseAddresses)
                                {
                                    baseAdr = baseAddress.BaseAddress;
                                    // The flag named http is set when the Beleg path is found and
                                    // the one named https when the File path is found; they record
                                    // which services were seen, not which protocol is in use.
                                    if (baseAdr.Contains(mdeBelegServiceUrlTemplate))
                                    {
                                        baseAdrTemplate = MDESyncConfig.Properties.Resources.syncConfig_BelegServiceUrlTemplate;
                                        http = true;
                                    }
                                    else if (baseAdr.Contains(mdeFileServiceUrlTemplate))
                                    {
                                        baseAdrTemplate = MDESyncConfig.Properties.Resources.syncConfig_FileServiceUrlTemplate;
                                        https = true;
                                    }

                                    string protokoll = string.Empty;
                                    if (baseAdr.IndexOf("://") >= 3)
                                    {
                                        protokoll = baseAdr.Substring(0, baseAdr.IndexOf("://"));
                                    }
                                    // Every branch leaves the loop, so only the first base address
                                    // of a service is examined.
                                    if (protokoll.Equals(MDESyncConfig.Properties.Resources.protokoll_http))
                                    {
                                        this._isSichereVerbindung = false;
                                        break;
                                    }
                                    else if (protokoll.Equals(MDESyncConfig.Properties.Resources.protokoll_https))
                                    {
                                        this._isSichereVerbindung = true;
                                        break;
                                    }
                                    else
                                    {
                                        // Any scheme other than the http and https resource
                                        // values, including a missing one, ends the read with this
                                        // error.
                                        throw new ApplicationException($"Protokoll '{protokoll}' ist nicht zulässig.");
                                    }
                                }

                                // Runs with the last address examined, which is the first base
                                // address of the current service.
                                if (!string.IsNullOrEmpty(baseAdr) && baseAdr.IndexOf("://") >= 3)
                                {
                                    // The index of "{1}:{2}" plus seven, the length of that
                                    // placeholder pair, points just after the port placeholder, so
                                    // adrEnd is the template's path; with "{0}://{1}:{2}/X" it is
                                    // 6 + 7 = 13 and adrEnd is "/X".
                                    int adrepos = baseAdrTemplate.IndexOf("{1}:{2}");
                                    int adrlen = "{0}:{1}".Length;
                                    string adrEnd = baseAdrTemplate.Substring(adrepos + adrlen);
                                    //eigentlicher Endpunkt/IP-Adresse m,it Port
                                    string ipPort = "";
                                    if (this._isSichereVerbindung)
                                    {
                                        ipPort = baseAdr.Replace($"{MDESyncConfig.Properties.Resources.protokoll_https}://", "");
                                    }
                                    else
                                    {
                                        ipPort = baseAdr.Replace($"{MDESyncConfig.Properties.Resources.protokoll_http}://", "");
                                    }
                                    ipPort = ipPort.Replace(adrEnd, "");
                                    //eigentlicher Endpunkt/IP-Adresse ohne Port
                                    port = ipPort.Substring(0, ipPort.IndexOf(":"));
                                    // gilt nur für IP-Nr.
                                    if (IsValidIP(port))
                                    {
                                        // A host that is neither an IP address nor localhost, such
                                        // as a machine name, leaves the mode and the address as
                                        // they were.
                                        this._IPAdr = IPAddress.Parse(port);

                                        this._serviceIPAdressModus = MdeSyncConst.ServiceIPAdressModi.UseIPAddress;

                                    }
                                    else if (port.ToLower() == "localhost".ToLower())
                                    {
                                        this._IPAdr = null;

                                        this._serviceIPAdressModus = MdeSyncConst.ServiceIPAdressModi.UseLocalHost;

                                    }
                                    
                                    // Everything after the first colon is parsed as the port; if
                                    // it is not a number, Port keeps its previous value.
                                    port = ipPort.Substring(ipPort.IndexOf(":") + 1);
                                    int serviceport;
                                    if (int.TryParse(port, out serviceport))
                                    {
                                        this.Port = serviceport;
                                    }


                                    // Once both services have been seen, the service loop is left,
                                    // so later matching services are not read.
                                    if (http & https)
                                    {
                                        break;
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                throw ex;
                            }
                        }
                    }
                    // Both the Beleg and the File service must be present; otherwise the section
                    // counts as invalid.
                    if (!(http & https))
                    {
                        throw new ApplicationException(MDESyncConfig.Properties.Resources.configError_Invalid_ServiceSection);
                    }
                }
                catch (Exception ex)
                {
                    string errText = ex.Message;
                    if (ex.InnerException != null && ex.InnerException.Message != null)
                    {
                        errText += Environment.NewLine;
                        errText += ex.InnerException.Message;
                    }
                    throw new ApplicationException(MDESyncConfig.Properties.Resources.configError_Invalid_ServiceSection, ex);
                }
                #endregion
            }
            catch (Exception ex)
            {
                // The outermost wrapper gives every read failure the same top message; details
                // stay in the inner exceptions.
                throw new ApplicationException(MDESyncConfig.Properties.Resources.config_Error_ReadFailed, ex);
            }
        }
        /// <summary>
        /// Writes the fields back into the in-memory configuration and persists it with config.Save
        /// only when both steps succeed. It returns true or throws an ApplicationException and
        /// never returns false.
        /// </summary>
        public bool SaveConfig(Configuration config)
        {
            bool dbFound = false;
            bool http = false;
            bool https = false;
            try
            {
                #region Datenbankverbindung aus SqlClient.SqlLogin in Konfiguration übernehmen
                try
                {
                    if (config.ConnectionStrings.ConnectionStrings.Count > 0)
                    {
                        foreach (ConnectionStringSettings connectionString in config.ConnectionStrings.ConnectionStrings)
                        {
                            // Only the first connection string with the resource name is updated.
                            if (connectionString.Name == MDESyncConfig.Properties.Resources.SyncConfig_BelegServiceConnectionString)
                            {
                                // IntegratedSecurity is written from SqlAuthModus. Other keywords
                                // already in the stored string are kept.
                                SqlConnectionStringBuilder sqlConnectionStringBuilder = new SqlConnectionStringBuilder(connectionString.ConnectionString)
                                {
                                    DataSource = ServiceSqlLogin.SqlServerName,
                                    InitialCatalog = ServiceSqlLogin.DatabaseName,
                                    IntegratedSecurity = ServiceSqlLogin.SqlAuthModus == MdeSyncConst.ServerAuthentifizierungsModi.WindowsAuthentifizierung,
                                    UserID = ServiceSqlLogin.SqlUser
                                };
                                // The password is encrypted and written even under Windows
                                // authentication, where ReadConfig has left it empty.
                                string sqlPwd = EncryptHelper.EncryptString(ServiceSqlLogin.SqlPwd);
                                sqlConnectionStringBuilder.Password = sqlPwd;
                                // This changes only the loaded Configuration object; nothing
                                // reaches the disk before config.Save below.
                                connectionString.ConnectionString = sqlConnectionStringBuilder.ConnectionString;
                                dbFound = true;
                                break;
                            }
                        }
                    }
                    if (!dbFound)
                    {
                        throw new ApplicationException(MDESyncConfig.Properties.Resources.configError_Invalid_ConnectionString);
                    }
                }
                catch (Exception ex)
                {
                    string errText = ex.Message;
                    if (ex.InnerException != null && ex.InnerException.Message != null)
                    {
                        errText += Environment.NewLine;
                        errText += ex.InnerException.Message;
                    }
                    throw new ApplicationException(MDESyncConfig.Properties.Resources.config_Error_SaveDbConfig_Failed, ex);
                }
                #endregion

                #region Daten für Web Service aus SqlClient.SqlLogin in Konfiguration übernehmen
                try
                {
                    foreach (ServiceElement serviceElement in ServiceModelSectionGroup.GetSectionGroup(config).Services.Services)
                    {
                        if (serviceElement.Name == MDESyncConfig.Properties.Resources.syncConfig_BelegServiceName || serviceElement.Name == MDESyncConfig.Properties.Resources.syncConfig_FileServiceName)
                        {
                            try
                            {
                                string baseAdr = string.Empty;
                                string baseAdrTemplate = string.Empty;
                                string mdeBelegServiceUrlTemplate = MDESyncConfig.Properties.Resources.syncConfig_BelegServiceUrlTemplate;
                                string mdeFileServiceUrlTemplate = MDESyncConfig.Properties.Resources.syncConfig_FileServiceUrlTemplate;
                                mdeBelegServiceUrlTemplate = mdeBelegServiceUrlTemplate.Replace("{0}://{1}:{2}", "");
                                mdeFileServiceUrlTemplate = mdeFileServiceUrlTemplate.Replace("{0}://{1}:{2}", "");
                                foreach (BaseAddressElement baseAddress in serviceElement.Host.BaseAddresses)
                                {
                                    baseAdr = baseAddress.BaseAddress;
                                    // If the first base address contains neither path, the
                                    // template stays empty, the address is overwritten with an
                                    // empty string, and neither flag is set, so the check after
                                    // the loop throws before anything is saved.
                                    if (baseAdr.Contains(mdeBelegServiceUrlTemplate))
                                    {
                                        baseAdrTemplate = MDESyncConfig.Properties.Resources.syncConfig_BelegServiceUrlTemplate;
                                        http = true;
                                    }
                                    else if (baseAdr.Contains(mdeFileServiceUrlTemplate))
                                    {
                                        baseAdrTemplate = MDESyncConfig.Properties.Resources.syncConfig_FileServiceUrlTemplate;
                                        https = true;
                                    }

                                    string protokoll = string.Empty;
                                    // The scheme comes from the flag only; the scheme stored in
                                    // the file is not consulted.
                                    if (this._isSichereVerbindung)
                                    {
                                        protokoll = MDESyncConfig.Properties.Resources.protokoll_https;
                                    }
                                    else
                                    {
                                        protokoll = MDESyncConfig.Properties.Resources.protokoll_http;
                                    }
                                    // In UseIPAddress mode IPAddress must be set: with a null
                                    // address ToString throws, and the save fails wrapped in the
                                    // service section error.
                                    if (this.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseLocalHost)
                                    {
                                        baseAdrTemplate = string.Format(baseAdrTemplate, protokoll, "localhost", this.Port);
                                    }
                                    else
                                    {
                                        baseAdrTemplate = string.Format(baseAdrTemplate, protokoll, this.IPAddress.ToString(), this.Port);
                                    }

                                    // Only the first base address of each matching service is
                                    // rewritten, because the loop breaks right after it.
                                    baseAddress.BaseAddress = baseAdrTemplate;
                                    break;
                                }

                                if (http & https)
                                {
                                    break;
                                }
                            }
                            catch (Exception ex)
                            {
                                throw ex;
                            }
                        }
                    }
                    if (!(http & https))
                    {
                        throw new ApplicationException(MDESyncConfig.Properties.Resources.configError_Invalid_ServiceSection);
                    }
                }
                catch (Exception ex)
                {
                    string errText = ex.Message;
                    if (ex.InnerException != null && ex.InnerException.Message != null)
                    {
                        errText += Environment.NewLine;
                        errText += ex.InnerException.Message;
                    }
                    throw new ApplicationException(MDESyncConfig.Properties.Resources.configError_Invalid_ServiceSection, ex);
                }
                #endregion

                // Reached only when both the connection string and the service section were
                // updated.
                config.Save();
            }
            catch (Exception ex)
            {
                throw new ApplicationException(MDESyncConfig.Properties.Resources.config_Error_SaveFailed, ex);
            }
            return true;
        }

        /// <summary>
        /// Changes only the in-memory flag; it takes effect in the file after SaveConfig and
        /// affects the URLs built by the web request checks at once.
        /// </summary>
        public void ChangeIpProtokoll(bool isSichereVerbindung)
        {
            try
            {
                if (!this._isSichereVerbindung.Equals(isSichereVerbindung))
                {
                    this.IsSichereVerbindung = isSichereVerbindung;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(MDESyncConfig.Properties.Resources.config_Error_ChangeIpProtokollFailed, ex);
            }
        }
        /// <summary>
        /// For each database listed in abaMdeSyncConfig, runs the sync scripts and, in secure mode,
        /// the user grant; then grants the user on the service database. Each failure shows a
        /// message box and the method carries on, returning true only when every step succeeded.
        /// </summary>
        public bool UpdateSyncDatabases()
        {
            string dbName = null;
            string sqlFile = null;
            bool myErr = false;
            if (this.AdminSqlLogin == null)
            {
                return false;
            }
            // When the admin login cannot connect, the method returns at once, before any database
            // is touched.
            if (!this.AdminSqlLogin.validateSqlDBConnection(true))
            {
                return false;
            }

            try
            {
                // Null covers a missing server or database name, a missing admin login and a
                // failed query; all of these count as nothing to do and return true.
                DataTable dTable = this.GetSyncDatenbanken();
                if (dTable == null)
                {
                    return true;//keine
                }
                for (int i = 0; i < dTable.Rows.Count; i++)
                {

                    // Column lookup ignores case here, so "datenbank" finds the "Datenbank" alias.
                    // A NULL value fails the cast, and that exception, thrown outside the inner
                    // try, reaches the outer catch and stops the loop for all remaining databases.
                    dbName = (string)dTable.Rows[i]["datenbank"];
                    if (!string.IsNullOrEmpty(dbName))
                    {
                        try
                        {
                            // Tabellenversionierung:
                            sqlFile = SQL_FILENAME_VALIDATE_SYNC;
                            // The scripts run in a fixed order, and the first failure skips the
                            // remaining scripts and the user grant for this database. The
                            // versioning script and the texts are read as UTF-8. The others are read
                            // with the system ANSI code page, so each file must be saved in the
                            // matching encoding.
                            if (!ValidateDatabaseForSync(dbName, sqlFile, Encoding.UTF8))
                            {
                                myErr = true;
                                // The resource text holds literal "\n" sequences, which are turned
                                // into real line breaks before the message is shown.
                                System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, sqlFile, "").Replace("\\n", Environment.NewLine), this._appName);
                                continue;
                            }

                            // MDE-Nachrichten:
                            sqlFile = SQL_FILENAME_MDE_MESSAGES;
                            if (!ValidateDatabaseForSync(dbName, sqlFile, Encoding.Default))
                            {
                                myErr = true;
                                System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, sqlFile, "").Replace("\\n", Environment.NewLine), this._appName);
                                continue;
                            }

                            // MDE-Strings:
                            sqlFile = SQL_FILENAME_MDE_STRINGS;
                            if (!ValidateDatabaseForSync(dbName, sqlFile, Encoding.Default))
                            {
                                myErr = true;
                                System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, sqlFile, "").Replace("\\n", Environment.NewLine), this._appName);
                                continue;
                            }

                            // German rows of the MDE texts and messages (UTF-8):
                            sqlFile = SQL_FILENAME_MDE_TEXTE;
                            if (!ValidateDatabaseForSync(dbName, sqlFile, Encoding.UTF8))
                            {
                                myErr = true;
                                System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, sqlFile, "").Replace("\\n", Environment.NewLine), this._appName);
                                continue;
                            }

                            // abaEigenschaften:
                            sqlFile = SQL_FILENAME_ABA_EIGENSCHAFTEN;
                            if (!ValidateDatabaseForSync(dbName, sqlFile, Encoding.Default))
                            {
                                myErr = true;
                                System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, sqlFile, "").Replace("\\n", Environment.NewLine), this._appName);
                                continue;
                            }
                        }
                        catch (Exception ex)
                        {
                            // The reason is included only here; ValidateDatabaseForSync reports
                            // its own errors just as false, so those messages show an empty
                            // reason.
                            myErr = true;
                            System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, sqlFile, ex.Message).Replace("\\n", Environment.NewLine), this._appName);
                            continue;
                        }

                        // The user grant runs only in secure mode and only after all five scripts
                        // have succeeded for this database.
                        if (this.IsSichereVerbindung)
                        {
                            // PrepareDatabaseForUser throws instead of returning false on SQL
                            // errors; such an exception lands in the outer catch and ends the
                            // whole run with false.
                            if (!this.PrepareDatabaseForUser(SQL_FILENAME_DB, dbName, this.GetMdeUserName(true)))
                            {
                                myErr = true;
                                System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, "").Replace("\\n", Environment.NewLine), this._appName);
                            }
                        }
                    }
                }
                // abaMdeSyncConfig in globale Datenbank freischalten
                if (this.IsSichereVerbindung && !this.PrepareDatabaseForUser(SQL_FILENAME_GLOBAL_DB, this.ServiceSqlLogin.DatabaseName, this.GetMdeUserName(true)))
                {
                    // The grant on the service database itself uses the same user as the
                    // per-database grants but its own script.
                    myErr = true;
                    System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.prepareDatabaseFailedScript, dbName, "").Replace("\\n", Environment.NewLine), this._appName);
                }
                // myErr becomes true as soon as any database or grant step fails, so a single
                // failure makes the result false.
                return !myErr;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, this._appName);
                return false;
            }

        }
        /// <summary>
        /// Removes and then installs the certificate and URL setup for the MDE user and Port by
        /// running the two batch files, and returns false when the install batch fails or either
        /// batch cannot be run.
        /// </summary>
        public bool UpdateNameSpaceReservationForUser()
        {
            bool myResult = false;
            string batchFile = null;
            string batchParam = null;

            try
            {
                // The batch path is built from the current directory, so it must point to the
                // folder that contains Bat.
                batchFile = Directory.GetCurrentDirectory() + "\\" + BAT_FILENAME_UNINSTALL_ZERTIFIKATE_HTTPCFG;
                batchParam = string.Format("{0} {1}", GetMdeUserName(false), this.Port);
                // The uninstall result is ignored, so a missing earlier registration does not stop
                // the install step; a missing file still throws.
                RunBatchFile(batchFile, batchParam, silent: true);

                batchFile = Directory.GetCurrentDirectory() + "\\" + BAT_FILENAME_INSTALL_ZERTIFIKATE_HTTPCFG;
                // Both batches receive the user name without a prefix and the port, separated by a
                // space.
                batchParam = string.Format("{0} {1}", GetMdeUserName(false), this.Port);
                if (!this.RunBatchFile(batchFile, batchParam, silent: false))
                {
                    string usrMsg = string.Format(MDESyncConfig.Properties.Resources.registerUserCertsFailed, "").Replace("\\n", Environment.NewLine);
                    // myResult holds failure here, so true means the install did not succeed and
                    // the method returns false.
                    myResult = true;
                    MessageBox.Show(usrMsg, this._appName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                return !myResult;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, this._appName);
                return false;
            }
        }
        /// <summary>
        /// Runs one script file against the named database on the admin login, batch by batch, and
        /// returns false on any failure instead of throwing.
        /// </summary>
        private bool ValidateDatabaseForSync(string databaseName, string sqlFile, Encoding encoding)
        {
            if (string.IsNullOrEmpty(databaseName))
            {
                throw new ArgumentNullException("databaseName");
            }
            if (this.AdminSqlLogin == null)
            {
                return false;
            }
            try
            {
                // Matches a line that holds only GO in any case, with optional whitespace;
                // ExplicitCapture keeps the two letter groups from being captured, so Split does
                // not insert "G" or "O" into the results.
                Regex goRegex = new Regex(
                  @"^\s*(g|G)(o|O)\s*$", RegexOptions.Multiline |
                  RegexOptions.ExplicitCapture |
                  RegexOptions.Compiled);
                string sqlCommandText = string.Empty;
                // The caller chooses the encoding, so characters outside ASCII come out right only
                // if the file is saved in that encoding.
                using (StreamReader standardOutput = new StreamReader(Directory.GetCurrentDirectory() + "\\" + sqlFile, encoding))
                {
                    sqlCommandText = standardOutput.ReadToEnd();
                }
                // Text without any GO line yields one piece, which is sent as a single batch.
                string[] splitResults = goRegex.Split(sqlCommandText.ToString());

                SqlCommand command = new SqlCommand();
                // The timeout keyword is appended directly, so it is parsed as its own keyword
                // only when the returned string ends with a semicolon.
                SqlConnection connection = new SqlConnection(this.AdminSqlLogin.getConnectionStringForDatabase(databaseName)+ "Connect Timeout=10;");
                connection.Open();
                if (connection.State != ConnectionState.Open)
                {
                    return false;
                }
                // Batches run one after another with no transaction, so when a later batch fails
                // the earlier ones stay applied; each uses the default command timeout, since only
                // the connect timeout is set.
                foreach (string temp in splitResults)
                {
                    // Only exactly empty pieces are skipped; a piece made of whitespace alone is
                    // still sent.
                    if (temp == string.Empty)
                    {
                        continue;
                    }
                    command.Connection = connection;
                    command.CommandText = temp;
                    command.ExecuteNonQuery();
                }
                if (connection.State == ConnectionState.Open)
                {
                    connection.Close();
                }
                return true;
            }
            catch (Exception)
            {
                // Every error, including a missing file, a failed login or a SQL error, turns into
                // false, and its message is dropped.
                return false;
            }
        }
        /// <summary>
        /// Runs a grant script for one user: it checks that the file contains the username marker,
        /// replaces that marker in the first batch where it is found with a literal user name, and
        /// executes all batches. Unlike ValidateDatabaseForSync, errors are thrown to the caller.
        /// </summary>
        private bool PrepareDatabaseForUser(string sqlFileName, string databaseName, string userName)
        {
            int ix = 0;
            bool isdone = false;

            if (string.IsNullOrEmpty(sqlFileName))
            {
                throw new ArgumentNullException("sqlFileName");
            }
            if (string.IsNullOrEmpty(databaseName))
            {
                throw new ArgumentNullException("databaseName");
            }
            if (string.IsNullOrEmpty(userName))
            {
                throw new ArgumentNullException("userName");
            }
            if (this.AdminSqlLogin == null)
            {
                return false;
            }
            try
            {
                Regex goRegex = new Regex(
                @"^\s*(g|G)(o|O)\s*$", RegexOptions.Multiline |
                RegexOptions.ExplicitCapture |
                RegexOptions.Compiled);
                string sqlFileText = string.Empty;
                using (StreamReader sr = new StreamReader(Directory.GetCurrentDirectory() + "\\" + sqlFileName, Encoding.UTF8))
                {
                    sqlFileText = sr.ReadToEnd();
                }
                // A script without the exact marker text is rejected before any connection is
                // opened.
                if (!sqlFileText.Contains("SET @USERNAME = @MACHINENAME + '\\' + @DEFAULT_USERNAME"))
                {
                    throw new ApplicationException(string.Format(MDESyncConfig.Properties.Resources.error_sql_file_invalid_usertext, sqlFileName, @"SET @USERNAME = @MACHINENAME + '\' + @DEFAULT_USERNAME").Replace("\\n", Environment.NewLine));
                }
                string[] splitResults = goRegex.Split(sqlFileText.ToString());

                SqlCommand command = new SqlCommand();
                SqlConnection connection = new SqlConnection(this.AdminSqlLogin.getConnectionStringForDatabase(databaseName) + "Connect Timeout=10;");
                connection.Open();
                if (connection.State != ConnectionState.Open)
                {
                    return false;
                }
                foreach (string temp in splitResults)
                {
                    if (temp == string.Empty)
                    {
                        continue;
                    }
                    // Only the first batch that contains the marker is rewritten; later batches
                    // are sent unchanged.
                    if (!isdone)
                    {
                        ix = temp.IndexOf(@"SET @USERNAME = @MACHINENAME + '\' + @DEFAULT_USERNAME", 0, StringComparison.OrdinalIgnoreCase);
                    }
                    string newText = temp;
                    if (!isdone && ix > 0)
                    {
                        // Single quotes in the name are doubled for the SQL literal, so O'Neil
                        // becomes SET @USERNAME = 'O''Neil'; a name such as HOST\abaMdeUser is
                        // inserted unchanged.
                        string xx = string.Format("SET @USERNAME = '{0}'", userName.Replace("'", "''"));
                        newText = temp.Replace(@"SET @USERNAME = @MACHINENAME + '\' + @DEFAULT_USERNAME", xx);
                        isdone = true;
                        ix = 0;
                    }
                    command.Connection = connection;
                    command.CommandText = newText;
                    command.ExecuteNonQuery();
                }
                if (connection.State == ConnectionState.Open)
                {
                    connection.Close();
                }
                return true;
            }
            catch (Exception)
            {
                // Rethrows the original exception, so callers receive the SQL or file error
                // itself.
                throw;
            }
        }
        /// <summary>
        /// Checks in order that an address is set for UseIPAddress, that Port is positive, that the
        /// Windows service is running and that both service URLs answer; the first failing check
        /// decides the message, and silent suppresses all message boxes but not the result.
        /// </summary>
        public bool ValidateServiceUrl(bool silent)
        {
            string usrMsg;
            if (this.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseIPAddress && this.IPAddress == null)
            {
                usrMsg = MDESyncConfig.Properties.Resources.IPAddressInvalid;
                if (!silent)
                {
                    MessageBox.Show(usrMsg, this._appName);
                }
                return false;
            }
            if (this.Port <= 0)
            {
                usrMsg = MDESyncConfig.Properties.Resources.PortInvalid;
                if (!silent)
                {
                    MessageBox.Show(usrMsg, this._appName);
                }
                return false;
            }
            try
            {
                // Reading the status throws when the service is not installed; that error is shown
                // in the catch with its reason.
                if (GetDiensStatus() != ServiceControllerStatus.Running)
                {
                    usrMsg = MDESyncConfig.Properties.Resources.msg11;
                    if (!silent)
                    {
                        MessageBox.Show(usrMsg, this._appName);
                    }
                    return false;
                }
                // The File service is requested only after the Beleg request has succeeded; a
                // failing request throws and is handled in the catch, not in the else branch.
                if (DoWebRequestMdeBelegService() && DoWebRequestMdeFileService())
                {
                    usrMsg = MDESyncConfig.Properties.Resources.msg12;
                    if (!silent)
                    {
                        MessageBox.Show(usrMsg, this._appName);
                    }
                    return true;
                }
                else
                {
                    usrMsg = MDESyncConfig.Properties.Resources.serviceNotAvailable;
                    if (!silent)
                    {
                        MessageBox.Show(usrMsg, this._appName);
                    }
                    return false;
                }
            }
            catch (Exception ex)
            {
                // Covers timeouts and non-success HTTP status codes from GetResponse as well as
                // service controller errors.
                usrMsg = string.Format(MDESyncConfig.Properties.Resources.serviceNotAvailableWithReason, ex.Message);
                usrMsg = usrMsg.Replace("\\n", Environment.NewLine);
                if (!silent)
                {
                    MessageBox.Show(usrMsg, this._appName);
                }
                return false;
            }
        }

        /// <summary>
        /// Any text that IPAddress.TryParse accepts counts, IPv6 included; null and empty give
        /// false.
        /// </summary>
        private bool IsValidIP(string addr)
        {
            if (string.IsNullOrEmpty(addr))
            {
                return false;
            }
            return IPAddress.TryParse(addr, out _);
        }

        /// <summary>
        /// Returns the first IPv4 address in the order DNS lists the host's addresses, or null when
        /// there is none; DNS errors propagate to the caller.
        /// </summary>
        public IPAddress GetCurrentIPAddress()
        {
            string hostName = Dns.GetHostName();
            IPAddress[] addresses = Dns.GetHostAddresses(Dns.GetHostName());
            for (int i = 0; i < addresses.Length; i++)
            {
                if (addresses[i].AddressFamily == AddressFamily.InterNetwork)
                {
                    return addresses[i];
                }
            }
            return null;
        }

        /// <summary>
        /// Lists the non-system databases on the admin login's server; an empty list is returned
        /// when no admin login is set or when an error occurs, and the error is shown unless silent
        /// is set.
        /// </summary>
        public List<string> GetSqlDatenbankList(bool silent)
        {
            List<string> resultList = new List<string>();
            SqlConnection cnn = null;
            if (this.AdminSqlLogin != null)
            {
                // Connects without a database and with a 3 second timeout, so an unreachable
                // server fails quickly.
                cnn = new SqlConnection(this.AdminSqlLogin.getConnectionStringWithoutDatabase() + "Connect Timeout=3;");
            }
            if (cnn == null)
            {
                return resultList;
            }
            try
            {
                cnn.Open();
                // Create select query
                string strSelectCmd = "SELECT name FROM sys.databases WHERE NOT (name IN ('master', 'tempdb', 'model', 'msdb'))";
                // If the query fails, GetDataTable returns null and reading Rows throws; the catch
                // then shows that error.
                DataTable resultTable = this.GetDataTable(cnn, strSelectCmd, "databases");
                for (int ix = 0; ix < resultTable.Rows.Count; ix++)
                {
                    resultList.Add((string)resultTable.Rows[ix]["name"]);
                }
                cnn.Close();
            }
            catch (Exception ex)
            {
                if (!silent)
                {
                    MessageBox.Show(ex.Message, this._appName);
                }
            }
            return resultList;
        }
        /// <summary>
        /// Reads the list of synced databases from the abaMdeSyncConfig table in the service's
        /// database using the admin login. It returns null when server or database name is empty,
        /// no admin login is set, or anything fails, since the catch discards every error.
        /// </summary>
        public DataTable GetSyncDatenbanken()
        {
            SqlConnection cnn = null;
            DataTable resultTable = null;
            if (string.IsNullOrEmpty(this.ServiceSqlLogin.SqlServerName))
            {
                return null;
            }
            if (string.IsNullOrEmpty(this.ServiceSqlLogin.DatabaseName))
            {
                return null;
            }
            if (this.AdminSqlLogin != null)
            {
                // The server comes from the admin login and the database name from the service
                // login.
                cnn = new SqlConnection(this.AdminSqlLogin.getConnectionStringForDatabase(this.ServiceSqlLogin.DatabaseName) + "Connect Timeout=3;");
            }
            try
            {
                if (cnn != null)
                {
                    cnn.Open();
                    // Create select query
                    string strSelectCmd = "SELECT Alias AS Alias, ServerName AS [SQL-Server], DatenbankName AS Datenbank FROM abaMdeSyncConfig ORDER BY ServerName, DatenbankName";
                    // Columns are Alias, SQL-Server and Datenbank, and the rows are sorted by
                    // server and then by database name; UpdateSyncDatabases reads the Datenbank
                    // column.
                    resultTable = this.GetDataTable(cnn, strSelectCmd, "databases");
                    cnn.Close();
                }
            }
            catch (Exception)
            {
            }
            return resultTable;
        }

        /// <summary>
        /// Fills a new table named after the table argument and returns null if the query fails;
        /// the connection belongs to the caller, which must open it beforehand and close it
        /// afterwards.
        /// </summary>
        private DataTable GetDataTable(SqlConnection cnn, string query, string table)
        {
            DataTable schemaTable = new DataTable(table);
            SqlCommand selectCommand = new SqlCommand(query)
            {
                Connection = cnn
            };
            // With AcceptChangesDuringFill off, the loaded rows keep the Added state instead of
            // Unchanged.
            SqlDataAdapter adapter = new SqlDataAdapter(selectCommand)
            {
                AcceptChangesDuringFill = false
            };
            try
            {
                adapter.Fill(schemaTable);
            }
            catch
            {
                schemaTable = null;
            }
            // Only the command and adapter are disposed here; the connection is left open for the
            // caller.
            selectCommand.Dispose();
            adapter.Dispose();
            return schemaTable;
        }

        /// <summary>
        /// The service name comes from the resources, on the machine named at construction; reading
        /// Status throws if no such service exists there.
        /// </summary>
        public ServiceControllerStatus GetDiensStatus()
        {
            ServiceController sr = new ServiceController(MDESyncConfig.Properties.Resources.ServiceName, _hostName);
            return sr.Status;
        }
        
        /// <summary>
        /// Starts the service only when it is not already running and waits up to 60 seconds; the
        /// result is shown in a message box, not returned.
        /// </summary>
        public void DienstStart()
        {
            try
            {
                ServiceController sr = new ServiceController(MDESyncConfig.Properties.Resources.ServiceName, _hostName);
                if (sr.Status != ServiceControllerStatus.Running)
                {
                    sr.Start();
                    // If the service has not reached Running within 60 seconds, WaitForStatus
                    // throws and the catch shows the start failure message.
                    sr.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(60));

                    System.Windows.Forms.MessageBox.Show(MDESyncConfig.Properties.Resources.serviceStarted, this._appName);
                }

            }
            catch (Exception ex)
            {
                string temp = string.Empty;
                if (ex.InnerException != null)
                {
                    temp = ex.InnerException.Message;
                }
                System.Windows.Forms.MessageBox.Show(string.Format(MDESyncConfig.Properties.Resources.serviceStartFailed, ex.Message, temp).Replace("\\n", Environment.NewLine), this._appName);
            }

        }
        /// <summary>
        /// Stops the service only while it is Running; any other state, such as a pending one, is
        /// left alone without a message.
        /// </summary>
        public void DienstStop()
        {
            try
            {
                ServiceController sr = new ServiceController(MDESyncConfig.Properties.Resources.ServiceName, _hostName);
                if (sr.Status == ServiceControllerStatus.Running)
                {
                    sr.Stop();
                    // The 60 second wait throws on timeout, which is then shown together with any
                    // inner exception message.
                    sr.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(60));
                    System.Windows.Forms.MessageBox.Show(MDESyncConfig.Properties.Resources.serviceStopped, this._appName);
                }

            }
            catch (Exception ex)
            {
                string temp = string.Empty;
                if (ex.InnerException != null)
                {
                    temp = ex.InnerException.Message;
                }
                System.Windows.Forms.MessageBox.Show(ex.Message + Environment.NewLine + temp, this._appName);
            }
        }

        /// <summary>
        /// Sends a GET to the Beleg service URL; a success status returns true, while non-success
        /// codes, timeouts and connection errors come back as exceptions for the caller to handle.
        /// </summary>
        public bool DoWebRequestMdeBelegService()
        {
            HttpWebRequest webRequest = System.Net.WebRequest.Create(GetMdeBelegServiceURL()) as HttpWebRequest;
            // The timeout is in milliseconds, so 10000 gives up after 10 seconds.
            webRequest.Timeout = 10000;
            using (HttpWebResponse responseString = webRequest.GetResponse() as HttpWebResponse)
            {
                return webRequest.HaveResponse;
            }
        }
        public bool DoWebRequestMdeFileService()
        {
            HttpWebRequest webRequest = System.Net.WebRequest.Create(GetMdeFileServiceURL()) as HttpWebRequest;
            webRequest.Timeout = 10000;
            using (HttpWebResponse responseString = webRequest.GetResponse() as HttpWebResponse)
            {
                return webRequest.HaveResponse;
            }
        }
        private string GetMdeBelegServiceURL()
        {
            string myURL = MDESyncConfig.Properties.Resources.syncConfig_BelegServiceUrlTemplate;
            string protokoll = this._isSichereVerbindung ? MDESyncConfig.Properties.Resources.protokoll_https : MDESyncConfig.Properties.Resources.protokoll_http;
            if (this.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseLocalHost)
            {
                myURL = string.Format(myURL, protokoll, "localhost", this.Port);
            }
            else if (this.IPAddress != null)
            {
                myURL = string.Format(myURL, protokoll, this.IPAddress.ToString(), this.Port);
            }
            // In UseIPAddress mode with no address the template comes back with its placeholders
            // still in it, which WebRequest.Create cannot use; ValidateServiceUrl rules out that
            // case before any request.
            return myURL;
        }
        private string GetMdeFileServiceURL()
        {
            string myURL = MDESyncConfig.Properties.Resources.syncConfig_FileServiceUrlTemplate;
            string protokoll = this._isSichereVerbindung ? MDESyncConfig.Properties.Resources.protokoll_https : MDESyncConfig.Properties.Resources.protokoll_http;
            if (this.ServiceIPAdressModus == MdeSyncConst.ServiceIPAdressModi.UseLocalHost)
            {
                myURL = string.Format(myURL, protokoll, "localhost", this.Port);
            }
            else if (this.IPAddress != null)
            {
                myURL = string.Format(myURL, protokoll, this.IPAddress.ToString(), this.Port);
            }
            // Built the same way as the Beleg URL, only from the File service template.
            return myURL;
        }

        /// <summary>
        /// Runs a batch file with the given arguments, collects its output and returns whether the
        /// exit code was 0. A non-zero exit code is shown unless silent; a missing file or a start
        /// failure throws an ApplicationException.
        /// </summary>
        public bool RunBatchFile(string fileName, string param, bool silent)
        {
            try
            {
                if (!File.Exists(fileName))
                {
                    throw new FileNotFoundException($"Datei '{fileName}' nicht vorhanden.");
                }
                Process proc = new Process()
                {
                    StartInfo =
                    {
                        FileName = fileName,
                        RedirectStandardError = true,
                        RedirectStandardOutput = true,
                        UseShellExecute = false,
                        Arguments = param
                    }
                };
                //Start the process 
                proc.Start();
                // Standard output is read asynchronously while standard error is read to the end,
                // so neither pipe can fill up and block the batch before it exits.
                var outTask = proc.StandardOutput.ReadToEndAsync();
                string errorText = proc.StandardError.ReadToEnd();
                string outText = outTask.Result;
                proc.WaitForExit();
                int exitCode = proc.ExitCode;
                proc.Close();
                // silent hides only the exit code message; exceptions are still thrown.
                if (exitCode != 0 && !silent)
                {
                    MessageBox.Show($"Batch beendet. Dateiname: {fileName}{Environment.NewLine}{Environment.NewLine}ExitCode: {exitCode}{Environment.NewLine}{Environment.NewLine}StandardError: {errorText}{Environment.NewLine}{Environment.NewLine}StandardOutput: {outText}", this._appName);
                }
                return exitCode == 0;
            }
            catch (Exception ex)
            {
                string innerMsg = string.Empty;
                if (ex.InnerException != null)
                {
                    innerMsg = ex.InnerException.Message;
                }
                // Every failure, including the missing file, is rethrown with the shared action
                // failed text and the inner message appended.
                throw new ApplicationException(string.Format(MDESyncConfig.Properties.Resources.actionFailed, "Batchprozess", ex.Message + Environment.NewLine + innerMsg).Replace("\\n", Environment.NewLine));
            }
        }
        #endregion

        #region *** Helfer ***
        /// <summary>
        /// Builds the account name for grants and batch files: with the prefix it is
        /// DOMAIN\abaMdeUser on a domain controller and HOST\abaMdeUser otherwise, for example
        /// SRV01\abaMdeUser; without the prefix, or when the name is missing, it is just
        /// abaMdeUser.
        /// </summary>
        public string GetMdeUserName(bool withDomainPrefix)
        {
            // The domain prefix uses USERDOMAIN, not the DNS domain name.
            if (this._isDomainController)
            {
                if (withDomainPrefix && !string.IsNullOrEmpty(this._domainName))
                {
                    return this._domainName + "\\" + "abaMdeUser";
                }
                else
                {
                    return "abaMdeUser";
                }
            }
            else
            {
                if (withDomainPrefix && !string.IsNullOrEmpty(this._hostName))
                {
                    return this._hostName + "\\" + "abaMdeUser";
                }
                else
                {
                    return "abaMdeUser";
                }
            }
        }
        #endregion

    }

}
