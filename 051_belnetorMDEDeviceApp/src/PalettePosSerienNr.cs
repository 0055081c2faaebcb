/*
 * Holds one serial number of a pallet position and writes it to abaPalettenPosSerienNr. An
 * instance is filled either from a PalettePos in the constructor or, after the mandant-only
 * constructor, through one of the InitPalettePosSerienNr overloads. Save does nothing until one of
 * these has set IsInitialize. It builds a plain INSERT offline and a duplicate-skipping
 * conditional insert online, then runs it on the given transaction.
 */
using belnetor.MDE.Device.App;
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Text;

namespace belnetor.MDE.Device.App
{
    public class PalettePosSerienNr
    {
        #region Members -------------------------------------------

        internal short Mandant = 0;
        internal long Versandeinheit = 0;
        internal short BelegJahr = 0;
        internal int StID = 0;
        internal string Seriennummer = string.Empty;
        /// <summary>
        /// While false, Save is a no-op; only the PalettePos constructor and the Init overloads set
        /// it.
        /// </summary>
        internal bool IsInitialize = false;
        private DBManager _dbManager;
        private Tools _tools;

        #endregion


        #region Methods -------------------------------------------

        public PalettePosSerienNr(DBManager dbManager, Tools tools, PalettePos palettePos, string seriennummer)
        {
            _dbManager = dbManager;
            _tools = tools;
            Mandant = palettePos.Mandant;
            Versandeinheit = palettePos.Versandeinheit;
            BelegJahr = palettePos.BelegJahr;
            StID = palettePos.StID;
            Seriennummer = seriennummer;

            IsInitialize = true;
        }
        /// <summary>
        /// Leaves the key fields at zero and IsInitialize false, so InitPalettePosSerienNr must be
        /// called before Save writes anything.
        /// </summary>
        public PalettePosSerienNr(DBManager dbManager, Tools tools, short mandant)
        {
            _dbManager = dbManager;
            _tools = tools;
            Mandant = mandant;
        }

        public void InitPalettePosSerienNr(long versandeinheit, short belegJahr, int StID, string seriennummer)
        {
            Versandeinheit = versandeinheit;
            BelegJahr = belegJahr;
            this.StID = StID;
            Seriennummer = seriennummer;

            IsInitialize = true;
        }
        /// <summary>
        /// A null row is ignored and leaves the instance uninitialized. The casts need the exact
        /// column types (long, short, int). A mismatch or missing column is rethrown as an
        /// exception whose text is message 5024 formatted with the table name, plus the original
        /// error.
        /// </summary>
        public void InitPalettePosSerienNr(DataRow drPalettePosSN)
        {
            if (drPalettePosSN == null)
            {
                return;
            }
            
            try
            {
                long versandeinheit = (long)drPalettePosSN["Versandeinheit"];
                short belegJahr = (Int16)drPalettePosSN["BelegJahr"];
                int StID = (int)drPalettePosSN["StID"];
                // A null serial number becomes an empty string instead of failing the cast.
                string seriennr = drPalettePosSN.IsNull("Seriennummer") ? "" : (string)drPalettePosSN["Seriennummer"];
                InitPalettePosSerienNr(versandeinheit, belegJahr, StID, seriennr);
            }
            catch (Exception ex)
            {
                string errMsg = Messages.MeldungString(5024);
                errMsg = String.Format(errMsg, "abaPalettenPosSerienNr");
                errMsg += "\nFunktion \n'InitPalettePosSerienNr' - " + ex.Message;
                errMsg = Tools.ChangeKHKSeparotorSymbol(errMsg);
                throw new Exception(errMsg, new Exception(errMsg));
            }
        }
        public void Save(SqlCeTransaction t)
        {
            int res = 0;
            StringBuilder sbCommand = new StringBuilder();
            
            if (!IsInitialize)
            {
                return;
            }

            sbCommand.Append("INSERT INTO abaPalettenPosSerienNr");
            sbCommand.Append("(Mandant,Versandeinheit,Belegjahr,StID,Seriennummer)");
            sbCommand.Append(" VALUES (");
            // Numeric keys are written as literals; only the serial number goes through Str2Sql.
            sbCommand.Append(Mandant.ToString());
            sbCommand.Append("," + Versandeinheit);
            sbCommand.Append("," + BelegJahr.ToString());
            sbCommand.Append("," + StID.ToString());
            sbCommand.Append("," + Tools.Str2Sql(Seriennummer) + ")");

            string sql = string.Empty;

            // Online, the INSERT runs only if no row with the same five values exists, so repeated
            // saves do not duplicate the serial number; offline it runs unconditionally.
            if (_dbManager.Konfiguration.Settings.Online)
            {
                sql = " IF NOT EXISTS(SELECT Versandeinheit FROM abaPalettenPosSerienNr ";
                sql += "WHERE " +
                    " Mandant =  " + Mandant.ToString() +
                    " AND Versandeinheit = " + Versandeinheit.ToString() +
                    " AND Belegjahr = " + BelegJahr.ToString() +
                    " AND StID = " + StID.ToString() +
                    " AND Seriennummer =" + Tools.Str2Sql(Seriennummer) +
                    " ) " +
                    "BEGIN " +
                    sbCommand.ToString() +
                    " END ";
            }
            else
            {
                sql = sbCommand.ToString();
            }
            
            // When the transaction's TrackingContext equals the DBManager's error number, the
            // statement is only logged and not executed.
            if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
            {
                res = _dbManager.ExecuteNonQuery(sql, t);

                // A result of -1 is only logged; Save does not throw or report it to the caller.
                if (res == -1)
                {
                    Log.AddLine("PalettePosSerienNr.Save Error");
                }
            }
            else
            {
                Log.AddLine(sql);
            }

            sql = null;
        }

        #endregion
    }
}
