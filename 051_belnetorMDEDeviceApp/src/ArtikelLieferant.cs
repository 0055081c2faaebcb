/*
 * Loads supplier entries for articles from KHKArtikelLieferant, joined with the supplier account's
 * Matchcode, and lets the user choose one in a list dialog. The table comes either from
 * ReadArtikelLieferantByClause or from SetArtikelLieferant and is kept in dtArtikelLieferant.
 * OpenArtikelLieferantAuswahlForm must be called only after one of these has set it to a table.
 * The chosen row is handed back through out parameters as article number, AuspraegungID and
 * supplier.
 */
using System;
using System.Data;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public class ArtikelLieferant
    {
        private Int16 _mandant;
        private DBManager _dbManager;

        /// <summary>
        /// Holds the current result set and stays null until a read or SetArtikelLieferant;
        /// drArtikelLieferant is only set to null in this class.
        /// </summary>
        public DataTable dtArtikelLieferant;
        public DataRow drArtikelLieferant;

        #region Constructor

        public ArtikelLieferant(DBManager dbManager, Int16 mandant)
        {
            this._mandant = mandant;
            this._dbManager = dbManager;

            this.dtArtikelLieferant = null;
            this.drArtikelLieferant = null;
        }

        #endregion

        #region Public-Library-Methods
        /// <summary>
        /// Clause is appended verbatim after WHERE, so it must be a complete SQL condition, and
        /// columns found in both joined tables need a table prefix. The previous table is dropped
        /// before the query runs.
        /// </summary>
        public void ReadArtikelLieferantByClause(string Clause)
        {
            this.dtArtikelLieferant = null;

            string SQL = string.Empty;

            // The LEFT JOIN restricts only the account side to KtoArt 'K', so articles whose
            // supplier has no such account are still returned, with a NULL Matchcode.
            SQL = "SELECT  Lieferant, Artikelnummer, KHKArtikelLieferant.Mandant, AuspraegungID, Bestellnummer, Bezeichnung1, Bezeichnung2, Einkaufsmengeneinheit, MengenberechnungEK, DezimalstellenEK, UmrechnungsfaktorEK, UmrechnungsfaktorVPEK, KHKKontokorrent.Matchcode FROM KHKArtikelLieferant LEFT JOIN KHKKontokorrent ON (KHKArtikelLieferant.Mandant = KHKKontokorrent.Mandant AND KHKArtikelLieferant.Lieferant = KHKKontokorrent.Kto AND KHKKontokorrent.KtoArt = 'K') WHERE " + Clause;
            this.dtArtikelLieferant = this._dbManager.GetDataTable(SQL, "KHKArtikelLieferant");
        }

        public void SetArtikelLieferant(DataTable dtArtikelLieferant)
        {
            this.dtArtikelLieferant = dtArtikelLieferant;            
        }

        /// <summary>
        /// The outputs stay empty strings and 0 unless the user confirms with OK and a row is
        /// selected; the form's DialogResult is returned either way.
        /// </summary>
        public DialogResult OpenArtikelLieferantAuswahlForm(out string Artikelnummer, out int AuspraegungID, out string Lieferant)
        {
            Artikelnummer = "";
            AuspraegungID = 0;
            Lieferant = "";

            frmAuswahl frmArtikelLieferant = new frmAuswahl();
            frmArtikelLieferant.Text = "Artikel bei Lieferant auswählen";
            frmArtikelLieferant.lstView.View = View.Details;
            frmArtikelLieferant.lstView.CheckBoxes = false;
            frmArtikelLieferant.lstView.FullRowSelect = true;

            // The Index column has width 0, which hides the row number held in each item's text.
            frmArtikelLieferant.lstView.Columns.Add("Index", 0, HorizontalAlignment.Left);
            frmArtikelLieferant.lstView.Columns.Add("Artikelnummer", -2, HorizontalAlignment.Left);
            frmArtikelLieferant.lstView.Columns.Add("AuspraegungID", -2, HorizontalAlignment.Left);
            frmArtikelLieferant.lstView.Columns.Add("Bestellnummer", -2, HorizontalAlignment.Left);
            frmArtikelLieferant.lstView.Columns.Add("Kontonummer", -2, HorizontalAlignment.Left);
            frmArtikelLieferant.lstView.Columns.Add("Matchcode", -2, HorizontalAlignment.Left);
            frmArtikelLieferant.lstView.Columns.Add("Bezeichnung1", -2, HorizontalAlignment.Left);
            frmArtikelLieferant.lstView.Columns.Add("Bezeichnung2", -2, HorizontalAlignment.Left);


            Cursor.Current = Cursors.WaitCursor;
            this.LoadArtikelLieferantAuswahlForm(frmArtikelLieferant);
            Cursor.Current = Cursors.Default;

            // The first row is preselected so that pressing OK without touching the list takes it.
            if (frmArtikelLieferant.lstView.Items.Count > 0)
                frmArtikelLieferant.lstView.Items[0].Selected = true;

            frmArtikelLieferant.ShowDialog();

            int intIndex = 0;

            if (frmArtikelLieferant.DialogResult == DialogResult.OK)
            {
                if (frmArtikelLieferant.lstView.SelectedIndices.Count != 0)
                {
                    intIndex = frmArtikelLieferant.lstView.SelectedIndices[0];
                    System.Windows.Forms.ListViewItem item = frmArtikelLieferant.lstView.Items[intIndex];

                    // Sub-item positions follow the order used in LoadArtikelLieferantAuswahlForm:
                    // 1 is the article number, 2 is AuspraegungID and 4 is the supplier.
                    // AuspraegungID was written from an int, so parsing it back restores the same
                    // value.
                    Artikelnummer = item.SubItems[1].Text;
                    Lieferant = item.SubItems[4].Text;
                    AuspraegungID = Int32.Parse(item.SubItems[2].Text);
                }
            }

            return frmArtikelLieferant.DialogResult;
        }
        #endregion

        #region private-Library-Methods        

        /// <summary>
        /// Fills one item per table row. Artikelnummer and AuspraegungID are cast directly, so they
        /// must hold non-null string and int values. Bestellnummer, Lieferant and the two
        /// descriptions become empty strings when NULL.
        /// </summary>
        private void LoadArtikelLieferantAuswahlForm(frmAuswahl frmArtikelLieferant)
        {
            System.Windows.Forms.ListViewItem item;

            DataRow dr;
            string Artikelnummer;
            int AuspraegungID;
            string Bestellnummer, Lieferant, Bezeichnung1, Bezeichnung2;

            if (this.dtArtikelLieferant.Rows.Count != 0)
            {
                for (int i = 0; i < this.dtArtikelLieferant.Rows.Count; i++)
                {
                    item = new System.Windows.Forms.ListViewItem();

                    dr = this.dtArtikelLieferant.Rows[i];
                    Artikelnummer = (string)dr["Artikelnummer"];
                    Bestellnummer = Convert.ToString(dr["Bestellnummer"]);
                    if (dr["Bestellnummer"] == System.DBNull.Value)
                        Bestellnummer = "";

                    AuspraegungID = (int)dr["AuspraegungID"];
                    Lieferant = dr["Lieferant"] == System.DBNull.Value ? string.Empty : (string)dr["Lieferant"];
                    Bezeichnung1 = dr["Bezeichnung1"] == System.DBNull.Value ? string.Empty : (string)dr["Bezeichnung1"];
                    Bezeichnung2 = dr["Bezeichnung2"] == System.DBNull.Value ? string.Empty : (string)dr["Bezeichnung2"];

                    item.Text = i.ToString();
                    item.SubItems.Add(Artikelnummer);
                    item.SubItems.Add(AuspraegungID.ToString());
                    item.SubItems.Add(Bestellnummer);
                    item.SubItems.Add(Lieferant);
                    item.SubItems.Add(Bezeichnung1);
                    item.SubItems.Add(Bezeichnung2);

                    frmArtikelLieferant.lstView.Items.Add(item);
                }
            }

        }
                                
        #endregion

    }
}
