/*
 * Holds one carrier record for a document, inserts it into abaMdeBelegeLadungstraeger, and offers
 * a list dialog for picking a carrier. InitBelegLadungstraeger fills the fields and sets
 * IsInitialize. Save writes nothing until that has happened, and Reset clears the flag again.
 * GetLadungstraegerDialog builds an frmAuswahl and fills it with active rows of jallaRex through
 * LoadAuswahlForm2Ladungstraeger and GetItem2Ladungstraeger. It hands the chosen code and text
 * back through out parameters rather than storing them in the fields.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlServerCe;
using System.Drawing;
using System.Text;
using System.Globalization;
using System.Linq;
using System.Xml.XPath;

namespace belnetor.MDE.Device.App
{
    public class BelegLadungstraeger
    {
        public short MandantID;

        public int SessionID;
        public long MdeBelID;
        public string Ladungstraeger;
        public string Bezeichnung;
        public short Verursacher;
        public int Anzahl;


        /// <summary>
        /// Set only by InitBelegLadungstraeger and cleared by Reset; Save returns without writing
        /// while it is false.
        /// </summary>
        public bool IsInitialize = false;

        private DBManager DBManager;
        private Mandant Mandant;
        private IFormatProvider DateFormat;
        Tools Tools;

        #region init

        /// <summary>
        /// MandantID is copied from the given Mandant so that both the insert and the jallaRex
        /// query are scoped to it, and Reset makes a new instance start uninitialized.
        /// </summary>
        public BelegLadungstraeger(DBManager dbManager,Mandant mandant,Tools tools)
        {
            DBManager = dbManager;
            Mandant = mandant;
            MandantID = mandant.MandantID;
            DateFormat = new CultureInfo("en-US", true);
            Tools = tools;
            Reset();
        }

        /// <summary>
        /// mdeBelID arrives as int and is widened into the long field; setting IsInitialize is what
        /// lets the next Save insert a row.
        /// </summary>
        public void InitBelegLadungstraeger(int sessionID, int mdeBelID, string lAdungstraeger, string bezeichnung, short verursacher, int anzahl)
        {
            SessionID = sessionID;
            MdeBelID = mdeBelID;
            Ladungstraeger = lAdungstraeger;
            Bezeichnung = bezeichnung;
            Verursacher = verursacher;
            Anzahl = anzahl;
            IsInitialize = true;
        }

        /// <summary>
        /// Clears the document id, carrier code, Verursacher and Anzahl and drops IsInitialize,
        /// while SessionID and Bezeichnung keep their values.
        /// </summary>
        public void Reset()
        {
            MdeBelID = 0;
            Ladungstraeger = "";
            Verursacher = 0;
            Anzahl = 0;
            IsInitialize = false;
        }

        /// <summary>
        /// With a caller's transaction the row joins it and the caller commits; with null, a
        /// transaction is opened on DBManager.LokaleVerbindung and committed here.
        /// </summary>
        public void Save(SqlCeTransaction t)
        {
            Int32 rc = 0;
            StringBuilder strAbaSql = new StringBuilder();

            bool isTransAlive = true;

            if (!IsInitialize)
            {
                return;
            }

            if (t == null)
            {
                isTransAlive = false;
                SqlCeConnection conLocalDB = DBManager.LokaleVerbindung;

                t = conLocalDB.BeginTransaction();
            }

            strAbaSql.Append("INSERT INTO abaMdeBelegeLadungstraeger ");
            strAbaSql.Append("(");
            strAbaSql.Append("Mandant,MachineID,SessionID,MdeBelID,Ladungstraeger,Verursacher,Anzahl,RowGuid");
            strAbaSql.Append(")");
            strAbaSql.Append(" VALUES");
            strAbaSql.Append("(");
            strAbaSql.Append(MandantID.ToString());
            // MachineID and the carrier code are the only text values and go through
            // Tools.Str2Sql, while the numeric fields are appended with ToString.
            strAbaSql.Append("," + Tools.Str2Sql(DBManager.Konfiguration.MachineID, false));
            strAbaSql.Append("," + SessionID.ToString());
            strAbaSql.Append("," + MdeBelID.ToString());
            strAbaSql.Append("," + Tools.Str2Sql(Ladungstraeger, false));
            strAbaSql.Append("," + Verursacher.ToString());
            // Anzahl of zero is stored as NULL, so MandantID 3, SessionID 7, MdeBelID 12,
            // Verursacher 1 and Anzahl 0 give values 3,<machine>,7,12,<code>,1,NULL,NEWID().
            strAbaSql.Append("," + (Anzahl != 0 ? Anzahl.ToString() : "NULL"));
            strAbaSql.Append(",NEWID()");
            strAbaSql.Append(")");

            // When TrackingContext equals DBManager.GetTransactionErrorNummer() the statement is
            // only logged, rc stays 0, and a self-opened transaction is still committed.
            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
            {
                rc = DBManager.ExecuteNonQuery(strAbaSql.ToString(), t);
            }
            else
            {
                Log.AddLine(strAbaSql.ToString());
            }

            // A return of -1 from ExecuteNonQuery leaves a self-opened transaction uncommitted; a
            // caller's transaction is never committed here.
            if (rc != -1 && isTransAlive == false)
            {
                t.Commit();
            }
        }
        #endregion

        #region LadungsträgerAuswahl
        // Ladungsträger-Auswahl für Beleg
        internal DialogResult GetLadungstraegerDialog(out string Ladungstraeger, out string Bezeichnung)
        {
            // The out values stay empty unless the dialog is not cancelled and a row is selected.
            Ladungstraeger = string.Empty;
            Bezeichnung = string.Empty;

            // Ladungstraeger-Auswahlmaske erzeugen
            frmAuswahl frmLadungstraegerAuswahl = new frmAuswahl();

            frmLadungstraegerAuswahl.Text = "Ladungstraeger";
            frmLadungstraegerAuswahl.lstView.View = View.Details;
            frmLadungstraegerAuswahl.lstView.CheckBoxes = false;
            frmLadungstraegerAuswahl.lstView.FullRowSelect = true;
            // Font size is 12 points times Form_Scale_Factor, for example 18 points at a factor of
            // 1.5.
            float skalierkorrektur = 12 * DBManager.Konfiguration.Settings.Form_Scale_Factor;
            frmLadungstraegerAuswahl.lstView.Font = new Font("Microsoft Sans Serif", skalierkorrektur, FontStyle.Bold);

            // Spalten anlegen
            ColumnHeader chdr = new ColumnHeader();
            chdr.TextAlign = HorizontalAlignment.Left;
            // The zero-wide first column holds item.Text, the carrier code, which is read back on
            // selection but not shown.
            chdr.Width = 0;
            frmLadungstraegerAuswahl.lstView.Columns.Add(chdr);

            ColumnHeader chdrLad_ee = new ColumnHeader();
            chdrLad_ee.Text = "Bezeichnung";
            chdrLad_ee.TextAlign = HorizontalAlignment.Left;
            // Width -2 lets the list view size the Bezeichnung column automatically.
            chdrLad_ee.Width = -2;
            frmLadungstraegerAuswahl.lstView.Columns.Add(chdrLad_ee);

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            LoadAuswahlForm2Ladungstraeger(frmLadungstraegerAuswahl);

            System.Windows.Forms.Cursor.Current = Cursors.Default;

            // A Form_Farbe of 0 keeps the default background; any other value is split by
            // Tools.ParseRgb into red, green and blue.
            if (DBManager.Konfiguration.Settings.Form_Farbe != 0)
            {
                int rot, gruen, blau;
                Tools.ParseRgb(DBManager.Konfiguration.Settings.Form_Farbe, out rot, out gruen, out blau);
                frmLadungstraegerAuswahl.BackColor = Color.FromArgb(rot, gruen, blau);
            }


            frmLadungstraegerAuswahl.ShowDialog();
            // Reset runs after the dialog closes whatever its result, so IsInitialize is false
            // afterwards and Save writes nothing until InitBelegLadungstraeger is called again.
            Reset();
            if (frmLadungstraegerAuswahl.DialogResult != DialogResult.Cancel)
            {
                if (frmLadungstraegerAuswahl.lstView.SelectedIndices.Count > 0)
                {
                    // Only the first selected index is used, and SubItems[1] is the Bezeichnung
                    // added in GetItem2Ladungstraeger.
                    Int32 indexpos = frmLadungstraegerAuswahl.lstView.SelectedIndices[0];
                    ListViewItem item = frmLadungstraegerAuswahl.lstView.Items[indexpos];
                    Ladungstraeger = item.Text;
                    Bezeichnung = item.SubItems[1].Text;
                }
            }

            // A selected code of "kein" is returned as an empty code and text.
            if (Ladungstraeger == "kein")
            {
                Ladungstraeger = "";
                Bezeichnung = "";
            }

            return frmLadungstraegerAuswahl.DialogResult;
        }

        // Ladungsträgerauswahlmaske mit aktiven Ladungsträgern laden
        private void LoadAuswahlForm2Ladungstraeger(frmAuswahl frmLadungstraegerAuswahl)
        {
            // Only rows of this Mandant with Typ 0 and Aktiv -1 are listed, sorted by Bezeichnung.
            String strAbaSql = "SELECT Ladungstraeger,Bezeichnung FROM jallaRex WHERE Mandant = " + MandantID.ToString() + " AND Typ = 0 AND Aktiv = -1 ORDER BY Bezeichnung";
            DataTable dt_table = DBManager.GetDataTable(strAbaSql, "jallaRex");
            // A null table leaves the list empty.
            if (dt_table != null)
            {
                for (int i = 0; i < dt_table.Rows.Count; i++)
                {
                    ListViewItem item = GetItem2Ladungstraeger(dt_table.Rows[i]);
                    // Rows for which GetItem2Ladungstraeger returns null are skipped, so the list
                    // can hold fewer items than the table.
                    if (item != null) frmLadungstraegerAuswahl.lstView.Items.Add(item);
                }
            }

            // The first row is preselected only when there are at least two items; with a single
            // item nothing is selected in advance.
            if (frmLadungstraegerAuswahl.lstView.Items.Count > 1)
                frmLadungstraegerAuswahl.lstView.Items[0].Selected = true;
        }

        // neue Auswahlmaskenzeile aufbereiten
        private ListViewItem GetItem2Ladungstraeger(DataRow dr)
        {
            string Ladungstraeger = string.Empty;
            string Bezeichnung = string.Empty;
            ListViewItem item = new ListViewItem();
            try
            {
                // DBNull becomes an empty string; any other value must cast to String, otherwise
                // the catch shows message 5096 and the row yields null.
                Ladungstraeger = (dr["Ladungstraeger"] == System.DBNull.Value) ? "" : (String)dr["Ladungstraeger"];
                Bezeichnung = (dr["Bezeichnung"] == System.DBNull.Value) ? "" : (String)dr["Bezeichnung"];

                item.Text = Ladungstraeger;
                item.SubItems.Add(Bezeichnung);
            }
            catch
            {
                Messages.ZeigeMeldung(5096, "jallaRex");
                return null;
            }
            return item;
        }

        /// <summary>
        /// Builds an entry with code "kein" and 41 asterisks as text; GetLadungstraegerDialog turns
        /// a selected "kein" into empty code and text.
        /// </summary>
        private ListViewItem GetItem2KeinLadungstraeger()
        {
            string Ladungstraeger = string.Empty;
            string Bezeichnung = string.Empty;
            ListViewItem item = new ListViewItem();
            Ladungstraeger = "kein";
            Bezeichnung = new String('*', 41);
            item.Text = Ladungstraeger;
            item.SubItems.Add(Bezeichnung);

            return item;
        }

        #endregion
    }
}
