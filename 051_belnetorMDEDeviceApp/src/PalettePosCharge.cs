/*
 * Represents one batch line of a pallet position, keyed by Mandant, Versandeinheit, BelegJahr,
 * StID and Charge, together with a quantity. An object is filled from a PalettePos, from explicit
 * values or from a DataRow. It is then checked with Validate and written with Save inside a
 * caller's SqlCeTransaction.
 */
using System;
using System.Linq;
using System.Text;
using System.Data.SqlServerCe;
using System.Data;

namespace belnetor.MDE.Device.App
{
    public class PalettePosCharge
    {
        public short Mandant;
        public long Versandeinheit;
        public short BelegJahr;
        public int StID;
        public string Charge = string.Empty;
        public DateTime Verfallsdatum = new DateTime();
        public decimal Menge;
        public bool IsInitialize;

        private DBManager _dbManager;
        private Tools _tools;

        /// <summary>
        /// Copies the position keys. Verfallsdatum stays at its default, and the object counts as
        /// initialized right away.
        /// </summary>
        public PalettePosCharge(DBManager dbManager, Tools oTools, PalettePos palettePos, string charge, decimal menge)
        {
            _dbManager = dbManager;
            _tools = oTools;
            Mandant = palettePos.Mandant;
            Versandeinheit = palettePos.Versandeinheit;
            BelegJahr = palettePos.BelegJahr;
            StID = palettePos.StID;
            Charge = charge;
            Menge = menge;
            IsInitialize = true;
        }

        /// <summary>
        /// Leaves IsInitialize false, so Validate fails and Save does nothing until an
        /// InitPalettePosCharge overload runs.
        /// </summary>
        public PalettePosCharge(DBManager dbManager, Tools oTools, short mandant, short belegjahr)
        {
            _dbManager = dbManager;
            _tools = oTools;
            Mandant = mandant;
            BelegJahr = belegjahr;
        }

        public void InitPalettePosCharge(Int64 versandeinheit, Int16 belegJahr, int stID, string charge, DateTime verfallsdatum, decimal menge)
        {
            Versandeinheit = versandeinheit;
            BelegJahr = belegJahr;
            StID = stID;
            Charge = charge;
            Verfallsdatum = verfallsdatum;
            Menge = menge;
            IsInitialize = true;
        }

        /// <summary>
        /// Versandeinheit, StID and BelegJahr are unboxed directly and must be exactly Int64, Int32
        /// and Int16. Charge is trimmed, and a null Menge becomes 0.
        /// </summary>
        public void InitPalettePosCharge(DataRow drPalettePosCH)
        {
            if (drPalettePosCH == null)
                return;

            try
            {

                Int64 versandeinheit = (Int64)drPalettePosCH["Versandeinheit"];
                Int32 stID = (Int32)drPalettePosCH["StID"];
                Int16 belegJahr = (Int16)drPalettePosCH["BelegJahr"];

                string charge = drPalettePosCH.IsNull("Charge") ? (string)"" : drPalettePosCH["Charge"].ToString().Trim();
                Decimal menge = drPalettePosCH.IsNull("Menge") ? 0 : (Decimal)drPalettePosCH["Menge"];
                
                //16.06.2021: Verfallsdatum
                DateTime VFdatum = new DateTime();
                // Verfallsdatum is read only when the table has that column; otherwise it stays at
                // DateTime's default value.
                if (drPalettePosCH.Table.Columns.Contains("Verfallsdatum")) {
                    VFdatum =  drPalettePosCH.IsNull("Verfallsdatum") ? new DateTime(0) : (DateTime)drPalettePosCH["Verfallsdatum"];
                }

                InitPalettePosCharge(versandeinheit, belegJahr, stID, charge, VFdatum, menge);

            }
            catch (Exception e)
            {
                // Unlike the palette classes, every exception is wrapped here, without checking
                // for an inner exception first.
                string sMessage = Messages.MeldungString(5024);
                sMessage = String.Format(sMessage, "abaPalettenPosChargen");
                sMessage += "\nFunktion \n'InitPalettePosCharge' - " + e.Message;
                sMessage = Tools.ChangeKHKSeparotorSymbol(sMessage);
                throw new Exception(sMessage, new Exception(sMessage));
            }
        }


        /// <summary>
        /// An uninitialized object fails at once with message 5169. An empty Charge adds a marker
        /// line and fails. A null Charge is not equal to string.Empty, so it passes this check.
        /// </summary>
        public Boolean Validate(out string Meldungstring)
        {
            Boolean isOK = true;
            Meldungstring = string.Empty;

            if (!IsInitialize)
            {
                Meldungstring = Messages.MeldungString(5169) + "\n";
                return false;
            }

            if (Charge == string.Empty)
            {
                Meldungstring += Strings.String("*", 66).String + "\n";
                isOK = false;
            }

            return isOK;
        }

        public void Save(SqlCeTransaction t)
        {
            int DSNr = 0;
            StringBuilder sqlCommand = new StringBuilder();
            
            // An uninitialized object writes nothing and logs nothing.
            if (!IsInitialize)
                return;

            sqlCommand.Append("INSERT INTO abaPalettenPosChargen");
            // Verfallsdatum is not among the inserted columns.
            sqlCommand.Append("(Mandant,Versandeinheit,Belegjahr,StID,Charge,Menge)");
            sqlCommand.Append(" VALUES (");
            sqlCommand.Append(Mandant);
            sqlCommand.Append("," + Versandeinheit.ToString());
            sqlCommand.Append("," + BelegJahr.ToString());
            sqlCommand.Append("," + StID.ToString());
            sqlCommand.Append("," + Tools.Str2Sql(Charge));
            sqlCommand.Append("," + Tools.Decimal2SqlString(Menge.ToString()) + ")");
            String SQLCommand = String.Empty;

            // Online, the insert is wrapped in IF NOT EXISTS on the full key, so an existing row
            // with the same key is skipped instead of inserted again. Offline, a plain INSERT is
            // used.
            if (_dbManager.Konfiguration.Settings.Online)
            {
                SQLCommand = " IF NOT EXISTS(" +
                               "SELECT Versandeinheit " +
                               "FROM abaPalettenPosChargen " +
                               "WHERE  Mandant =  " + Mandant.ToString() +
                               " AND Versandeinheit = " + Versandeinheit.ToString() + " AND Belegjahr = " + BelegJahr.ToString() + " AND StID = " + StID.ToString() + " AND Charge =" + Tools.Str2Sql(Charge) + " ) " +
                               "BEGIN " + sqlCommand.ToString() + " END ";
            }
            else
            {
                SQLCommand = sqlCommand.ToString();
            }

            // When the transaction's TrackingContext equals the error marker from
            // GetTransactionErrorNummer, the statement is only logged and not run. A result of -1
            // from ExecuteNonQuery is logged as an error but not thrown.
            if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
            {
                DSNr = _dbManager.ExecuteNonQuery(SQLCommand.ToString(), t);
                if (DSNr == -1)
                    Log.AddLine("--PalettePosCh.Save Error");
            }
            else
                Log.AddLine(SQLCommand.ToString());

            SQLCommand = null;
        }
    }
}
