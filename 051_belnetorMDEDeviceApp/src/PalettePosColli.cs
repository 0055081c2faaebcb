/*
 * Represents one row of abaPalettenPosCollis, which links a ColliID and a Menge to a pallet
 * position keyed by Mandant, Versandeinheit, BelegJahr and StID. An instance is filled in one of
 * three ways: from a PalettePos through the first constructor, from explicit values, or from a
 * DataRow. Each of these sets IsInitialize on success. Save then inserts the row within the given
 * SQL CE transaction, first drawing a new ColliID when it is zero.
 */
namespace belnetor.MDE.Device.App
{
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.SqlServerCe;
    using System.Text;

    #region PalettePosColli

    public class PalettePosColli
    {
        // abaPalettenPosCollis
        internal short Mandant;
        internal long Versandeinheit;
        internal short BelegJahr;
        internal int StID;
        internal int ColliID;
        internal decimal Menge;

        /// <summary>
        /// While false, Save returns false and writes nothing.
        /// </summary>
        internal bool IsInitialize;

        private DBManager _dbManager;
        private Tools _tools;

        #region Constructor

        /// <summary>
        /// Copies the position key from palettePos, so the colli belongs to that position, and is
        /// ready for Save at once.
        /// </summary>
        public PalettePosColli(DBManager dbManager, Tools tools, PalettePos palettePos, int colliID, decimal menge)
        {
            _dbManager = dbManager;
            _tools = tools;
            Mandant = palettePos.Mandant;
            Versandeinheit = palettePos.Versandeinheit;
            BelegJahr = palettePos.BelegJahr;
            StID = palettePos.StID;
            ColliID = colliID;
            Menge = menge;
            IsInitialize = true;
        }

        /// <summary>
        /// Sets only the Mandant; IsInitialize stays false until one of the InitPalettePosColli
        /// overloads runs.
        /// </summary>
        public PalettePosColli(DBManager dbManager, Tools tools, short mandant)
        {
            _dbManager = dbManager;
            _tools = tools;
            Mandant = mandant;
        }
        #endregion

        #region InitPalettePosColli
        public void InitPalettePosColli(long versandeinheit, short belegJahr, int stID, int colliID, decimal menge)
        {
            Versandeinheit = versandeinheit;
            BelegJahr = belegJahr;
            StID = stID;
            ColliID = colliID;
            Menge = menge;
            IsInitialize = true;
        }

        public void InitPalettePosColli(DataRow drPalettePosColli)
        {
            // A null row returns silently, leaving the fields and IsInitialize as they were.
            if (drPalettePosColli == null) return;

            try
            {
                // The casts need exact column types, so a DBNull or a different type in these four
                // columns throws, and the catch below handles it. A NULL Menge becomes 0.
                long versandeinheit = (long)drPalettePosColli["Versandeinheit"];
                short belegJahr = (short)drPalettePosColli["BelegJahr"];
                int stID = (int)drPalettePosColli["StID"];
                int colliID = (int)drPalettePosColli["ColliID"];
                decimal menge = drPalettePosColli.IsNull("Menge") ? 0m : (decimal)drPalettePosColli["Menge"];

                InitPalettePosColli(versandeinheit, belegJahr, stID, colliID, menge);
            }
            catch
            {
                // On failure a message is shown and nothing is assigned, so IsInitialize keeps its
                // previous value.
                Messages.ZeigeMeldung(5024, "abaPalettenPosSerienNr");
            }
        }
        #endregion InitPalettePosColli

        #region Save
        /// <summary>
        /// The insert runs on the SQL CE transaction t. ExecuteNonQuery exceptions are not caught
        /// here.
        /// </summary>
        public bool Save(SqlCeTransaction t, SqlTransaction t2)
        {
            int result = 0;
            StringBuilder myQuery = new StringBuilder();

            if (IsInitialize != true) { return false; }

            // Neue ID vergeben
            if (ColliID == 0)
                ColliID = _dbManager.GetTan("abaPalettenPosCollis");

            myQuery.Append("INSERT INTO abaPalettenPosCollis");
            myQuery.Append("(Mandant,Versandeinheit,Belegjahr,StID,ColliID,Menge)");
            myQuery.Append(" VALUES (");
            myQuery.Append(Mandant.ToString());
            myQuery.Append("," + Versandeinheit.ToString());
            myQuery.Append("," + BelegJahr.ToString());
            myQuery.Append("," + StID.ToString());
            myQuery.Append("," + ColliID.ToString());
            myQuery.Append("," + Tools.Decimal2SqlString(Menge.ToString()) + ")");

            result = _dbManager.ExecuteNonQuery(myQuery.ToString(), t);

            // Success means any row count except -1.
            return result != -1;
        }
        #endregion Save
    }
    #endregion PalettePosColli
}
