/*
 * Stores the load-carrier record of a pallet as one row in abaPalettenLadungstraeger. The caller
 * constructs the object with the database manager, the pallet and the client number, then passes
 * in the carrier data through InitPaletteLadungstraeger. Save then builds an INSERT from that
 * data, together with the pallet's Versandeinheit and BelegJahr, and runs it through the DBManager
 * inside the given SQL CE transaction. In online mode the INSERT is guarded so that an existing
 * row for the same key is not written again.
 */
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.Text;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// PaletteLadungstraeger
    /// </summary>
    public class PaletteLadungstraeger
    {
        #region [Strukturen]
        /// <summary>
        /// Grunddaten
        /// </summary>
        public Structurs.LadungstraegerStructur Ladungstraeger;
        #endregion 

        #region [Member Variables]
        private DBManager _dbManager;
        /// <summary>
        /// IsInitialize
        /// </summary>
        public bool IsInitialize;

        private int _mandant;
        Palette _palette;
        #endregion

        #region [Constructor]
        /// <summary>
        /// The pallet is only referenced here; its Versandeinheit and BelegJahr are read when Save
        /// runs, not now.
        /// </summary>
        public PaletteLadungstraeger(DBManager dbManager, Palette palette, int mandant)
        {
            _dbManager = dbManager;
            _mandant = mandant;
            _palette = palette;

            IsInitialize = false;
        }
        #endregion

        #region [Methods]
        /// <summary>
        /// InitPaletteLadungstraeger
        /// </summary>
        /// <param name="ladungstraeger">Ladungsträger</param>
        public void InitPaletteLadungstraeger(Structurs.LadungstraegerStructur ladungstraeger)
        {
            Ladungstraeger = ladungstraeger;

            if (Ladungstraeger.IsInitialise)
            {
                IsInitialize = true;
            }
        }

        /// <summary>
        /// Save
        /// </summary>
        public bool Save(SqlCeTransaction t, SqlTransaction t2)
        {
            int rowsAffected = 0;
            StringBuilder sq = new StringBuilder();
            bool ret = false;

            // Save checks the flag on the structure itself rather than the IsInitialize field, so
            // it returns false without touching the database until valid carrier data has been
            // set.
            if (!Ladungstraeger.IsInitialise)
            {
                return false;
            }

            sq.Append("INSERT INTO abaPalettenLadungstraeger(Mandant, Versandeinheit");
            sq.Append(", BelegJahr, Ladungstraeger, Laenge, Breite");
            sq.Append(", Hoehe, Gewicht, Lademeter, GewichtsFaktor, Artikelnummer)");
            sq.Append(" VALUES");
            sq.Append("(");
            sq.Append(_mandant.ToString());
            sq.Append("," + _palette.Versandeinheit.ToString());
            sq.Append("," + _palette.BelegJahr.ToString());
            sq.Append("," + Tools.Str2Sql(Ladungstraeger.Ladungstraeger)); /* Ladungsträger */
            // A measure of 0 is written as SQL NULL instead of a number. Example: Laenge 120
            // appends "," followed by Decimal2SqlString("120"), while Laenge 0 appends ",NULL".
            if (Ladungstraeger.Laenge != 0) { sq.Append("," + Tools.Decimal2SqlString(Ladungstraeger.Laenge.ToString())); } else { sq.Append(",NULL"); } /* Länge */
            if (Ladungstraeger.Breite != 0)  { sq.Append("," + Tools.Decimal2SqlString(Ladungstraeger.Breite.ToString())); }else { sq.Append(",NULL"); } /* Breite */
            if (Ladungstraeger.Hoehe != 0)  { sq.Append("," + Tools.Decimal2SqlString(Ladungstraeger.Hoehe.ToString())); }else { sq.Append(",NULL"); } /* Höhe */
            if (Ladungstraeger.Gewicht != 0)  { sq.Append("," + Tools.Decimal2SqlString(Ladungstraeger.Gewicht.ToString())); } else { sq.Append(",NULL"); } /* Gewicht */
            if (Ladungstraeger.Lademeter != 0)  { sq.Append("," + Tools.Decimal2SqlString(Ladungstraeger.Lademeter.ToString())); } else { sq.Append(",NULL"); } /* Lademeter */
            // Gewichtsfaktor and Artikelnummer are always inserted as NULL.
            sq.Append(",NULL"); /* Gewichtsfaktor */
            sq.Append(",NULL"); /* Artikelnummer */
            sq.Append(")");

            string sql = string.Empty;

             /*
             * Wenn Local dann ist das der OK Fall
             * Online muss geprüft werden, wenn der Datensatz vorhanden ist, dann wird er 
             * nicht geschrieben
             */
            if (_dbManager.Konfiguration.Settings.Online)
            {
                // The existence check uses the key Mandant, Versandeinheit and Belegjahr, so each
                // pallet gets at most one carrier row in online mode. If a row already exists, the
                // INSERT inside BEGIN…END is skipped.
                sql = " IF NOT EXISTS(SELECT Versandeinheit FROM abaPalettenLadungstraeger WHERE " +
                    " Mandant =  " + _mandant.ToString() +
                    " AND Versandeinheit = " + _palette.Versandeinheit.ToString() +
                    " AND Belegjahr = " + _palette.BelegJahr.ToString() +
                    " ) BEGIN " +
                     sq.ToString()+
                     " END ";
            }
            else
            {
                sql = sq.ToString();
            }

            // Only the SQL CE transaction t is handed to ExecuteNonQuery.
            rowsAffected = _dbManager.ExecuteNonQuery(sql, t);
            // Save returns true only when exactly one affected row is reported; any other count,
            // including 0, gives false.
            if (rowsAffected == 1)
            {
                ret = true;
            }

            return ret;
        }
        #endregion

    } // end class
} // end namespace
