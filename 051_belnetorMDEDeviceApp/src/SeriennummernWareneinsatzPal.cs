/*
 * Holds one serial-number record for a goods usage and writes it to the local SQL Server CE table
 * abaSeriennummernWareneinsatzPal. Mandant and the DBManager come from the constructor. The other
 * fields come from InitSeriennummernWareneinsatzPal, which must run before Save, or Save returns
 * false. Save builds a literal INSERT in which the database supplies the date and RowGuid, and
 * runs it either in the caller's transaction or in one it opens and commits itself.
 */
using System;
using System.Text;
using System.Data.SqlServerCe;

namespace belnetor.MDE.Device.App
{
    public class SeriennummernWareneinsatzPal
    {
        public short Mandant;
        public string MachineID;
        public int WareneinsatzID;
        public long Versandeinheit;
        public short Belegjahr;
        public bool IsInitialize;

        private System.IFormatProvider _dateFormat;
        private DBManager _dbManager;

        public SeriennummernWareneinsatzPal(short mandant, DBManager dbManager)
        {
            _dateFormat = new System.Globalization.CultureInfo("en-US", true);
            _dbManager = dbManager;
            Mandant = mandant;
        }

        public void InitSeriennummernWareneinsatzPal(string MachineID, int WareneinsatzID, long Versandeinheit, short Belegjahr)
        {
            this.MachineID = MachineID;
            this.WareneinsatzID = WareneinsatzID;
            this.Versandeinheit = Versandeinheit;
            this.Belegjahr = Belegjahr;
            // Save checks this flag and writes nothing while it is false.
            IsInitialize = true;

        }

        public bool Save(SqlCeTransaction t)
        {
            int Result = 0;
            bool Commit = false;

            SqlCeConnection conn = _dbManager.LokaleVerbindung;

            if (!IsInitialize)
            {
                return false;
            }
            // Without a caller transaction, Save opens one on the local connection and commits and
            // disposes of it itself; a transaction passed in is left for the caller to commit.
            if (t == null)
            {
                Commit = true;
                t = conn.BeginTransaction();
            }

            System.Text.StringBuilder sb = new StringBuilder("INSERT INTO abaSeriennummernWareneinsatzPal ");
            sb.Append("(Mandant,MachineID,WareneinsatzID,Versandeinheit,Belegjahr,Datum,RowGuid)");
            sb.Append(" VALUES (");
            sb.Append(this.Mandant.ToString());
            // MachineID is the only text value and goes through Tools.Str2Sql; the numbers are
            // inserted with ToString.
            sb.Append("," + Tools.Str2Sql(MachineID));
            sb.Append("," + WareneinsatzID.ToString());
            sb.Append("," + Versandeinheit.ToString());
            sb.Append("," + Belegjahr.ToString());
            sb.Append(",GETDATE()");
            sb.Append(",NEWID()");
            sb.Append(")");
            

            // When TrackingContext equals the value from GetTransactionErrorNummer, the statement
            // is only logged and not executed.
            if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
            {
                Result = _dbManager.ExecuteNonQuery(sb.ToString(), t);
                // A result of -1 is logged and added to Beleg.BelegErrors, yet Save still returns
                // true, so BelegErrors is where such a failure shows up.
                if (Result == -1)
                {
                    Log.AddLine("--SeriennummernWareneinsatzPal.Save - Error");
                    Beleg.BelegErrors.Add("SeriennummernWareneinsatzPal.Save");
                }

            }
            else
            {
                Log.AddLine(sb.ToString());
            }
            if (Commit)
            {
                t.Commit();
                t.Dispose();
            }

            return true;
        }
        
    }
}
