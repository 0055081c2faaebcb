/*
 * Loads the variant rows of an article into dtMdeArtikelVarianten, either by article number or by
 * EAN, and adds rows from abaArtikelEAN with a UNION when DBManager.MitAbaArtikelEAN is set; a
 * caller can also supply a prepared table through InitKHKArtikelVarianten.
 * OpenVariantenAuswahlForm then lists those rows in a frmAuswahl dialog, one list item per row in
 * table order. It maps the selected index back to its row and passes that row to ArtikelVariant,
 * which yields the article number and AuspraegungID. A table has to be loaded first; without rows,
 * no dialog is shown.
 */
using System;
using System.Data;
using System.Text;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public class ArtikelVarianten
    {
        public short Mandant;
        /// <summary>
        /// Recreated by ReadArtikelVariantenByArtikelnummer; after a confirmed selection it holds
        /// the chosen row's values.
        /// </summary>
        public ArtikelVariant ArtikelVariant;
        public DataTable dtMdeArtikelVarianten;

        private DBManager _dbManager;
        private Tools _tools;

        public ArtikelVarianten ( DBManager dbManager, Tools tools, short mandant )
        {
            _dbManager = dbManager;
            _tools = tools;
            Mandant = mandant;
            ArtikelVariant = new ArtikelVariant ( _dbManager, _tools );
        }

        public void ReadArtikelVariantenByArtikelnummer(string Artikelnummer)
        {
            StringBuilder SB = new StringBuilder ();
            // The old table is dropped before querying, so an exception in the query leaves no
            // stale list from an earlier lookup.
            dtMdeArtikelVarianten = null;
            ArtikelVariant = new ArtikelVariant ( _dbManager, _tools );
            SB.Append( " SELECT KHKArtikelVarianten.Mandant, KHKArtikelVarianten.Artikelnummer, KHKArtikelVarianten.AuspraegungID, KHKArtikel.Bezeichnung1 AS ArtikelBezeichnung ");
            // If the left joins find no matching characteristic row, the concatenated parts are
            // NULL, and under SQL Server's default null concatenation VariantBezeichnung is NULL
            // too.
            SB.Append( " , KHKVarianten.BezAuspraegung1 + ' ' + KHKVariantenAuspraegungen.Auspraegung1 + ' ' + KHKVarianten.BezAuspraegung2 + ' ' + KHKVariantenAuspraegungen.Auspraegung2 AS VariantBezeichnung ");
            SB.Append( " FROM KHKArtikelVarianten ");
            SB.Append( " INNER JOIN KHKArtikel ON(KHKArtikelVarianten.Mandant = KHKArtikel.Mandant AND KHKArtikelVarianten.Artikelnummer = KHKArtikel.Artikelnummer) ");
            SB.Append( " LEFT JOIN KHKVariantenAuspraegungen ");
            SB.Append( " ON ");
            SB.Append( " (KHKArtikelVarianten.AuspraegungID=KHKVariantenAuspraegungen.AuspraegungID");
            SB.Append( " AND KHKArtikelVarianten.Mandant=KHKVariantenAuspraegungen.Mandant)");
            SB.Append( " LEFT JOIN  KHKVarianten ");
            SB.Append( " ON ");
            SB.Append( " (KHKVarianten.Variante=KHKVariantenAuspraegungen.Variante");
            SB.Append( " AND KHKVarianten.Mandant=KHKVariantenAuspraegungen.Mandant)");
            SB.Append( " WHERE KHKArtikelVarianten.Mandant = " + Mandant.ToString () );
            SB.Append( " AND KHKArtikelVarianten.Artikelnummer = " + Tools.Str2Sql (Artikelnummer) );

                // The second SELECT must match the first one's five columns in order, with
                // VariantBezeichnung left NULL; UNION also removes rows that are exact duplicates.
                if ( _dbManager.MitAbaArtikelEAN )
                {
                    SB.Append ( " UNION " );
                    SB.Append ( " SELECT abaArtikelEAN.Mandant,abaArtikelEAN.Artikel as Artikelnummer,abaArtikelEAN.AuspraegungID, KHKArtikel.Bezeichnung1 AS ArtikelBezeichnung , null AS VariantBezeichnung ");
                    SB.Append ( " FROM abaArtikelEAN");
                    SB.Append ( " INNER JOIN KHKArtikel ON(abaArtikelEAN.Mandant = KHKArtikel.Mandant AND abaArtikelEAN.Artikel = KHKArtikel.Artikelnummer)");
                    SB.Append ( " WHERE abaArtikelEAN.Mandant = " + Mandant.ToString ());
                    SB.Append ( " AND abaArtikelEAN.Artikel = " + Tools.Str2Sql(Artikelnummer) );
                }
            dtMdeArtikelVarianten = _dbManager.GetDataTable(SB.ToString(), "KHKArtikelVarianten" );
            SB = null;
        }

        /// <summary>
        /// Same query as the article lookup but filtered by EANNummer, so the rows may belong to
        /// different articles; unlike that method, it keeps the existing ArtikelVariant object.
        /// </summary>
        public void ReadArtikelVariantenByEAN(string EANNummer)
        {
            StringBuilder SB = new StringBuilder ();
            dtMdeArtikelVarianten = null;
            SB.Append(" SELECT KHKArtikelVarianten.Mandant, KHKArtikelVarianten.Artikelnummer, KHKArtikelVarianten.AuspraegungID, KHKArtikel.Bezeichnung1 AS ArtikelBezeichnung ");
            SB.Append(" , KHKVarianten.BezAuspraegung1 + ' ' + KHKVariantenAuspraegungen.Auspraegung1 + ' ' + KHKVarianten.BezAuspraegung2 + ' ' + KHKVariantenAuspraegungen.Auspraegung2 AS VariantBezeichnung ");
            SB.Append(" FROM KHKArtikelVarianten ");
            SB.Append(" INNER JOIN KHKArtikel ON(KHKArtikelVarianten.Mandant = KHKArtikel.Mandant AND KHKArtikelVarianten.Artikelnummer = KHKArtikel.Artikelnummer) ");
            SB.Append(" LEFT JOIN KHKVariantenAuspraegungen ");
            SB.Append(" ON ");
            SB.Append(" (KHKArtikelVarianten.AuspraegungID=KHKVariantenAuspraegungen.AuspraegungID");
            SB.Append(" AND KHKArtikelVarianten.Mandant=KHKVariantenAuspraegungen.Mandant)");
            SB.Append(" LEFT JOIN  KHKVarianten ");
            SB.Append(" ON ");
            SB.Append(" (KHKVarianten.Variante=KHKVariantenAuspraegungen.Variante");
            SB.Append(" AND KHKVarianten.Mandant=KHKVariantenAuspraegungen.Mandant)");
            SB.Append(" WHERE KHKArtikelVarianten.Mandant = " + Mandant.ToString ());
            SB.Append(" AND KHKArtikelVarianten.EANNummer = " + Tools.Str2Sql(EANNummer) );

                if (_dbManager.MitAbaArtikelEAN )
                {
                    SB.Append(" UNION ");
                    SB.Append(" SELECT abaArtikelEAN.Mandant,abaArtikelEAN.Artikel as Artikelnummer,abaArtikelEAN.AuspraegungID, KHKArtikel.Bezeichnung1 AS ArtikelBezeichnung , null AS VariantBezeichnung ");
                    SB.Append(" FROM abaArtikelEAN");
                    SB.Append(" INNER JOIN KHKArtikel ON(abaArtikelEAN.Mandant = KHKArtikel.Mandant AND abaArtikelEAN.Artikel = KHKArtikel.Artikelnummer)");
                    SB.Append(" WHERE abaArtikelEAN.Mandant = " + Mandant.ToString ());
                    SB.Append(" AND abaArtikelEAN.EANNummer = " + Tools.Str2Sql(EANNummer) );
                }

            dtMdeArtikelVarianten = _dbManager.GetDataTable(SB.ToString(), "KHKArtikelVarianten");
            SB = null;
        }

        

        /// <summary>
        /// Adopts an external table as it is; LoadVariantenInForm needs non-null string
        /// Artikelnummer and int AuspraegungID columns and reads Bezeichnung, ArtikelBezeichnung
        /// and VariantBezeichnung only if present.
        /// </summary>
        public void InitKHKArtikelVarianten(DataTable dtKhkArtikelVarianten)
        {
            dtMdeArtikelVarianten = dtKhkArtikelVarianten;
        }

        public DialogResult OpenVariantenAuswahlForm(out string artikelnummer, out int auspraegungID)
        {
            DialogResult dlgRes;
            artikelnummer = string.Empty;
            auspraegungID = 0;

            // With nothing to choose from, it returns DialogResult.None, and the out values stay
            // empty and 0.
            if (dtMdeArtikelVarianten == null || dtMdeArtikelVarianten.Rows.Count == 0)
                return DialogResult.None;

            frmAuswahl frmVariantenAuswahl = new frmAuswahl();
            frmVariantenAuswahl.Text = "Varianten";
            frmVariantenAuswahl.lstView.View = System.Windows.Forms.View.Details;
            frmVariantenAuswahl.lstView.CheckBoxes = false;
            frmVariantenAuswahl.lstView.FullRowSelect = true;
            System.Windows.Forms.ColumnHeader A1 = new System.Windows.Forms.ColumnHeader();
            A1.Text = Strings.String("*", 195).String;
            A1.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // A width of -2 makes the list view size the column to fit its contents.
            A1.Width = -2;
            frmVariantenAuswahl.lstView.Columns.Add(A1);

            System.Windows.Forms.ColumnHeader A2 = new System.Windows.Forms.ColumnHeader();
            A2.Text = Strings.String("*", 9).String;
            A2.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            A2.Width = -2;
            frmVariantenAuswahl.lstView.Columns.Add(A2);

            System.Windows.Forms.ColumnHeader A3 = new System.Windows.Forms.ColumnHeader();
            A3.Text = "Auspr.";
            A3.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            A3.Width = -2;
            frmVariantenAuswahl.lstView.Columns.Add(A3);

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            LoadVariantenInForm(frmVariantenAuswahl);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            // Preselecting the first item lets OK return the first row without the user tapping an
            // entry.
            if (frmVariantenAuswahl.lstView.Items.Count > 0)
                frmVariantenAuswahl.lstView.Items[0].Selected = true;
            frmVariantenAuswahl.ShowDialog();
            int i = 0;
            // The out values are filled only on OK with a selection; any other result is returned
            // with empty and 0 values.
            if (frmVariantenAuswahl.DialogResult == DialogResult.OK && frmVariantenAuswahl.lstView.SelectedIndices.Count > 0)
            {
                i = frmVariantenAuswahl.lstView.SelectedIndices[0];
                if ( dtMdeArtikelVarianten != null && dtMdeArtikelVarianten.Rows.Count > 0 )
                {
                    // The list index equals the row index because LoadVariantenInForm adds exactly
                    // one item per row in table order; adding, skipping or sorting items would
                    // break this mapping.
                    System.Data.DataRow R = dtMdeArtikelVarianten.Rows[i];
                    ArtikelVariant.InitArtikelVariant( R );
                    artikelnummer = ArtikelVariant.Artikelnummer;
                    auspraegungID = ArtikelVariant.AuspraegungID;
                }
            }
            dlgRes = frmVariantenAuswahl.DialogResult;
            return dlgRes;
        }

        /// <summary>
        /// Fills the list in row order. The item text takes the first non-empty value among
        /// Bezeichnung, VariantBezeichnung and ArtikelBezeichnung. Example: a row from the queries
        /// above has no Bezeichnung column, so it shows the variant text, or the article
        /// description if the variant text is NULL.
        /// </summary>
        void LoadVariantenInForm(frmAuswahl frmVariantenAuswahl)
        {
            DataRow dataRow = null;
            string artikelnummer = string.Empty;
            int auspraegungID = 0;
            string artikelbezeichung = string.Empty;
            string artikelbezeichungVariante = string.Empty;
            string VariantBezeichnung = string.Empty;
            for (int x = 0; x < dtMdeArtikelVarianten.Rows.Count; x++)
            {
                dataRow = dtMdeArtikelVarianten.Rows[x];
                System.Windows.Forms.ListViewItem lviItem = new System.Windows.Forms.ListViewItem();

                // Direct casts: a NULL or differently typed value in either column throws here.
                artikelnummer = (string)dataRow["Artikelnummer"];
                auspraegungID = (int)dataRow["AuspraegungID"];
                if ( dataRow.Table.Columns.Contains("Bezeichnung") )
                    artikelbezeichung = dataRow.IsNull("Bezeichnung")?"":(string)dataRow["Bezeichnung"];
                if ( dataRow.Table.Columns.Contains("ArtikelBezeichnung") )
                    artikelbezeichungVariante = dataRow.IsNull("ArtikelBezeichnung")?"":(string)dataRow["ArtikelBezeichnung"];
                if ( dataRow.Table.Columns.Contains("VariantBezeichnung") )
                    VariantBezeichnung = dataRow.IsNull("VariantBezeichnung") ? "" : (string)dataRow["VariantBezeichnung"];
                if (!string.IsNullOrEmpty(artikelbezeichung))
                    lviItem.Text = artikelbezeichung;
                else if ( !string.IsNullOrEmpty(VariantBezeichnung ))
                    lviItem.Text = VariantBezeichnung;
                else if ( !string.IsNullOrEmpty(artikelbezeichungVariante))
                    lviItem.Text = artikelbezeichungVariante;

                // Sub-items follow the header order: article number second, AuspraegungID third.
                lviItem.SubItems.Add(artikelnummer);
                lviItem.SubItems.Add(auspraegungID.ToString());
                frmVariantenAuswahl.lstView.Items.Add(lviItem);
            }
        }
    }
}
