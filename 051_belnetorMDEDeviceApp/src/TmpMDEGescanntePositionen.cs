/*
 * Holds one scanned position, keyed by Mandant, MachineID, MdeBelID and MdeBelPosID. Alongside the
 * key it keeps the article, base quantity, LagerPlatzId and the SollBeleg key it refers to, and it
 * writes the row to abaTmpMDEGescanntePositionen or removes it. Init fills the fields, and Save
 * and Delete build their SQL from them, so Init, or setting the fields directly, must come first.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Linq;

namespace belnetor.MDE.Device.App
{
    public class TmpMDEGescanntePositionen
    {
        public short Mandant;
        public string MachineID = string.Empty;
        public long MdeBelID;
        public int MdeBelPosID;
        public string Artikelnummer = string.Empty;
        public decimal MengeBasis;
        public int LagerPlatzId;
        public string SollBelegMachineId = string.Empty;
        public long SollBelegMdeBelId;
        public int SollBelegMdeBelPosId;

        private DBManager _dbManager;
        private bool IsInitialize;

        /// <summary>
        /// Only Mandant is set here; the other key fields keep their initial values until Init.
        /// </summary>
        public TmpMDEGescanntePositionen(short mandant, DBManager dbManager)
        {
            _dbManager = dbManager;
            this.Mandant = mandant;
        }

        /// <summary>
        /// Copies the values exactly as given, without any checks.
        /// </summary>
        public void Init(string machineID, long mdeBelID, int mdeBelPosID, string artikelnummer, decimal mengeBasis, int lagerPlatzId, string sollBelegMachineId, long sollBelegMdeBelId, int sollBelegMdeBelPosId)
        {

            MachineID = machineID;
            MdeBelID = mdeBelID;
            MdeBelPosID = mdeBelPosID;
            Artikelnummer = artikelnummer;
            MengeBasis = mengeBasis;
            LagerPlatzId = lagerPlatzId;
            SollBelegMachineId = sollBelegMachineId;
            SollBelegMdeBelId = sollBelegMdeBelId;
            SollBelegMdeBelPosId = sollBelegMdeBelPosId;
        }
        /// <summary>
        /// Upserts in one statement: it inserts if no row has this key and otherwise updates the
        /// row that does. Calling Save twice for the same key therefore leaves one row holding the
        /// latest values. It returns what ExecuteNonQueryPublisher returns, and unlike Delete it
        /// does not catch exceptions.
        /// </summary>
        public int Save()
        {
            int result = 0;
            System.Text.StringBuilder sql = new System.Text.StringBuilder("IF NOT EXISTS(SELECT Mandant FROM abaTmpMDEGescanntePositionen WHERE");

            sql.Append(" Mandant        = " + this.Mandant.ToString());
            // String values pass through Tools.Str2Sql, while numbers are appended with ToString.
            sql.Append(" AND MachineID  = " + Tools.Str2Sql(MachineID));
            sql.Append(" AND MdeBelID   = " + MdeBelID.ToString());
            sql.Append(" AND MdeBelPosID= " + MdeBelPosID.ToString());
            sql.Append(" )");
            sql.Append(" BEGIN");
            // insert die neue Gescannte Menge
            sql.Append(" INSERT INTO abaTmpMDEGescanntePositionen");
            sql.Append("(Mandant,MachineID,MdeBelID,MdeBelPosID,Artikelnummer,MengeBasis,LagerPlatzId,SollBelegMachineId");
            sql.Append(",SollBelegMdeBelId,SollBelegMdeBelPosId");
            sql.Append(" )VALUES( ");
            sql.Append(Mandant.ToString());
            sql.Append("," + Tools.Str2Sql(MachineID));
            sql.Append("," + MdeBelID.ToString());
            sql.Append("," + MdeBelPosID.ToString());
            sql.Append("," + Tools.Str2Sql(Artikelnummer));
            // The quantity's ToString text goes through Tools.Decimal2SqlString before it is
            // placed in the statement.
            sql.Append("," + Tools.Decimal2SqlString(MengeBasis.ToString()));
            sql.Append("," + LagerPlatzId.ToString());
            sql.Append("," + Tools.Str2Sql(SollBelegMachineId));
            sql.Append("," + SollBelegMdeBelId.ToString());
            sql.Append("," + SollBelegMdeBelPosId.ToString());
            sql.Append(")");
            sql.Append(" END");
            sql.Append(" ELSE");
            sql.Append(" BEGIN");

            // update die neue Gescannte Menge

            sql.Append(" UPDATE abaTmpMDEGescanntePositionen SET ");
            // The key columns are set to the same values the WHERE clause matches, so the update
            // never changes a row's key.
            sql.Append(" Mandant        = " + Mandant.ToString());
            sql.Append(",MachineID      = " + Tools.Str2Sql(MachineID));
            sql.Append(",MdeBelID       = " + MdeBelID.ToString());
            sql.Append(",MdeBelPosID    = " + MdeBelPosID.ToString());
            sql.Append(",Artikelnummer  = " + Tools.Str2Sql(Artikelnummer));
            sql.Append(",MengeBasis     = " + Tools.Decimal2SqlString(MengeBasis.ToString()));
            sql.Append(",LagerPlatzId   = " + LagerPlatzId.ToString());
            sql.Append(",SollBelegMachineId     = " + Tools.Str2Sql(SollBelegMachineId));
            sql.Append(",SollBelegMdeBelId      = " + SollBelegMdeBelId.ToString());
            sql.Append(",SollBelegMdeBelPosId   = " + SollBelegMdeBelPosId.ToString());
            sql.Append(" WHERE Mandant      = " + Mandant.ToString());
            sql.Append(" AND MachineID      = " + Tools.Str2Sql(MachineID));
            sql.Append(" AND MdeBelID       = " + MdeBelID.ToString());
            sql.Append(" AND MdeBelPosID    = " + MdeBelPosID.ToString());

            sql.Append(" END");

            result = _dbManager.ExecuteNonQueryPublisher(sql.ToString());
            return result;
        }
        /// <summary>
        /// Deletes the row with this key and returns the count from ExecuteNonQueryPublisher. If
        /// the call throws, it logs the statement and error message and returns -1.
        /// </summary>
        public int Delete()
        {
            int result = 0;
            string sql = "DELETE FROM abaTmpMDEGescanntePositionen WHERE Mandant      = " + Mandant.ToString() + " AND MachineID      = " + Tools.Str2Sql(MachineID) + " AND MdeBelID       = " + MdeBelID.ToString() + " AND MdeBelPosID    = " + MdeBelPosID.ToString();

            try
            {
                result = _dbManager.ExecuteNonQueryPublisher(sql.ToString());
            }
            catch (Exception ex)
            {

                Log.AddLine(sql + "\n\t" + ex.Message);
                result = -1;
            }
            return result;
        }

    }
}
