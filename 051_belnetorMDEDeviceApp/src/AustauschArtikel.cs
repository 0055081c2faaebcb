/*
 * Replaces a captured document position with a substitute article listed in the
 * abaAustauschArtikel table. PositionErsetzen first uses IstAustauschArtikel to count the matching
 * substitute rows. If there are any, it loads them with the query from getSql. When more than one
 * row comes back, the user picks one in a list dialog that openArtikelAuswahlForm builds and
 * LoadArtikelInForm fills. The row's MitArtikeltausch flag then decides the outcome: either the
 * captured position is kept and reconciled with an open position of _session.Sollbeleg, or it is
 * deleted and a new position is built on the open position's article. A null result means no
 * replacement happened.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Does no work of its own beyond the four collaborators handed to the constructor, which are
    /// used for database access, the current Mandant and the session's documents.
    /// </summary>
    class AustauschArtikel
      
    {
         DBManager _dbManager;
         Mandant _mandant;
         Session _session;
         Tools _tools;

         public AustauschArtikel(DBManager dbManager , Mandant mandant , Session session , Tools tools)
         {
             _dbManager = dbManager;
             _mandant = mandant;
             _session = session;
             _tools = tools;
         }
        /// <summary>
        /// Every early exit returns null: a null or non-Artikel position, no substitute rows, an
        /// article that is not initialized, a cancelled dialog, the user answering No, or, when
        /// articles are not exchanged, no open position for the substitute in Sollbeleg.
        /// </summary>
        public BelegPosition PositionErsetzen(BelegPosition istPosition)
        {
            if (istPosition == null) { return null; }
            if (istPosition.Typ != Enumerations.PositionTyp.Artikel) { return null; }
            // This cheap COUNT query runs before the join query, so positions without any
            // substitute entry leave here without loading a table.
            bool istAustausch = IstAustauschArtikel(_mandant.MandantID, istPosition.Artikelnummer, istPosition.AuspraegungID);
            if (!istAustausch) { return null; }
            Artikel istArtikel = istPosition.Artikel;
            // The AuspraegungID is copied onto the article only when the article exists and is
            // initialized; the null and initialization checks follow.
            if (istArtikel != null && istArtikel.IsInitialize) { istArtikel.AuspraegungID = istPosition.AuspraegungID; }
            if(istArtikel == null) {return null;}
            if (!istArtikel.IsInitialize)
            { 
                Messages.ZeigeMeldung(5141, "Artikel '" + istPosition.Artikelnummer + "' ist ");
                return null;
            }

             string sql = getSql(istPosition);
             DataTable dtAustauschArtikel = _dbManager.GetDataTable(sql, "abaAustauschArtikel");
            if (dtAustauschArtikel == null) { return null; }
            if (dtAustauschArtikel.Rows.Count == 0) { return null; }
            DataRow selectedRow = null;
            // With several candidates the dialog's index selects the row; this works because
            // LoadArtikelInForm adds list items in DataTable row order.
            if (dtAustauschArtikel.Rows.Count > 1)
            {
                int selectedIndices = -1;
                DialogResult selectedDialog =  openArtikelAuswahlForm(dtAustauschArtikel, out selectedIndices);
                if (selectedDialog == DialogResult.Cancel) { return null; }
                if (selectedIndices == -1) { return null; }
                selectedRow = dtAustauschArtikel.Rows[selectedIndices];

            }
            else if (dtAustauschArtikel.Rows.Count == 1)
            {
               selectedRow = dtAustauschArtikel.Rows[0];                      
            }


            // These casts expect the columns to be non-null. UmrechnungsfaktorBME is the only
            // column read here with a DBNull check, and a null becomes 0.
            string austauschArtikelnummer = (string)selectedRow["AustauschArtikelnummer"];
            int austauschAuspraegungID = (int)selectedRow["AustauschAuspraegungID"];
            short mitMeldung = (short)selectedRow["MitMeldung"];
            Artikel austauschArtikel = new Artikel(_dbManager, _tools, _mandant.MandantID , true);
            if (_dbManager.Konfiguration.Settings.Online) { austauschArtikel.ReadArtikelKHKByArtikelNummer(austauschArtikelnummer); }
            else { austauschArtikel.ReadArtikelKHKByArtikelNummer(austauschArtikelnummer); }
            // The message quotes the captured position's article number, not the substitute number
            // that could not be read.
            if (!austauschArtikel.IsInitialize)
            {
              Messages.ZeigeMeldung(5141, "Artikel '" + istPosition.Artikelnummer + "' ist ");
              return null;
            }
            austauschArtikel.AuspraegungID = austauschAuspraegungID;
            short mitArtikelTausch = (short)selectedRow["MitArtikeltausch"];
            decimal umrechnungsfaktorBME = selectedRow.IsNull("UmrechnungsfaktorBME") ? 0 : (decimal)selectedRow["UmrechnungsfaktorBME"];

            BelegPosition erfassteBelegPosition = null;
            BelegPosition offeneBelegPosition = null;
            // These values are saved before the branches because the non-exchange branch swaps
            // istPosition for a new object; they are written back onto the returned position at
            // the end.
            int hkl = istPosition.HerkunftsLPKennung;
            int zlk = istPosition.ZielLPKennung;
            int lpi = istPosition.LagerplatzID;
            // Exchange branch: the captured position itself is returned, and any open Sollbeleg
            // position for the substitute is folded into it.
            if (mitArtikelTausch == Enumerations.AbaBoolean.Ja)
            {
                if (mitMeldung == Enumerations.AbaBoolean.Ja)
                {
                   // The prompt gets the substitute number first and the captured number second;
                   // only an explicit No aborts.
                   DialogResult abfragen = Messages.ZeigeMeldung(5272 , new string[] {austauschArtikelnummer  , istPosition.Artikelnummer});
                    if (abfragen == DialogResult.No) { return null; }
                }
                // If the substitute already appears in Sollbeleg, its open position is found
                // first. That position is rewritten to the captured article with the conversion
                // factor and then dropped from the HT by its Index.
                if (_session.Sollbeleg.IstArtikelInBelegExist(austauschArtikelnummer, austauschAuspraegungID))
                {
                    offeneBelegPosition = _session.Sollbeleg.GetOffneneBelegposition(_session.aktuellerBeleg, austauschArtikelnummer, austauschAuspraegungID , null);
                    if (offeneBelegPosition != null)
                    {
                        // The open position's article is re-read from its own number, and its
                        // AuspraegungID is restored before it goes to PositionErsetzen.
                        if (offeneBelegPosition.Artikel.IsInitialize)
                        {
                            offeneBelegPosition.Artikel.ReadArtikelKHKByArtikelNummer(offeneBelegPosition.Artikelnummer);
                            offeneBelegPosition.Artikel.AuspraegungID = offeneBelegPosition.AuspraegungID;
                        }


                        _session.Sollbeleg.PositionErsetzen(offeneBelegPosition, istArtikel, umrechnungsfaktorBME);
                        _session.Sollbeleg.DeleteBelegPositionAusHT (offeneBelegPosition.Index);
                    }
                    // The out parameter overwrites offeneBelegPosition, so the check below depends
                    // on what CopyValuesFromSollPosition returns, not on the earlier lookup.
                    _session.aktuellerBeleg.CopyValuesFromSollPosition(istPosition, out offeneBelegPosition);
                }
                erfassteBelegPosition = istPosition;
                if (offeneBelegPosition != null)
                {
                    // Quantities come from ReferenzBelegPositionSoll, which must be set whenever
                    // an open position was returned.
                    erfassteBelegPosition.MengeBasis = erfassteBelegPosition.ReferenzBelegPositionSoll.MengeBasis;
                    erfassteBelegPosition.Menge = erfassteBelegPosition.ReferenzBelegPositionSoll.Menge;
                }
            }
            else
            {
                // Non-exchange branch: when the substitute has an open position, the captured
                // position is deleted. A new position on the open position's article replaces it,
                // with Menge set to the factor; for example, a factor of 12 gives Menge 12 and
                // MengeBasis = GetBasisMenge(12).
                if (_session.Sollbeleg.IstArtikelInBelegExist(austauschArtikelnummer, austauschAuspraegungID))
                {
                    // Without a Sollbeleg ResourcePosition the plain lookup is used; otherwise the
                    // lookup also gets the ResourcePositions of aktuellerBeleg and Sollbeleg.
                    if (_session.Sollbeleg.ResourcePosition == null && _session.Sollbeleg.ResourcePosition == null)
                    {
                    offeneBelegPosition = _session.Sollbeleg.GetOffneneBelegposition(_session.aktuellerBeleg, austauschArtikelnummer, austauschAuspraegungID , null);                        
                    }
                    else
                    {
                        offeneBelegPosition = _session.Sollbeleg.GetOffneneBelegposition(_session.aktuellerBeleg, _session.aktuellerBeleg.ResourcePosition, _session.Sollbeleg.ResourcePosition , austauschArtikelnummer, austauschAuspraegungID, null);
                    }
                    if (offeneBelegPosition != null)
                    {
                        if (!offeneBelegPosition.Artikel.IsInitialize)
                        {
                            offeneBelegPosition.Artikel.ReadArtikelKHKByArtikelNummer(offeneBelegPosition.Artikelnummer);
                            offeneBelegPosition.Artikel.AuspraegungID = offeneBelegPosition.AuspraegungID;
                        }
                        // The old position is removed by its Index before InitBelegPosition
                        // creates the new one in aktuellerBeleg.
                        _session.aktuellerBeleg.DeleteBelegPosition(istPosition.Index);
                        istPosition = null;
                        istPosition = _session.aktuellerBeleg.InitBelegPosition(offeneBelegPosition.Artikel);
                        istPosition.Menge = umrechnungsfaktorBME;
                        istPosition.MengeBasis = istPosition.GetBasisMenge(umrechnungsfaktorBME );
                        erfassteBelegPosition = istPosition;
                    }
                 
                }
            }

            if (erfassteBelegPosition != null) 
            { 
            erfassteBelegPosition.HerkunftsLPKennung = hkl;
            erfassteBelegPosition.ZielLPKennung = zlk;
            erfassteBelegPosition.LagerplatzID = lpi;
            
            }
            return erfassteBelegPosition;
        }
        /// <summary>
        /// Builds the candidate query for the position's article, AuspraegungID and Mandant. The
        /// INNER JOIN on KHKArtikel drops substitutes that have no article row, while the LEFT
        /// JOINs on the variant tables only feed the Bezeichnung text. The article number is quoted
        /// through Tools.Str2Sql and the numbers are inserted with ToString.
        /// </summary>
        private string getSql(BelegPosition istPosition)
        {
            string sql = string.Empty;
            sql =
            "SELECT " +
            "abaAustauschArtikel.Artikelnummer, " +
            "abaAustauschArtikel.AuspraegungID, " +
            "abaAustauschArtikel.AustauschArtikelnummer , " +
            "abaAustauschArtikel.AustauschAuspraegungID," +
            "UmrechnungsfaktorBME , " +
            "MitArtikeltausch," +
            "MitArtikeltauschText," +
            "MitMeldung," +
            "KHKArtikel.Matchcode , " +
            "KHKVarianten.BezAuspraegung1 + ' ' + KHKVariantenAuspraegungen.Auspraegung1 + ' ' + " + 
            "KHKVarianten.BezAuspraegung2 + ' ' + KHKVariantenAuspraegungen.Auspraegung2 as Bezeichnung " +

            "FROM " +
            "abaAustauschArtikel " +
            " LEFT JOIN KHKArtikelVarianten  ON (abaAustauschArtikel.Mandant\t      = KHKArtikelVarianten.Mandant and abaAustauschArtikel.AustauschArtikelnummer =  KHKArtikelVarianten.Artikelnummer and abaAustauschArtikel.AustauschAuspraegungID =  KHKArtikelVarianten.AuspraegungID) " +
            "INNER JOIN KHKArtikel  ON (abaAustauschArtikel.AustauschArtikelnummer =  KHKArtikel.Artikelnummer and abaAustauschArtikel.Mandant = KHKArtikel.Mandant) " +
            "LEFT JOIN KHKVariantenAuspraegungen  ON (KHKArtikelVarianten.AuspraegungID=KHKVariantenAuspraegungen.AuspraegungID AND KHKArtikelVarianten.Mandant=KHKVariantenAuspraegungen.Mandant) " +
            "LEFT JOIN  KHKVarianten  ON (KHKVarianten.Variante=KHKVariantenAuspraegungen.Variante AND KHKVarianten.Mandant=KHKVariantenAuspraegungen.Mandant) " +
            "WHERE " +
            "abaAustauschArtikel.Artikelnummer = " + Tools.Str2Sql(istPosition.Artikelnummer) + " AND " +
            "abaAustauschArtikel.AuspraegungID = " + istPosition.AuspraegungID.ToString() + " AND " +
            "abaAustauschArtikel.Mandant = " + _mandant.MandantID.ToString();  
            return sql;
        }
        /// <summary>
        /// Returns true when at least one row matches; for example, a count of 2 gives true. Any
        /// exception during the query leaves the count at 0 and so gives false.
        /// </summary>
        public  bool IstAustauschArtikel(Int16 mandant, string artikelnummer, int auspraegungID)
        {

          int anzahlEintrage = 0;
            bool istAustauschArtikel = false;

            string sql =
            "select COUNT(*) as [count] " +
            "from " +
            "abaAustauschArtikel " +
            "where " +
           " Artikelnummer = " + Tools.Str2Sql(artikelnummer) + " and " +
           "AuspraegungID = " + auspraegungID.ToString() + " and " +
           "Mandant = " + mandant.ToString();
            try
            {
                using (SqlCeDataReader dr = _dbManager.ExecuteReader(sql))
                {
                    // Only the first row of the single-row COUNT result is read, through the alias
                    // [count].
                    if (dr.Read()) { anzahlEintrage = (int)dr["count"]; }
                }
            }
            catch  
            {
            }
            if (anzahlEintrage > 0) { istAustauschArtikel = true; }
            return istAustauschArtikel;

        }
        /// <summary>
        /// Shows the candidates in a three-column modal list with the first row preselected.
        /// selectedIndices stays -1 unless the dialog ends with OK and a row is selected. An empty
        /// table returns DialogResult.None without opening the form.
        /// </summary>
        private DialogResult openArtikelAuswahlForm(DataTable dtAustauschArtikel, out int selectedIndices)
        {
            selectedIndices = -1;
            if (dtAustauschArtikel.Rows.Count == 0) { return DialogResult.None; }
            frmAuswahl artikelAustausch_Form = new frmAuswahl();
        
            ColumnHeader colArtikelnummer = new ColumnHeader();
            colArtikelnummer.Text = Strings.String("*", 8).String;
            colArtikelnummer.TextAlign = HorizontalAlignment.Left;
            // A width of -2 lets the list view size the column itself, while the second column
            // gets a fixed 50.
            colArtikelnummer.Width = -2;
            artikelAustausch_Form.lstView.Columns.Add(colArtikelnummer);
            ColumnHeader colMatchcode = new ColumnHeader();
            colMatchcode.Text = Strings.String("*", 247).String;
            colMatchcode.TextAlign = HorizontalAlignment.Left;
            colMatchcode.Width = 50;
            artikelAustausch_Form.lstView.Columns.Add(colMatchcode);
            ColumnHeader colBEZ = new ColumnHeader();
            colBEZ.Text = Strings.String("*", 77).String;
            colBEZ.TextAlign = HorizontalAlignment.Left;
            colBEZ.Width = -2;
            artikelAustausch_Form.lstView.Columns.Add(colBEZ);

            artikelAustausch_Form.Text = Strings.String("*", 344).String;
            artikelAustausch_Form.lstView.View = View.Details;
            artikelAustausch_Form.lstView.CheckBoxes = false;
            artikelAustausch_Form.lstView.FullRowSelect = true;
           
            // The wait cursor is shown only while the items are added and is reset before the
            // dialog opens.
            Cursor.Current = Cursors.WaitCursor;
            LoadArtikelInForm(artikelAustausch_Form, dtAustauschArtikel);
            Cursor.Current = Cursors.Default;
            if (artikelAustausch_Form.lstView.Items.Count > 0)
            {
                artikelAustausch_Form.lstView.Items[0].Selected = true;
            }

            artikelAustausch_Form.ShowDialog();
            if (artikelAustausch_Form.DialogResult == DialogResult.OK && artikelAustausch_Form.lstView.SelectedIndices.Count != 0)
            {
                selectedIndices = artikelAustausch_Form.lstView.SelectedIndices[0];
               
            }

            return artikelAustausch_Form.DialogResult;
        }
        /// <summary>
        /// Adds one item per row, in table order. The item text is AustauschArtikelnummer, followed
        /// by sub-items Bezeichnung and then Matchcode, with DBNull shown as empty text.
        /// </summary>
        private void LoadArtikelInForm(frmAuswahl frm, DataTable dt)
        {
            
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                ListViewItem lvitem = new ListViewItem();
                string artikel = (string)dt.Rows[i]["AustauschArtikelnummer"];
                string beschreibung = dt.Rows[i].IsNull("Bezeichnung") ? string.Empty : (string)dt.Rows[i]["Bezeichnung"];
                string matchcode = dt.Rows[i].IsNull("Matchcode") ? string.Empty : (string)dt.Rows[i]["Matchcode"];


                lvitem.Text = artikel;
                lvitem.SubItems.Add(beschreibung);
                lvitem.SubItems.Add(matchcode);

                frm.lstView.Items.Add(lvitem);
            }
        }

    }


}
