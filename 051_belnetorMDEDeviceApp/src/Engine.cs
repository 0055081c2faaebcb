/*
 * Reads users, clients and the current fiscal year for the device app, and runs the "Daten senden"
 * upload over a RAS dial-up connection. The constructor takes the configuration from the given
 * DBManager, and every method reads its connection and client settings from there. The network
 * methods share the connection name and the AutoNetworkConnection flag: when the flag is off,
 * opening and closing do nothing and opening reports success. DatenSenden calls them in a fixed
 * order around the upload: close any open connection, dial, validate, send, rebuild the local
 * database, then close again.
 */
#region Using

using belnetor.MDE.Interface;
using belnetor.MDE.Shared;
using Microsoft.WindowsCE.Forms;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;

#endregion Using

namespace belnetor.MDE.Device.App
{
    public class Engine
    {
        internal DBManager _dbManager;
        internal Konfigurator _konfigurator;
        /// <summary>
        /// Only ever set to Open, and only when OpenNetworkConnection finds the connection already
        /// open.
        /// </summary>
        internal RAS.RASCONNECTIONSTATE _networkConnectionState;
        internal FormsManager _formManager;
        internal MDEGeraet _mdeGeraet;
        internal Belegarten _belegarten;
        /// <summary>
        /// Created on first use in DatenSenden and reused afterwards.
        /// </summary>
        internal Tools _tools;

        /// <summary>
        /// dbManager must not be null, because its Konfiguration is read right away.
        /// </summary>
        public Engine(DBManager dbManager)
        {
            _dbManager = dbManager;
            _konfigurator = dbManager.Konfiguration;
        }

        #region Benutzer

        /// <summary>
        /// Maps each user name to its password; a query that returns no table gives an empty map.
        /// </summary>
        public Hashtable GetBenutzers()
        {
            Hashtable result = new Hashtable();

            string strSql = "SELECT UserName, Password FROM abaMdeUser ORDER BY UserName";
            DataTable dt = _dbManager.getDataTableFromCE(strSql, "abaMdeUser");
            if (dt == null) return result;

            string benutzer = "";
            string password = "";
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // A null name or password becomes an empty string.
                benutzer = dt.Rows[i].IsNull("UserName") ? string.Empty : (string)dt.Rows[i]["UserName"];
                password = dt.Rows[i].IsNull("Password") ? string.Empty : (string)dt.Rows[i]["Password"];

                // Hashtable.Add throws on a repeated key, so two rows with the same name, or two
                // null names that both become "", would raise an ArgumentException.
                result.Add(benutzer, password);
            }

            dt.Dispose();
            return result;
        }

        public List<string> GetBenutzersList()
        {
            List<string> result = new List<string>();

            string strSql = "SELECT UserName FROM abaMdeUser ORDER BY UserName";
            DataTable dt = _dbManager.getDataTableFromCE(strSql, "abaMdeUser");
            if (dt == null) return result;

            string benutzer = "";
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                benutzer = dt.Rows[i].IsNull("UserName") ? string.Empty : (string)dt.Rows[i]["UserName"];

                // Repeated names are dropped, and all null names collapse into one empty entry.
                if (!result.Contains(benutzer))
                    result.Add(benutzer);
            }

            dt.Dispose();
            return result;
        }

        public List<short> GetMandantenList()
        {
            List<short> result = new List<short>();

            // Only rows with Eigenschaft = 1 and Jahr = 0 are listed, in ascending order.
            string strSql = "SELECT Mandant FROM KHKMandanten WHERE Eigenschaft = 1 AND Jahr = 0 ORDER BY Mandant";
            DataTable dt = _dbManager.getDataTableFromCE(strSql, "KHKMandanten");
            if (dt == null) return result;

            short mandant;
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // The unboxing cast needs the column to hold an Int16; a DBNull or any other type
                // throws InvalidCastException.
                mandant = (short)dt.Rows[i]["Mandant"];

                if (!result.Contains(mandant))
                    result.Add(mandant);
            }

            dt.Dispose();
            return result;
        }

        /// <summary>
        /// Calls the stored procedure with the configured Mandant as a SmallInt parameter and
        /// returns the first column of the first row. It returns 0 when there is no DataSet, no
        /// table or no row.
        /// </summary>
        public short GetAktuelleGeschaeftsjahr()
        {
            List<SqlParameter> pars = new List<SqlParameter>();
            SqlParameter p = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            p.Value = _konfigurator.Settings.Mandant;
            pars.Add(p);

            DataSet ds = _dbManager.ExecuteProcedure("abaMDEsp_GetAktuelleGeschaeftsjahr", pars);
            if (ds == null)
                return 0;

            if (ds.Tables.Count == 0)
                return 0;

            short result = 0;
            if (ds.Tables[0].Rows.Count > 0)
                result = (short)ds.Tables[0].Rows[0][0];

            return result;
        }

        #endregion Benutzer

        #region Internet

        /// <summary>
        /// Any exception while querying the state counts as "not open".
        /// </summary>
        public bool IsNetworkConnectionOpen()
        {
            bool ret = false;

            try
            {
                RAS.RASCONNECTIONSTATE status = RAS.ConnectionState(_konfigurator.NetworkConnection.NetworkName);

                if (status == RAS.RASCONNECTIONSTATE.Open)
                    ret = true;
            }
            catch (Exception) { }

            return ret;
        }

        public bool OpenNetworkConnection()
        {
            bool returnVal = true;
            // With auto-connection off the caller goes on with the existing network and nothing is
            // dialed.
            if (!_konfigurator.NetworkConnection.AutoNetworkConnection)
                return returnVal;

            try
            {
                RAS.RASCONNECTIONSTATE status = RAS.ConnectionState(_konfigurator.NetworkConnection.NetworkName);
                // Already open: returns true without dialing again.
                if (status == RAS.RASCONNECTIONSTATE.Open)
                {
                    _networkConnectionState = RAS.RASCONNECTIONSTATE.Open;
                    return returnVal;
                }

                // The wait cursor is shown only while the blocking dial runs; both the success
                // path and the catch reset it.
                Cursor.Current = Cursors.WaitCursor;
                IntPtr rl = new IntPtr();
                uint rls = RAS.RasDial(_konfigurator.NetworkConnection.NetworkName, "", "", "", out rl);
                Cursor.Current = Cursors.Default;

                // A non-zero RasDial result means failure; the named connection is closed before
                // false is returned.
                if (rls != 0)
                {
                    returnVal = false;
                    CloseNetworkConnection();
                }
            }
            catch (Exception ex)
            {
                returnVal = false;
                Cursor.Current = Cursors.Default;
                // The exception is shown to the user and the method returns false.
                MessageBox.Show(ex.Message, "MDE Belege");
            }
            return returnVal;
        }

        public void CloseNetworkConnection()
        {
            // Like OpenNetworkConnection, this does nothing when auto-connection is off.
            if (!_konfigurator.NetworkConnection.AutoNetworkConnection)
                return;

            try
            {
                Cursor.Current = Cursors.WaitCursor;
                RAS.CloseConnection(_konfigurator.NetworkConnection.NetworkName);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                MessageBox.Show(ex.Message, "MDE Belege");
            }
        }

        /// <summary>Sends the signatures; errors are dropped (see DatenSenden).</summary>
        internal void SendUnterschriften()
        {
            // Errors while sending signatures do not abort DatenSenden, so the database rebuild
            // that follows still runs.
            try
            {
                this._dbManager.SendUnterschriften();
            }
            catch (Exception ex)
            {
                string errorText = ex.Message.ToString();
                errorText = errorText + "\nHashCode-" + ex.GetHashCode().ToString() + "\n";
                errorText = Tools.ChangeKHKSeparotorSymbol(errorText);
                errorText = errorText.Replace("{0}", "");
            }
        }

        /// <summary>"Daten senden" of the main menu and the login screen.</summary>
        internal void DatenSenden(short mandantId)
        {
            // An open connection is closed first, so the dial below always starts from a closed
            // state.
            if (_konfigurator.NetworkConnection.AutoNetworkConnection == true)
            {
                if (IsNetworkConnectionOpen())
                {
                    CloseNetworkConnection();
                }
            }

            // The upload only runs if dialing succeeded or auto-connection is off.
            if (OpenNetworkConnection() == false)
            {
                return;
            }

            try
            {
                if (this._dbManager != null)
                {
                    // A failed version check returns from inside the try, so the
                    // CloseNetworkConnection at the end is not reached on this path.
                    bool ok2Upload = this._dbManager.ValidateSyncVersion();
                    if (! ok2Upload)
                    {
                        return;
                    }
                    
                    // SQL goes out first, then the signatures, then the local CE database is
                    // rebuilt. An exception in SendSql jumps to the catch, so the signatures and
                    // the rebuild are skipped.
                    this._dbManager.SendSql();
                    SendUnterschriften();
                    // Handles pending window messages before the rebuild so the UI can redraw.
                    Application.DoEvents();
                    this._dbManager.SyncWcfGenerateSqlCEDB();
                }

                if (_konfigurator.ReplRequest.Data.DateZeit == true)
                {
                    if (_tools == null)
                    {
                        // The first mandantId passed in is kept; later calls reuse this Tools
                        // instance even if they pass a different id.
                        _tools = new Tools(_dbManager, mandantId);
                    }

                    _tools.SetPublischerDateTime();
                }
            }
            catch (Exception ex)
            {
                // Any exception from the sequence is shown, and execution then falls through to
                // the closing call.
                string errorText = ex.Message.ToString();
                MessageBox.Show(errorText);
            }

            // Verbindung wird beim Download geöffnet, daher hier jetzt schliessen
            // WICHTIG!!! Timing beachten. Erneutes Öffnens der Verindung erzeugt Problme mit dem Web-Server.

            CloseNetworkConnection();
        }

        #endregion Internet
    }
}
