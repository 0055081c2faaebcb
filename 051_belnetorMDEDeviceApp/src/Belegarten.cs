/*
 * Keeps two in-memory lookups of active document types (Belegart rows from abaMdeBelegarten). One
 * is keyed by upper-cased Kennzeichen and the other by upper-cased StandardBelegartKennzeichen. A
 * lookup miss runs a query for that single key through loadBelegarten, which replaces both tables
 * with that query's rows. Each table therefore holds only what the most recent query returned.
 * Every Belegart is built with the shared Pruefungen and Eigenschaften objects, which the
 * constructor creates before any query can run.
 */
using System;
using System.Collections;
using System.Data.Common;
using System.Data.SqlServerCe;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public class Belegarten
    {
        /// <summary>
        /// Maps upper-cased Kennzeichen to Belegart and is rebuilt on every load.
        /// </summary>
        private Hashtable _htBelegarten;
        /// <summary>
        /// Maps upper-cased StandardBelegartKennzeichen to Belegart; a row carrying both keys puts
        /// the same instance in both tables.
        /// </summary>
        private Hashtable _htBelegartenOl;
        private DBManager _dbManager;
        private Tools _tools;
        private Pruefungen _pruefungen;
        private Eigenschaften _eigenschaften;
        private short _mandantID;

        public Belegarten(DBManager dbManager, Tools tools, short mandantID)
        {
            _dbManager = dbManager;
            _tools = tools;
            _mandantID = mandantID;
            if (_dbManager == null)
            {
                string message = "Database Manager ist nicht inizialisirt! \nProgramm wird beendet.";
                MessageBox.Show(message, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                Application.Exit();
            }
            // Pruefungen and Eigenschaften must exist before any load, because each Belegart
            // constructor receives them.
            _pruefungen = new Pruefungen(_dbManager, _tools);
            initEigenschaften();
            ressetBelegarten();
        }

        /// <summary>
        /// Provides to specific belegArt through key Kennzeichen
        /// </summary> 
        public Belegart GetBelegart(string Kennzeichen)
        {
            Belegart _belegart = null;
            string key = Kennzeichen == null ? null : Kennzeichen.ToUpper();
            // Keys are upper-cased both when stored and when looked up, so "ab" and "AB" reach the
            // same entry.
            if (_htBelegarten.Contains(key))
            {
                _belegart = (Belegart)_htBelegarten[key];
            }
            else
            {
                // On a miss the load queries this key alone; if that yields no row with a
                // non-empty Kennzeichen, loadBelegarten throws rather than leaving the result
                // null.
                initBelegart(Kennzeichen);
                _belegart = (Belegart)_htBelegarten[key];
            }
            return _belegart;
        }

        public Belegart GetBelegartByStandardKennzeichen(string StandardBelegartKennzeichen)
        {
            Belegart _belegart = null;
            string key = StandardBelegartKennzeichen == null ? null : StandardBelegartKennzeichen.ToUpper();
            if (_htBelegartenOl.Contains(key))
            {
                _belegart = (Belegart)_htBelegartenOl[key];
            }
            else
            {
                // Same miss path as GetBelegart, but the emptiness check in loadBelegarten counts
                // the Kennzeichen table, so the result here is null if the loaded rows put nothing
                // under this key.
                initOlBelegart(StandardBelegartKennzeichen);
                _belegart = (Belegart)_htBelegartenOl[key];
            }
            return _belegart;
        }

        #region private methods
        private void ressetBelegarten()
        {
            _htBelegarten = new Hashtable();
            _htBelegartenOl = new Hashtable();
        }

        private static string escapeSqlText(string value)
        {
            // Doubles single quotes so a value like O'Neil becomes O''Neil inside the quoted SQL
            // literal; null becomes an empty literal.
            return value == null ? string.Empty : value.Replace("'", "''");
        }

        private void initBelegart(string Kennzeichen)
        {
            // Aktiv = -1 limits the result to rows flagged active.
            string sql = "SELECT * FROM abaMdeBelegarten WHERE Kennzeichen = '" + escapeSqlText(Kennzeichen) + "' AND Aktiv = -1";
            loadBelegarten(sql);
        }

        private void initOlBelegart(string StandardBelegartKennzeichen)
        {
            string sql = "SELECT * FROM abaMdeBelegarten WHERE StandardBelegartKennzeichen = '" + escapeSqlText(StandardBelegartKennzeichen) + "' AND Aktiv = -1";
            loadBelegarten(sql);
        }

        private void initBelegarten()
        {
            string sql = "SELECT * FROM abaMdeBelegarten WHERE Aktiv = -1";
            loadBelegarten(sql);
        }

        private void initEigenschaften()
        {
            _eigenschaften = new Eigenschaften(_dbManager, _mandantID);
            _eigenschaften.LoadEigenschaften();
        }

        private void loadBelegarten(string sql)
        {
            // Both tables are replaced, not merged, so earlier cached entries are dropped on every
            // load.
            _htBelegarten = new Hashtable();
            _htBelegartenOl = new Hashtable(); 
            try
            {
                using (SqlCeDataReader rdr = _dbManager.ExecuteReader(sql))
                {
                    string kennzeichen = string.Empty;
                    string olKennzeichen = string.Empty;
                    while (rdr.Read())
                    {
                        kennzeichen = rdr["Kennzeichen"].ToString().ToUpper();
                        olKennzeichen = rdr["StandardBelegartKennzeichen"] == DBNull.Value ? "" : (rdr["StandardBelegartKennzeichen"]).ToString().ToUpper();
                        Belegart belegart = new Belegart(rdr, _pruefungen, _eigenschaften);
                        // With duplicate keys the first row read wins, and rows with an empty key
                        // are left out of that table.
                        if (kennzeichen != "" && !_htBelegarten.Contains(kennzeichen))
                        {
                            _htBelegarten.Add(kennzeichen, belegart);
                        }
                        if (olKennzeichen != "" && !_htBelegartenOl.Contains(olKennzeichen))
                        {
                            _htBelegartenOl.Add(olKennzeichen, belegart);
                        }
                    }

                    if (rdr.IsClosed == false)
                    {
                        rdr.Close();
                    }
                }
            }
            catch (Exception e)
            {
                // Read or construction failures are rethrown as a new Exception carrying message
                // 5028, with {0} replaced by the table name and the original error text.
                string message = Messages.MeldungString(5028);
                message = Tools.ChangeKHKSeparotorSymbol(message);
                throw new Exception(message.Replace("{0}", "abaMdeBelegarten \n" + e.Message));
            }

            // This check sits outside the try, so the 5030 exception reaches the caller without
            // being wrapped in the 5028 message.
            if (_htBelegarten.Count == 0)
            {
                string message = Messages.MeldungString(5030);
                throw new Exception(message);
            }
        }

        #endregion
    }
}
