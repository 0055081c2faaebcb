/*
 * Loads the active checks flagged for the handheld from the local table abaMdePruefungen into a
 * hashtable keyed by PruefID, once at construction, and serves them by ID through Pruefung. NULL
 * columns become 0, an empty string or false, and each loaded entry is marked Exist so it can be
 * told apart from an empty default. A missing DBManager or a failed read shows a message and calls
 * Application.Exit.
 */
using System;
using System.Collections;
using belnetor.MDE.Shared;

using System.Data.SqlClient;
using System.Data.SqlServerCe;

namespace belnetor.MDE.Device.App
{
    // pruefen,ob abaMdePruefungen.PruefungAufMdeGeraet eingeschaltet


    /// <summary>
    /// Klasse für die Behandlung der Prüfungen zum Click-Event von abaMdePruefungen.PruefungAufMdeGeraet 
    /// </summary>
    public class Pruefungen
    {
        #region Felder

        private DBManager _dbManager;
        private Tools _tools;
        #endregion

        #region Membervariablen

        /// <summary>
        /// Filled only by readPruefungen at construction; the entries are not reloaded later.
        /// </summary>
        private Hashtable _htPruefungen = new Hashtable();
        #endregion

        #region Dateneigenschaften

        public Pruefungen(DBManager dbManager, Tools tools)
        {
            _dbManager = dbManager;
            _tools = tools;

            if (_dbManager == null)
            {
                System.Windows.Forms.MessageBox.Show("Database Manager ist nicht inizialisirt! \nProgramm wird beendet.", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1);
                System.Windows.Forms.Application.Exit();
            }
            this.readPruefungen();
        }

        /// <param name="PruefID"></param>
        /// <returns></returns>
        public Structurs.Pruefungen Pruefung(int PruefID)
        {
            // Any exception from the lookup or the cast yields a newly constructed entry, whose
            // Exist this code does not set.
            Structurs.Pruefungen pre;

            try
            {
                pre = (Structurs.Pruefungen)_htPruefungen[PruefID];
            }
            catch
            {
                pre = new Structurs.Pruefungen();
            }
            return pre;
        }
        #endregion

        #region Funktionen

        private void readPruefungen()
        {

            // Selects only rows whose Aktiv and PruefungAufMdeGeraet columns both equal -1, so
            // inactive checks and checks not meant for the device never enter the table.
            string selCMD =
                "SELECT PruefID,PruefBezeichnung,AnzeigeIndex,BelegKennzeichen,IstEinkauf,IstVerkauf,IstWarnung,MeldungsText,Aktiv,PruefungAufMdeGeraet " +
                "FROM abaMdePruefungen " +
                "WHERE " +
                "(Aktiv = -1) AND " +
                "(PruefungAufMdeGeraet = -1)";

            try
            {
                // Reads from the local CE store through the DBManager, and the using block
                // disposes the reader.
                using (SqlCeDataReader dataReader = _dbManager.ExecuteReader(selCMD))
                {
                    while (dataReader.Read())
                    {
                        Structurs.Pruefungen P = new Structurs.Pruefungen();
                        // Short columns go through Tools.KHKBooleanToBool; a NULL in any column
                        // becomes 0, "" or false instead of throwing on the cast.
                        P.PruefID = (System.DBNull.Value == dataReader["PruefID"]) ? (0) : ((int)dataReader["PruefID"]);
                        P.PruefBezeichnung = (System.DBNull.Value == dataReader["PruefBezeichnung"]) ? ("") : ((string)dataReader["PruefBezeichnung"]);
                        P.AnzeigeIndex = (System.DBNull.Value == dataReader["AnzeigeIndex"]) ? (0) : ((int)dataReader["AnzeigeIndex"]);
                        P.BelegKennzeichen = (System.DBNull.Value == dataReader["BelegKennzeichen"]) ? ("") : ((string)dataReader["BelegKennzeichen"]);
                        P.IstEinkauf = (System.DBNull.Value == dataReader["IstEinkauf"]) ? (false) : Tools.KHKBooleanToBool((short)dataReader["IstEinkauf"]);
                        P.IstVerkauf = (System.DBNull.Value == dataReader["IstVerkauf"]) ? (false) : Tools.KHKBooleanToBool((short)dataReader["IstVerkauf"]);
                        P.IstWarnung = (System.DBNull.Value == dataReader["IstWarnung"]) ? (false) : Tools.KHKBooleanToBool((short)dataReader["IstWarnung"]);
                        P.MeldungText = (System.DBNull.Value == dataReader["MeldungsText"]) ? ("") : ((string)dataReader["MeldungsText"]);
                        P.Aktiv = (System.DBNull.Value == dataReader["Aktiv"]) ? (false) : Tools.KHKBooleanToBool((short)dataReader["Aktiv"]);
                        P.PruefungAufMdeGeraet = (System.DBNull.Value == dataReader["PruefungAufMdeGeraet"]) ? (false) : Tools.KHKBooleanToBool((short)dataReader["PruefungAufMdeGeraet"]);

                        P.Exist = true;

                        // A repeated PruefID, including two NULL IDs that both map to 0, makes
                        // Hashtable.Add throw, which is handled by the catch below.
                        _htPruefungen.Add(P.PruefID, P);
                    }

                    if (!dataReader.IsClosed)
                    {
                        dataReader.Close();
                    }
                }
            }
            catch (Exception e)
            {
                // Shows the table name with the exception text, then ends the application.
                Messages.ZeigeMeldung(5031, "abaMdePruefungen \n" + e.Message);
                System.Windows.Forms.Application.Exit();
            }
        }
        #endregion
    }
}
