/*
 * Registers this device and application in abaMDEGeraete and records each login there. The
 * constructor looks up the row keyed by the configured MachineID and the executing assembly's
 * name, loading Schluessel and DefaultEmpfaenger. When no row is found it calls SaveGeraeteInfo,
 * otherwise SetDataAnmeldung. Each of these runs its statement directly through ExecuteNonQueryCE
 * and then again, wrapped in an IF (NOT) EXISTS guard, through DmlSave.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;


namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Zusammenfassung für MDEGeraete.
    /// </summary>
    public class MDEGeraet
    {
        #region Local variables

        private DBManager _dbManager;
        private IFormatProvider _dateFormat;
        /// <summary>
        /// Gives the application name used as part of the row key and the four-part version written
        /// to AppVersion.
        /// </summary>
        private System.Reflection.AssemblyName _assemblyName;
        
        #endregion

        #region Properties

        /// <summary>
        /// Both stay empty unless an existing row is found; NULL columns in that row also leave
        /// them empty.
        /// </summary>
        public string Schluessel = string.Empty;
        public string DefaultEmpfaenger = string.Empty;

        #endregion

        #region Konstruktor

        public MDEGeraet(DBManager dbManager)
        {
            bool insert = false;
            this._dbManager = dbManager;
            this._dateFormat = new System.Globalization.CultureInfo("en-US", true);

            this._assemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName();

            #region Gerätedaten suchen und Schlüssel ermitteln

            // The key is MachineID plus AppName, so each application on a device has its own row.
            string sSql = "SELECT Schluessel, DefaultEmpfaenger FROM abaMDEGeraete" +
                    " WHERE MachineID = " + Tools.Str2Sql(_dbManager.Konfiguration.MachineID) +
                    " AND AppName = " + Tools.Str2Sql(_assemblyName.Name) + ";";
            try
            {
                using (SqlCeDataReader reader = _dbManager.ExecuteReader(sSql))
                {
                    // Only the first matching row is read; no row means the device is new and is
                    // inserted.
                    if (reader.Read())
                    {
                        Schluessel = reader.IsDBNull(0) ? "" : reader.GetString(0);

                        DefaultEmpfaenger = reader.IsDBNull(1) ? "" : reader.GetString(1);
                    }
                    else
                    {
                        insert = true;
                    }
                    if (!reader.IsClosed) reader.Close();
                }
            }
            catch (Exception ex)
            {
                // After an exception insert is still false, so the constructor falls through to
                // SetDataAnmeldung. That UPDATE affects zero rows if the row does not exist.
                Log.Save("MDEGeraet.MDEGeraet -" + ex.Message + "\n " + ex.StackTrace);
            }
            #endregion

            if (insert)
            {
                this.SaveGeraeteInfo();
            }
            else
            {
                this.SetDataAnmeldung();
            }
        }

        #endregion

        #region Save Geräteinfo

        /// <summary>
        /// Inserts the device row with app name, version, editor, subscriber, host IP, the current
        /// server time and a new RowGuid.
        /// </summary>
        public void SaveGeraeteInfo()
        {
            
            string appName = this._assemblyName.Name;
            string appVersion = this._assemblyName.Version.Major.ToString() + "." + this._assemblyName.Version.Minor.ToString() + "." + this._assemblyName.Version.Build.ToString() + "." + this._assemblyName.Version.Revision.ToString();
                                           
            StringBuilder sb = new StringBuilder("INSERT INTO abaMDEGeraete");
            sb.Append(" (MachineID,AppName,AppVersion,Bearbeiter,Abonnement,DatumLetzteAnmeldung,IpAddress,RowGuid)");
            sb.Append(" VALUES (");
            sb.Append(Tools.Str2Sql(this._dbManager.Konfiguration.MachineID));
            sb.Append("," + Tools.Str2Sql(appName, true));
            sb.Append("," + Tools.Str2Sql(appVersion, true));
            sb.Append("," + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser, true));
            sb.Append("," + Tools.Str2Sql(this._dbManager.Konfiguration.Subscriber));
            // GETDATE() and NEWID() are evaluated by the database at execution time, so the direct
            // insert and the guarded copy each get their own timestamp and GUID.
            sb.Append(",GETDATE()");
            sb.Append("," + Tools.Str2Sql(Konfigurator.HostIP()));
            sb.Append(",NEWID()");
            sb.Append(")");

            Tools.SystemIdleTimerReset();
            this._dbManager.ExecuteNonQueryCE(sb.ToString());
            Tools.SystemIdleTimerReset();

            // The guarded copy inserts only when no row with this MachineID and AppName exists
            // where it runs, so executing it again cannot add a duplicate row.
            StringBuilder sbIf = new StringBuilder();
            sbIf.Append("IF NOT EXISTS(SELECT MachineID FROM abaMDEGeraete");
            sbIf.Append(" WHERE MachineID = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID));
            sbIf.Append(" AND AppName = " + Tools.Str2Sql(appName, true));
            sbIf.Append(" )");
            sbIf.Append(" BEGIN ");
            sbIf.Append(" " + sb.ToString());
            sbIf.Append(" END ");
            this._dbManager.DmlSave(sbIf.ToString());
        }
        #endregion

        #region SetDataAnmeldung

        /// <summary>
        /// Updates version, editor, subscriber, login time and IP address on the matching row;
        /// MachineID, AppName and RowGuid are left untouched.
        /// </summary>
        public void SetDataAnmeldung()
        {
            StringBuilder sb = new StringBuilder();
            string appName = this._assemblyName.Name;
            string appVersion = this._assemblyName.Version.Major.ToString() + "." + this._assemblyName.Version.Minor.ToString() + "." + this._assemblyName.Version.Build.ToString() + "." + this._assemblyName.Version.Revision.ToString();

            sb.Append("UPDATE abaMDEGeraete");
            sb.Append(" SET");
            sb.Append(" AppVersion = " + Tools.Str2Sql(appVersion, true) + ", ");
            sb.Append(" Bearbeiter = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser, true) + ",");
            sb.Append(" Abonnement = " + Tools.Str2Sql(this._dbManager.Konfiguration.Subscriber) + ",");
            sb.Append(" DatumLetzteAnmeldung = GETDATE(),");
            sb.Append(" IpAddress = " + Tools.Str2Sql(Konfigurator.HostIP()));
            sb.Append(" WHERE MachineID = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID));
            sb.Append(" AND Appname = " + Tools.Str2Sql(appName));

            Tools.SystemIdleTimerReset();
            this._dbManager.ExecuteNonQueryCE(sb.ToString());
            Tools.SystemIdleTimerReset();

            // The IF EXISTS guard makes the wrapped UPDATE run only where the row is present.
            StringBuilder sbIf = new StringBuilder();
            sbIf.Append("IF EXISTS(SELECT MachineID FROM abaMDEGeraete");
            sbIf.Append(" WHERE MachineID = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID));
            sbIf.Append(" AND AppName = " + Tools.Str2Sql(appName, true));
            sbIf.Append(" )");
            sbIf.Append(" BEGIN ");
            sbIf.Append(" " + sb.ToString());
            sbIf.Append(" END ");
            this._dbManager.DmlSave(sbIf.ToString());

        }
        #endregion
    }
}
