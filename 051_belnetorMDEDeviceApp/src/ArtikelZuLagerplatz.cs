/*
 * Builds document positions from the stock on one storage slot, for either of two modes set on the
 * current document type: a single article, or whole pallets of an article. Both paths load the
 * slot's stock grouped by article and variant, let the user pick one row when there are several,
 * and check the article against the target document when the document type has one. The article
 * path sets the quantity and, where batch tracking requires it, the batch. The pallet path loads
 * the pallets on the slot that hold the chosen article and adds one position per pallet picked.
 * Query results are cached in fields, so each dialog reads data that the matching query method
 * must have loaded just before.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlServerCe;
using System.Windows.Forms;

using belnetor.MDE.Interface;


namespace belnetor.MDE.Device.App
{
    internal class ArtikelZuLagerplatz
    {
        /// <summary>
        /// Supplies the current document, its type settings and the optional target document that
        /// the creation paths check against.
        /// </summary>
        public Session _session;
        public DBManager _dbManager;
        public int _lagerplatzID;
        /// <summary>
        /// Holds the last slot stock result from GetLagerBestand; it is null until that call and
        /// again if the call returns nothing, and getArtikelLagerBestand reads it without
        /// reloading.
        /// </summary>
        public DataSet _dsArtikelLagerplatzbestaende;
        /// <summary>
        /// Holds the last pallet list from GetPalettenZuArtikel; OpenPalettenAuswahlDialog fills
        /// its list from this field, so the selected indexes refer to rows of this table.
        /// </summary>
        public DataTable _dtPalettenZuArtikel;
        public short _mandant;
        public Tools _tools;


        /// <summary>
        /// Stores the dependencies and the slot that both creation paths use; nothing is queried
        /// until a creation method runs.
        /// </summary>
        public ArtikelZuLagerplatz(
            short mandant, Session sesion, DBManager dbManager, Tools tools, int lagerplatzID)
        {
            _mandant = mandant;
            _session = sesion;
            _dbManager = dbManager;
            _tools = tools;
            _lagerplatzID = lagerplatzID;
            _dsArtikelLagerplatzbestaende = null;
            _dtPalettenZuArtikel = null;
        }

        /// <summary>
        /// Clears the cached result first, so a failed load leaves null rather than the previous
        /// slot's rows; the table comes back under the name KHKLagerplatzbestaende.
        /// </summary>
        public DataSet GetLagerBestand(int lagerplatzID)
        {
            _dsArtikelLagerplatzbestaende = null;

            string query = getQuery2LagerBestand(_mandant, lagerplatzID);
            Cursor.Current = Cursors.WaitCursor;
            _dsArtikelLagerplatzbestaende =
                _dbManager.GetDataSetFromPublisher(query, "KHKLagerplatzbestaende");
            Cursor.Current = Cursors.Default;
            return _dsArtikelLagerplatzbestaende;
        }
        /// <summary>
        /// Loads the pallets holding one article variant on the slot and caches them for the pallet
        /// dialog, returning the same table.
        /// </summary>
        public DataTable GetPalettenZuArtikel(string artikelnummer, int auspraegungID, int lagerplatzID)
        {
            Cursor.Current = Cursors.WaitCursor;

            string query = getQuery2paletteZuArtikel(_mandant, artikelnummer, auspraegungID, lagerplatzID);
            _dtPalettenZuArtikel = _dbManager.GetDataTable(query, "abaPaletten");
            Cursor.Current = Cursors.Default;
            return _dtPalettenZuArtikel;
        }
        /// <summary>
        /// Only checks that a batch stock result came back; if it is null a message is shown and
        /// false is returned, and the callers then drop the position they just created.
        /// </summary>
        public bool LagerBestandChargenAnfordern(Artikel artikel, int lagerID)
        {
            bool result = true;
            DataSet dsArtikelCharge = artikel.GetLagerBestandChargen(lagerID);
            if (dsArtikelCharge == null)
            {
                Messages.ZeigeMeldung(5098, "");
                result = false;
            }
            return result;
        }
        /// <summary>
        /// Builds a union of two grouped selects over the slot's stock for one client, joined to
        /// the slot, the article and the variant tables, so that each row carries the summed stock
        /// and the unit, factor and decimal place data that SetMenge needs.
        /// </summary>
        private string getQuery2LagerBestand(short mandant, int lagerPlatzID)
        {
            string query;
            // The first branch takes only stock rows with no pending booking ID (null or 0); the
            // second joins with IDSchwebendeBuchung > 0, so each article and variant can appear
            // once per branch. Client and slot are numbers put into the text with ToString.
            query = " (Select KHKLagerplatzbestaende.PlatzID, " +
                "KHKLagerplaetze.Kurzbezeichnung, " +
            "KHKLagerplatzbestaende.Artikelnummer , " +
            " KHKLagerplatzbestaende.AuspraegungID, " +
            " SUM(Bestand) as Bestand, " +
            "KHKArtikel.Bezeichnung1, KHKArtikel.Lagermengeneinheit, " +
            "KHKArtikel.UmrechnungsFaktorLME, " +
            "KHKArtikel.DezimalstellenLager, " +
            "KHKArtikel.DezimalstellenBasis, " +
            "Verfuegbarkeit " +
            "From KHKLagerplatzbestaende " +
            "INNER JOIN KHKLagerplaetze ON " +
                "((KHKLagerplatzbestaende.PlatzID = KHKLagerplaetze.PlatzID) AND" +
                "(KHKLagerplatzbestaende.MANDant = KHKLagerplaetze.MANDant)) " +
            "INNER JOIN KHKArtikel ON " +
                "((KHKLagerplatzbestaende.Artikelnummer = KHKArtikel.Artikelnummer) AND" +
                "(KHKLagerplatzbestaende.MANDant = KHKArtikel.MANDant)) " +
            "INNER JOIN KHKArtikelVarianten ON " +
                "((KHKLagerplatzbestaende.AuspraegungID = KHKArtikelVarianten.AuspraegungID) AND" +
                "(KHKLagerplatzbestaende.MANDant = KHKArtikelVarianten.MANDant)) " +
            "Where " +
            " KHKArtikelVarianten.Artikelnummer = KHKLagerplatzbestaende.Artikelnummer " +
            "AND (IDSchwebendeBuchung Is Null or IDSchwebendeBuchung = 0) " +
            "AND KHKLagerplatzbestaende.Mandant = " + mandant.ToString() +
            " AND KHKLagerplatzbestaende.PlatzID = " + lagerPlatzID.ToString() +
            " GROUP BY  KHKLagerplatzbestaende.PlatzID, " +
            " KHKLagerplaetze.Kurzbezeichnung, " +
            " KHKLagerplatzbestaende.Artikelnummer , " +
            " KHKLagerplatzbestaende.AuspraegungID, " +
            " KHKArtikel.Bezeichnung1, KHKArtikel.Lagermengeneinheit, " +
            " KHKArtikel.UmrechnungsFaktorLME, " +
            " KHKArtikel.DezimalstellenLager, " +
            " KHKArtikel.DezimalstellenBasis," +
            " Verfuegbarkeit) " +

            " UNION" +

            " (Select KHKLagerplatzbestaende.PlatzID, " +
            " KHKLagerplaetze.Kurzbezeichnung, " +
            " KHKLagerplatzbestaende.Artikelnummer , " +
            " KHKLagerplatzbestaende.AuspraegungID, " +
            " SUM(Bestand) as Bestand, " +
            " KHKArtikel.Bezeichnung1, KHKArtikel.Lagermengeneinheit, " +
            " KHKArtikel.UmrechnungsFaktorLME, " +
            " KHKArtikel.DezimalstellenLager, " +
            " KHKArtikel.DezimalstellenBasis," +
            " Verfuegbarkeit " +
            " From KHKLagerplatzbestaende " +
            "INNER JOIN KHKLagerplaetze ON " +
                "((KHKLagerplatzbestaende.PlatzID = KHKLagerplaetze.PlatzID) AND" +
                "(KHKLagerplatzbestaende.MANDant = KHKLagerplaetze.MANDant)) " +
            "INNER JOIN KHKArtikel ON " +
                "((KHKLagerplatzbestaende.Artikelnummer = KHKArtikel.Artikelnummer) AND" +
                "(KHKLagerplatzbestaende.Mandant = KHKArtikel.Mandant)) " +
            "INNER JOIN KHKArtikelVarianten ON " +
                "((KHKLagerplatzbestaende.AuspraegungID = KHKArtikelVarianten.AuspraegungID) AND" +
                "(KHKLagerplatzbestaende.Mandant = KHKArtikelVarianten.Mandant)) " +

            " AND IDSchwebendeBuchung > 0 " +
            " Where " +
            " KHKArtikelVarianten.Artikelnummer = KHKLagerplatzbestaende.Artikelnummer " +
            "AND KHKLagerplatzbestaende.Mandant = " + mandant.ToString() +
            " AND KHKLagerplatzbestaende.PlatzID  = " + lagerPlatzID.ToString() +
            " GROUP BY KHKLagerplatzbestaende.PlatzID, " +
            " KHKLagerplaetze.Kurzbezeichnung, " +
            " KHKLagerplatzbestaende.Artikelnummer , " +
            " KHKLagerplatzbestaende.AuspraegungID, " +
            " KHKArtikel.Bezeichnung1, KHKArtikel.Lagermengeneinheit, " +
            " KHKArtikel.UmrechnungsFaktorLME, " +
            " KHKArtikel.DezimalstellenLager, " +
            " KHKArtikel.DezimalstellenBasis," +
            " Verfuegbarkeit) " +
            " ORDER BY KHKLagerplatzbestaende.PlatzID";
            // Rows come back ordered by slot ID only; since one slot is queried, the order among
            // articles is left to the server.
            return query;
        }

        /// <summary>
        /// Selects the batch lines of active, in-stock, undeleted pallets on the slot that hold a
        /// positive quantity of the given article variant; the article number is passed through
        /// Tools.Str2Sql and the numbers with ToString.
        /// </summary>
        private string getQuery2paletteZuArtikel(short mandant, string artikel, int auspraegungID, int lagerplatzID)
        {
            string query = "";

            // Left joins keep pallet lines without batch rows, which then return null batch,
            // quantity and expiry; style 104 formats the expiry as dd.mm.yyyy text, and
            // READUNCOMMITTED reads without waiting on locks held by other writers.
            query = "select " + 
            "abaPaletten.Versandeinheit, abaPalettenPosChargen.Menge, " +
            "abaPalettenPosChargen.Charge, " +
            "convert(nvarchar, KHKChargen.Verfallsdatum, 104) as MHD, " +
            "abaPaletten.Belegjahr " +

            "from abaPaletten WITH(READUNCOMMITTED) " +
            "inner join abaPalettenPos WITH(READUNCOMMITTED) on abaPaletten.Mandant = abaPalettenPos.Mandant " +
            " and abaPaletten.Versandeinheit = abaPalettenPos.Versandeinheit " +
            " and abaPaletten.Belegjahr = abaPalettenPos.Belegjahr " +

            " left join abaPalettenPosChargen WITH(READUNCOMMITTED) on abaPalettenPos.Mandant = abaPalettenPosChargen.Mandant " +
            " and abaPalettenPos.Versandeinheit = abaPalettenPosChargen.Versandeinheit " +
            " and abaPalettenPos.Belegjahr = abaPalettenPosChargen.Belegjahr " +
            " and abaPalettenPos.StID = abaPalettenPosChargen.StID " +

            " left join KHKChargen WITH(READUNCOMMITTED) on abaPalettenPos.Artikelnummer = KHKChargen.Artikel " +
            " and abaPalettenPosChargen.Charge = KHKChargen.Charge " +
            " and abaPalettenPosChargen.Mandant = KHKChargen.Mandant " +
            " and abaPalettenPos.AuspraegungID = KHKChargen.AuspraegungID" +

            "  where abaPaletten.IstInBestand = -1" +
            " and abaPaletten.Aktiv = -1" +
            " and abaPaletten.IstGeloescht = 0" +
            " and abaPalettenPos.MengeHandelseinheiten > 0 " +
            " and abaPaletten.LagerplatzID = " + lagerplatzID.ToString() +
            " and abaPalettenPos.Artikelnummer = " + Tools.Str2Sql(artikel) + 
            " and abaPalettenPos.AuspraegungID = " + auspraegungID.ToString() +
            " order by KHKChargen.Verfallsdatum, abaPaletten.Herstellungsdatum " ;

            // Ordered by expiry date and then production date, so the earliest expiring pallet is
            // the first row in the pallet dialog.
            return query;
        }



        /// <summary>
        /// Shows the slot stock rows in a single-select list and returns the dialog result;
        /// SelectedIndex stays -1 unless the user confirmed with OK and a row was selected. The
        /// index is a row index into dtArtikelBestand.
        /// </summary>
        public DialogResult OpenArtikelAuswahlDialog(DataTable dtArtikelBestand, out int SelectedIndex)
        {
            SelectedIndex = -1;
            string headerArtikelnummer = "Artikel";
            // These header texts come from the Strings lookup by number; only the article column
            // uses a fixed text, and that column is hidden.
            string headerBestand = Strings.String("*", 8).String;
            string headerBezeichnung = Strings.String("*", 282).String;
            string headerEinheit = Strings.String("*", 240).String;
            string headerAuspraegungID = Strings.String("*", 283).String;
            string headerPlatz = Strings.String("*", 247).String;
            frmAuswahl newFrm = new frmAuswahl();
            newFrm.Text = "";
            newFrm.lstView.View = View.Details;
            newFrm.lstView.CheckBoxes = false;
            newFrm.lstView.FullRowSelect = true;
            // The first column has width 0, so the article number is kept in Text but hidden. The
            // remaining headers match the sub-items getItem2ArtikelBestand adds, which start
            // with the stock.
            newFrm.lstView.Columns.Add(headerArtikelnummer, 0, HorizontalAlignment.Left);
            newFrm.lstView.Columns.Add(headerBestand, -2, HorizontalAlignment.Left);            
            newFrm.lstView.Columns.Add(headerBezeichnung, -2, HorizontalAlignment.Left);
            newFrm.lstView.Columns.Add(headerEinheit, -2, HorizontalAlignment.Left);
            newFrm.lstView.Columns.Add(headerAuspraegungID, -2, HorizontalAlignment.Left);
            newFrm.lstView.Columns.Add(headerPlatz, -2, HorizontalAlignment.Left);

            Cursor.Current = Cursors.WaitCursor;

            LoadAuswahlForm2ArtikelBestand(newFrm, dtArtikelBestand);

            Cursor.Current = Cursors.Default;


            // Preselects the first row so that OK with no further tap still returns index 0.
            if (newFrm.lstView.Items.Count > 0)
            {
                newFrm.lstView.Items[0].Selected = true;
            }
            newFrm.ShowDialog();
            if (newFrm.DialogResult == DialogResult.OK && newFrm.lstView.SelectedIndices.Count > 0)
            {
                SelectedIndex = newFrm.lstView.SelectedIndices[0];
            }
            return newFrm.DialogResult;
        }
        /// <summary>
        /// Shows the cached pallet rows with check boxes and returns every checked row index,
        /// whatever the dialog result; callers must still check that the result is OK before using
        /// the list.
        /// </summary>
        public DialogResult OpenPalettenAuswahlDialog(Artikel artikel, out List<int> selectedIndexes)
        {            
            selectedIndexes = new List<int>();
            string headerVE = "VE";
            string headerMenge = "Menge";
            string headerCharge = "Charge";
            string headerMHD = "Verfallsdatum";
            string headerBelegjahr = "Belegjahr";
            frmPalettenZuArtikelAuswahl newFrm = new frmPalettenZuArtikelAuswahl();
            
            newFrm.Text = "";
            newFrm.lstView.View = View.Details;
            newFrm.lstView.CheckBoxes = true;
            newFrm.lstView.FullRowSelect = true;
            newFrm.lstView.Columns.Add(headerVE, -2, HorizontalAlignment.Left);
            newFrm.lstView.Columns.Add(headerMenge, -2, HorizontalAlignment.Left);
            newFrm.lstView.Columns.Add(headerCharge, -2, HorizontalAlignment.Left);
            newFrm.lstView.Columns.Add(headerMHD, -2, HorizontalAlignment.Left);            
            newFrm.lstView.Columns.Add(headerBelegjahr, -2, HorizontalAlignment.Left);
            // A variant ID of 0 means no variant, so only the article number is shown; otherwise
            // the label reads, for example, A100:7.
            if(artikel.AuspraegungID != 0)
            {
                newFrm.lblArtikel.Text = artikel.Artikelnummer + ":" + artikel.AuspraegungID;
            }
            else
            {
                newFrm.lblArtikel.Text = artikel.Artikelnummer;
            }
            
            newFrm.lblMatchcode.Text = artikel.Matchcode;

            Cursor.Current = Cursors.WaitCursor;

            // Reads _dtPalettenZuArtikel, so GetPalettenZuArtikel must run for the same article
            // before this dialog opens.
            loadAuswahlForm2ArtikelZupaletten(newFrm, _dtPalettenZuArtikel);

            Cursor.Current = Cursors.Default;


            if (newFrm.lstView.Items.Count > 0)
            {
                newFrm.lstView.Items[0].Selected = true;
            }
            newFrm.ShowDialog();
            // Indexes follow the order in which rows were added, which matches the row order of
            // the cached table.
            foreach (ListViewItem item in newFrm.lstView.Items)
            {
                if (item.Checked)
                {
                    selectedIndexes.Add(item.Index);
                }
            }
 
            return newFrm.DialogResult;
        }

        /// <summary>
        /// Wraps the article mode path: on any exception the message and stack trace are shown and
        /// logged, and null is returned, as it is when the document type is not in article mode.
        /// </summary>
        public BelegPosition ErzeugeBelegPosition()
        {
            BelegPosition result = null;
            try
            {
                result = erzeugeBelegPosition();
            }
            catch (Exception ex)
            {
                result = null;
                System.Windows.Forms.MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
                Tools.SaveErrLog(ex.Message + "\n" + ex.StackTrace + "\n" + ex.InnerException);
            }

            return result;
        }

        /// <summary>
        /// Same wrapper for the pallet mode path; null means an exception or a different mode,
        /// while an empty list means the path stopped early.
        /// </summary>
        public List<BelegPosition> ErzeugeBelegPositionen()
        {
            List<BelegPosition> result = new List<BelegPosition>();
            try
            {
                result = erzeugeBelegPositionen();
            }
            catch (Exception ex)
            {
                result = null;
                System.Windows.Forms.MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
                Tools.SaveErrLog(ex.Message + "\n" + ex.StackTrace + "\n" + ex.InnerException);
            }

            return result;
        }

        private BelegPosition erzeugeBelegPosition()
        {
            // Only the Artikel mode builds a single position here; any other mode returns null
            // without touching the database.
            if (_session.aktuellerBeleg.Belegart.ArtikelZuLagerplatzModus != Enumerations.BelegArt_ArtikelZuLagerplatzModus.Artikel)
            {
                return null;
            }
            return erzeugeBelegPositionArtikel();
        }

        private List<BelegPosition> erzeugeBelegPositionen()
        {
            // Only the PalettenZuArtikel mode builds pallet positions; any other mode returns
            // null.
            if (_session.aktuellerBeleg.Belegart.ArtikelZuLagerplatzModus != Enumerations.BelegArt_ArtikelZuLagerplatzModus.PalettenZuArtikel)
            {
                return null;
            }
            return erzeugeBelegPositionPalette();
        }

        /// <summary>
        /// Loads the slot stock, picks one row (directly when there is exactly one, through the
        /// dialog when there are several), reads and checks the article, creates the position on
        /// the slot, sets its quantity and, on target documents, its batch. Each failure returns
        /// null, and once the position exists it is deleted from the document before returning.
        /// </summary>
        private BelegPosition erzeugeBelegPositionArtikel()
        {
            int selectedIndex;
            DataTable dtArtikelBestand = null;
            DataRow drLagerbestand = null;
            BelegPosition result = null;
            // The return value is ignored; the result is read from the field the call fills.
            GetLagerBestand(_lagerplatzID);

            // A null result ends without a message; an empty result shows message 5154 with the
            // slot ID.
            if (_dsArtikelLagerplatzbestaende == null) { return result; }
            if (_dsArtikelLagerplatzbestaende.Tables[0].Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5154, _lagerplatzID.ToString());
                return result;
            }
            if (_dsArtikelLagerplatzbestaende.Tables[0].Rows.Count > 1)
            {
                dtArtikelBestand = _dsArtikelLagerplatzbestaende.Tables[0];
                DialogResult dlgResult = OpenArtikelAuswahlDialog(dtArtikelBestand, out selectedIndex);
                if (dlgResult != DialogResult.OK || selectedIndex == -1)
                {
                    return result;
                }
                drLagerbestand = dtArtikelBestand.Rows[selectedIndex];
            }
            else if (_dsArtikelLagerplatzbestaende.Tables[0].Rows.Count == 1)
            {
                drLagerbestand = _dsArtikelLagerplatzbestaende.Tables[0].Rows[0];
            }
            if (drLagerbestand == null)
            {
                return result;
            }
            Artikel khkArtikel = new Artikel(_dbManager, _tools, _mandant, false);
            // Nulls become an empty article number and variant 0, the same defaults used when the
            // dialog rows are built.
            string artikelnummer = drLagerbestand.IsNull("Artikelnummer") ? "" : (string)drLagerbestand["Artikelnummer"];
            int auspraegungID = drLagerbestand.IsNull("AuspraegungID") ? 0 : (int)drLagerbestand["AuspraegungID"];
            // The article is only read from the database when online; otherwise it stays as
            // constructed, and IsInitialize decides below whether creation goes on.
            if (_dbManager.Konfiguration.Settings.Online == true)
            {
                khkArtikel.ReadArtikelKHKByArtikelNummer(artikelnummer);
            }
            if (khkArtikel.IsInitialize == false)
            {
                Messages.ZeigeMeldung(5066, artikelnummer);
                return result;
            }
            // On target documents the article must be part of the target, or the user must accept
            // it, before any position is created.
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
            {
                if (!chekArtikel2Sollbeleg(artikelnummer, auspraegungID))
                {
                    return result;
                }
            }
            // The variant from the stock row is set after the read, so the position is created for
            // the variant that was picked.
            khkArtikel.AuspraegungID = auspraegungID;

            result = _session.aktuellerBeleg.InitBelegPosition(khkArtikel);
            // The first call fills dummyLp from the slot ID given as both source and target, and
            // the second applies it to the position.
            Structurs.LagerPosition dummyLp = new Structurs.LagerPosition();
            result.SetLagerPlatz(false, _lagerplatzID, _lagerplatzID, ref dummyLp);
            result.SetLagerPlatz(dummyLp);
            // SetMenge may null result after the position was created, so that position is
            // removed from the document before returning, as on the batch failure path below.
            BelegPosition erzeugtePosition = result;
            SetMenge(drLagerbestand, khkArtikel, ref result);
            if (result == null)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(erzeugtePosition.Index);
                return result;
            }
            Cursor.Current = Cursors.WaitCursor;
            // The batch stock of the article on this slot is loaded here; SetCharge below reads it
            // from khkArtikel.ArtikelLagerplatzbestaendeChargen.
            bool LagerBestandChargenExist = LagerBestandChargenAnfordern(khkArtikel, _lagerplatzID);
            Cursor.Current = Cursors.Default;
            if (!LagerBestandChargenExist)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(result.Index);
                result = null;
                return result;
            }
            // nur auf Sollbelege beim Nachweis prüfen
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true && result.Chargenpflicht != 0)
            {
                // Foreign batches with a suggestion are set for sales, purchase, stock movement
                // and inventory documents; own batches below only for sales and purchase
                // documents.
                if (result.Chargenpflicht == Enumerations.BelegArt_Chargenpflicht.FremdeChargeMitVorschlag)
                {
                    if (_session.aktuellerBeleg.Belegart.IstVKBeleg ||
                        _session.aktuellerBeleg.Belegart.IstEKBeleg ||
                        _session.aktuellerBeleg.Belegart.IstLagerbewegung ||
                        _session.aktuellerBeleg.Belegart.IstInventur
                        )
                    {

                        SetCharge(khkArtikel.ArtikelLagerplatzbestaendeChargen, ref result);
                        if (result == null) { return result; }
                    }
                }

                if (result.Chargenpflicht != 0 && result.Chargenpflicht == Enumerations.BelegArt_Chargenpflicht.ChargeEigener)
                {
                    if (_session.aktuellerBeleg.Belegart.IstVKBeleg ||
                        _session.aktuellerBeleg.Belegart.IstEKBeleg)
                    {
                        SetCharge(khkArtikel.ArtikelLagerplatzbestaendeChargen, ref result);
                        if (result == null) { return result; }
                    }
                }
            }


            return result;
        }
        /// <summary>
        /// Follows the same stock and article steps as the article path, then lists the pallets on
        /// the slot holding the chosen variant. Several pallet rows open the check box dialog, one
        /// row is taken directly, and none shows message 5322. Each pallet yields one position
        /// placed on the slot.
        /// </summary>
        private List<BelegPosition> erzeugeBelegPositionPalette()
        {
            DataTable dtArtikelBestand = null;
            DataRow drLagerbestand = null;
            List<BelegPosition> result = new List<BelegPosition>();
            BelegPosition blpos = null;
            
            GetLagerBestand(_lagerplatzID);
            if (_dsArtikelLagerplatzbestaende == null)
            {
                return result;
            }
            if (_dsArtikelLagerplatzbestaende.Tables[0].Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5154, _lagerplatzID.ToString());
                return result;
            }
            int selectedIndex;
            if (_dsArtikelLagerplatzbestaende.Tables[0].Rows.Count > 1)
            {
                dtArtikelBestand = _dsArtikelLagerplatzbestaende.Tables[0];
                selectedIndex = -1;
                DialogResult dlgResult = OpenArtikelAuswahlDialog(dtArtikelBestand, out selectedIndex);
                if (dlgResult != DialogResult.OK || selectedIndex == -1)
                {
                    return result;
                }
                drLagerbestand = dtArtikelBestand.Rows[selectedIndex];
            }
            else if (_dsArtikelLagerplatzbestaende.Tables[0].Rows.Count == 1)
            {
                drLagerbestand = _dsArtikelLagerplatzbestaende.Tables[0].Rows[0];
            }
            if (drLagerbestand == null)
            {
                return result;
            }

            Artikel khkArtikel = new Artikel(_dbManager, _tools, _mandant, false);
            string artikelnummer = drLagerbestand.IsNull("Artikelnummer") ? "" : (string)drLagerbestand["Artikelnummer"];
            int auspraegungID = drLagerbestand.IsNull("AuspraegungID") ? 0 : (int)drLagerbestand["AuspraegungID"];
            if (_dbManager.Konfiguration.Settings.Online == true)
            {
                khkArtikel.ReadArtikelKHKByArtikelNummer(artikelnummer);
            }
            if (khkArtikel.IsInitialize == false)
            {
                Messages.ZeigeMeldung(5066, artikelnummer);
                return result;
            }
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
            {
                if (!chekArtikel2Sollbeleg(artikelnummer, auspraegungID))
                {
                    return result;
                }
            }
            khkArtikel.AuspraegungID = auspraegungID;

            long ve = 0;
            short belegjahr = 0;
            // This call must come before OpenPalettenAuswahlDialog, which reads the table it
            // caches.
            DataTable dtPaletten = GetPalettenZuArtikel(artikelnummer, auspraegungID, _lagerplatzID);
            List<Palette> paletten = null;
            if (dtPaletten != null && dtPaletten.Rows.Count > 1)
            {
                List<int> palettenselectedIndexes = new List<int>();
                DialogResult dlgResult = OpenPalettenAuswahlDialog(khkArtikel, out palettenselectedIndexes);
                // Cancel or an empty selection returns null, not an empty list, so callers see the
                // same value as for a wrong mode.
                if (dlgResult != DialogResult.OK || palettenselectedIndexes.Count == 0)
                {
                    return null;
                }
                if (dlgResult == DialogResult.OK && palettenselectedIndexes.Count > 0)
                {
                    paletten = getPaletten(dtPaletten, palettenselectedIndexes);
                }
            }
            else if (dtPaletten != null && dtPaletten.Rows.Count == 1)
            {
                // The casts need the columns typed as long and short; a different type throws, and
                // the public wrapper then reports the error and returns null.
                ve = (long)dtPaletten.Rows[0]["Versandeinheit"];
                belegjahr = (short)dtPaletten.Rows[0]["Belegjahr"];
                paletten = getPalette(ve, belegjahr);

            }
            else
            {
                Messages.ZeigeMeldung(5322, khkArtikel.Artikelnummer);
                return null;
            }

            if (paletten == null)
            {
                return result;
            }
            if (paletten.Count == 0)
            {
                return result;
            }
            // InitBelegPosition returns a list for each pallet; only its first entry is kept and
            // placed on the slot.
            for (int i = 0; i < paletten.Count; i++)
            {
                List<BelegPosition> palBpliste = _session.aktuellerBeleg.InitBelegPosition(paletten[i]);
                if (palBpliste.Count > 0)
                    blpos = palBpliste[0];

                if (blpos != null)
                {
                    Structurs.LagerPosition dummyLp = new Structurs.LagerPosition();
                    blpos.SetLagerPlatz(false, _lagerplatzID, _lagerplatzID, ref dummyLp);
                    blpos.SetLagerPlatz(dummyLp);
                    result.Add(blpos);
                }
            }


            return result;
        }

        /// <summary>
        /// Turns checked row indexes into pallets, reading each pallet only once: a pallet with two
        /// batches yields two rows with the same unit and year, so checking both rows, for example
        /// indexes 0 and 1, still gives one Palette.
        /// </summary>
        private List<Palette> getPaletten(DataTable dtPaletten, List<int> selectedIndexes)
        {
            List<Palette> result = new List<Palette>();
            if (selectedIndexes.Count == 0)
            {
                return result;
            }

            for (int i = 0; i < selectedIndexes.Count; i++)
            {
                int index = selectedIndexes[i];
                // Indexes must be valid row indexes of dtPaletten; they come from the dialog,
                // whose items follow the same table's row order.
                long ve = (long)dtPaletten.Rows[index]["Versandeinheit"];
                short belegjahr = (short)dtPaletten.Rows[index]["Belegjahr"];
                bool isExist = false;
                for (int j = 0; j < result.Count; j++)
                {
                    if (result[j].Versandeinheit == ve && result[j].BelegJahr == belegjahr)
                    {
                        isExist = true;
                        break;
                    }
                }

                if (!isExist)
                {
                    Palette pal = new Palette(_session.Mandant, _dbManager, _tools, _session);
                    pal.ReadPaletteFromDB2(ve, belegjahr);
                    result.Add(pal);
                }
            }
            return result;
        }
        /// <summary>
        /// Wraps a single pallet read in a list so both cases share the position loop; the read
        /// result is not checked here.
        /// </summary>
        private List<Palette> getPalette(long ve, short belegjahr)
        {
            List<Palette> result = new List<Palette>();

            Palette pal = new Palette(_session.Mandant, _dbManager, _tools, _session);
            pal.ReadPaletteFromDB2(ve, belegjahr);
            result.Add(pal);

            return result;
        }

        /// <summary>
        /// Returns true when the article variant is in the target document, or when it is not but
        /// wrong articles are allowed and the user does not answer No to message 5053. Otherwise
        /// false; on a non-target document it also returns false.
        /// </summary>
        private bool chekArtikel2Sollbeleg(string Artikelnummer, int auspraegungID)
        {
            bool result = true;
            bool ArtikelExist = true;
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return false;
            }
            if (!_session.Sollbeleg.IstArtikelInBelegExist(Artikelnummer, auspraegungID))
            {
                ArtikelExist = false;
            }
            if (!ArtikelExist)
            {
                if (_session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig)
                {
                    // The variant is appended only when set when asking; the rejection message
                    // below always appends it, so article A100 without variant is shown as A100:0.
                    if (auspraegungID != 0)
                    {
                        Artikelnummer = Artikelnummer + ":" + auspraegungID;
                    }
                    if (Messages.ZeigeMeldung(5053, Artikelnummer) == DialogResult.No)
                    {
                        result = false;
                    }
                }
                else
                {
                    Artikelnummer = Artikelnummer + ":" + auspraegungID;
                    Messages.ZeigeMeldung(5038, Artikelnummer);
                    result = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Resets the article and reads it by article number alone, stopping with message 5140 when
        /// the search returns null. If initialization fails the article is reset again; for
        /// purchase or order planning documents, supplier data is loaded as well.
        /// </summary>
        private void initKhkArtikel(ref Artikel artikel, string artikelnummer)
        {
            Konfigurator.ArtikelSucheBereich artSearchArea = new Konfigurator.ArtikelSucheBereich();

            Cursor.Current = Cursors.WaitCursor;

            artSearchArea.Artikelnummer = true;

            // Alle Variablen initialisieren
            artikel.Reset();
            DataSet dsArtikel = artikel.GetKHKArtikel(artSearchArea, artikelnummer);
            Cursor.Current = Cursors.Default;
            if (dsArtikel == null)
            {

                Messages.ZeigeMeldung(5140, new string[] { "", "" });
                return;
            }
            artikel.InitArtikelFromPublisher();
            if (!artikel.IsInitialize)
            {
                artikel.Reset();
            }

            if (artikel.IsInitialize)
            {
                if (_session.aktuellerBeleg.Belegart.IstEKBeleg ||
                    _session.aktuellerBeleg.Belegart.IstBestelldispo)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    artikel.GetKHKArtikelLieferant(artSearchArea, artikelnummer);
                    Cursor.Current = Cursors.Default;
                    // The creditor stays empty unless the document is a target document with a
                    // loaded target, in which case its recipient is used.
                    string kreditorNr = string.Empty;
                    if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                    {
                        if (_session.Sollbeleg != null)
                        {
                            kreditorNr = _session.Sollbeleg.Empfaenger;
                        }
                    }
                    artikel.InitArtikelLieferantFromPublisher(kreditorNr);
                }
            }
        }
        /// <summary>
        /// Sets the proposed quantity of a new position from the slot stock row. The stock is
        /// rounded to the stock unit's decimals, converted with the unit factor, and must be exact
        /// in the base unit's decimals, or belPos is set to null. With a loaded target document the
        /// proposal is capped by the open target quantity; otherwise it is the stock or 0, as the
        /// document type sets. A positive proposal is then copied into the quantity and the first
        /// reference.
        /// </summary>
        private void SetMenge(DataRow drArtikelBestand, Artikel artikel, ref BelegPosition belPos)
        {
            decimal menge, mengeUmrechnung, SollRestMenge;
            int preScaleMenge, preScaleBasisMenge;
            SollRestMenge = 0; // default

            // bei bestimmten Belegarten den Mengenvorschlag entfernen
            if (_session.aktuellerBeleg.Belegart.MengeAenderbarModus !=
                Enumerations.BelegArt_AenderbarModus.Ja)
            {
                // Sollbeleg
                // wenn Menge schon rausgehen, ist keine Änderung der Menge gestattet
                if (_session.aktuellerBeleg.Belegart.IstSollBeleg &&
                    _session.aktuellerBeleg.Belegart.MitSollmengeVorschlag &&
                    belPos.Menge != 0)
                {
                    return;
                }
                if (_session.aktuellerBeleg.Belegart.IstSollBeleg &&
                    !_session.aktuellerBeleg.Belegart.MitSollmengeVorschlag)
                {
                    return;
                }
            }
            // A missing factor counts as 1, and a factor of 0 is also replaced by 1 below, so the
            // base quantity never collapses to 0 from the factor alone.
            mengeUmrechnung = drArtikelBestand.IsNull("UmrechnungsFaktorLME") ? (decimal)1 : (decimal)drArtikelBestand["UmrechnungsFaktorLME"];

            preScaleMenge = drArtikelBestand.IsNull("dezimalstellenLager") ? (int)0 : (short)drArtikelBestand["dezimalstellenLager"];

            preScaleBasisMenge = drArtikelBestand.IsNull("DezimalstellenBasis") ? (int)0 : (short)drArtikelBestand["DezimalstellenBasis"];


            menge = drArtikelBestand.IsNull("Bestand") ? (decimal)0 : (decimal)drArtikelBestand["Bestand"];
            // decimal.Round rounds halves to even: stock 12.345 with 2 stock decimals becomes
            // 12.34.
            menge = decimal.Round(menge, preScaleMenge);
            // Runden, da sonst Rundungsfehler bei der Umrechnung entstehen

            if (mengeUmrechnung == 0)
            {
                mengeUmrechnung = 1;
            }
            // Example: 12.34 with factor 10 gives 123.4; with 0 base decimals the rounding gives
            // 123, the values differ and the position is dropped, while factor 100 gives 1234 and
            // passes.
            decimal mengeBasis = menge * mengeUmrechnung;

            // The converted base quantity is compared with its rounding to the base decimal
            // places, so a stock that cannot be expressed in the base unit drops the position.
            decimal mengeBasisGerundet = decimal.Round(mengeBasis, preScaleBasisMenge);
            // Menge wurde gerundet
            if (mengeBasis != mengeBasisGerundet)
            {
                Messages.ZeigeMeldung(5157);
                belPos = null;
                return;
            }
            if (_session.Sollbeleg != null && _session.Sollbeleg.IsInitialize)
            {
                BelegPosition sollbeleg = null;
                if (belPos != null)
                {
                    sollbeleg = belPos.ReferenzBelegPositionSoll;
                }
                // A quantity already on the position is taken as the open target quantity;
                // otherwise the target document computes what is still open for the referenced
                // target position.
                if (belPos.Menge > 0)
                {
                    SollRestMenge = belPos.Menge;
                }
                else
                {
                    SollRestMenge = _session.Sollbeleg.GetRestMenge2Artikel(_session.aktuellerBeleg, sollbeleg);
                }
                // die Menge ist kleiner als die Sollmenge
                // nur wenn moeglich
                if (menge < SollRestMenge &&
                     _session.aktuellerBeleg.Belegart.MengeAenderbarModus == Enumerations.BelegArt_AenderbarModus.Ja)
                {
                    // wenn die Sollmenge größer ist, keine Menge übernehmen
                    Messages.ZeigeMeldung(5155);
                    belPos = null;
                    return;
                }

                // Bei der Sollmenge kann um die geforderte Puffermenge 
                // mehr Entnommen werden als Soll gefordert, für diesen Fall 
                // wird der Mengevorschlag auf die Sollmenge angepasst
                if (menge < SollRestMenge)
                {
                    belPos.Menge = 0;
                    belPos.MengeBasis = 0;
                    belPos.MengeVorschlag = menge;
                    belPos.RessetMenge();
                }
                else
                {
                    belPos.Menge = 0;
                    belPos.MengeBasis = 0;
                    belPos.MengeVorschlag = SollRestMenge;
                    belPos.RessetMenge();
                }
            }
            else
            {
                if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeInMengeFeld)
                {
                    belPos.MengeVorschlag = menge;
                }
                else
                {
                    belPos.MengeVorschlag = (decimal)0;
                }
                belPos.RessetMenge();
            }
            // Only a positive proposal becomes the quantity; a proposal of 0 leaves the position
            // without a quantity. The first reference entry is kept in step with both quantities.
            if (belPos != null && belPos.MengeVorschlag > 0)
            {
                belPos.Menge = belPos.MengeVorschlag;
                belPos.MengeBasis = belPos.GetBasisMenge(belPos.Menge);
                BelegPositionReferenz bpr = belPos.BelPosReferenzListe[0];
                bpr.Menge = belPos.Menge;
                bpr.MengeBasis = belPos.MengeBasis;
            }



        }

        /// <summary>
        /// Returns the stock from the first cached slot row, rounded to the position's quantity
        /// decimals and converted with the position's factor. It returns 0 for an uninitialized
        /// article, slot 0, a document type without stock in the quantity field, or a stock of 0.
        /// </summary>
        private decimal getArtikelLagerBestand(BelegPosition belpos, Artikel artikel)
        {
            if (artikel.IsInitialize == false)
            {
                return 0;
            }
            if (belpos.LagerplatzID == 0)
            {
                return 0;
            }
            if (!_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeInMengeFeld)
            {
                return 0;
            }


            DataRow dr;
            decimal bestand = 0;
            
            Cursor.Current = Cursors.WaitCursor;
            // The cached set must be loaded by GetLagerBestand beforehand; this reads the first
            // row and does not query again.
            DataSet iDs = _dsArtikelLagerplatzbestaende;
            Cursor.Current = Cursors.Default;
            DataTable iDt = iDs.Tables[0];
            if (iDt.Rows.Count > 0)
            {
                dr = iDt.Rows[0];
                if (!dr.IsNull("Bestand"))
                {
                    // Hat der Lagerort einen Grundbestand ?
                    bestand = (decimal)dr["Bestand"];
                    try
                    {
                        // A rounding failure, for example decimals outside the range decimal.Round
                        // accepts, is turned into 0 and so into a return of 0.
                        bestand = decimal.Round(bestand, (int)belpos.MengeNKS);
                    }
                    catch
                    {
                        bestand = 0;
                    }
                }
            }
            if (bestand == 0) // Mengenvorschlag wird eigentlich nicht angezeigt
            {
                return 0;
            }
            bestand = Tools.MengeUmrechnen(bestand, belpos.MengeUmrechnung, belpos.MengeNKS, false);

            return bestand;
        }
        /// <summary>
        /// Sets the batch on the position's first reference when exactly one batch row is in stock
        /// for the article variant. It returns without change when the document type needs no
        /// proof, the article is missing or not initialized, or it has no batch rows.
        /// </summary>
        private void SetCharge(DataTable dtChargeBestand, ref BelegPosition belPos)
        {
            DataRow chargeDr = null;
            decimal summeMenge;
            string Charge;
            DateTime Mhd = new System.DateTime(0);
            Enumerations.FreigabeStatus statusFreigabe = Enumerations.FreigabeStatus.Freigegeben;
            Artikel artikel = null;
            if (!_session.aktuellerBeleg.Belegart.MitNachweispflicht)
            {
                return;
            }
            if (belPos.Artikel == null)
            {
                return;
            }
            if (!belPos.Artikel.IsInitialize)
            {
                return;
            }
            if (belPos.Artikel.ArtikelLagerplatzbestaendeChargen == null)
            {
                return;
            }
            if (belPos.Artikel.ArtikelLagerplatzbestaendeChargen.Rows.Count == 0)
            {
                return;
            }
            artikel = belPos.Artikel;
            // The filter is set on the article's own batch table, while the counts below read
            // dtChargeBestand's view; from the article path both are the batch table of the
            // article the position was created for.
            artikel.ArtikelLagerplatzbestaendeChargen.DefaultView.RowFilter =
            "Artikelnummer = " + Tools.Str2Sql(artikel.Artikelnummer) +
            " AND AuspraegungID = " + artikel.AuspraegungID.ToString();
            // With several batches the quantities are summed over the view, and no batch is
            // assigned to the position.
            if (dtChargeBestand.DefaultView.Count > 1)
            {
                // es gibt mehr als eine Charge eines Lagerplatzes
                decimal mengeSumme = 0;
                summeMenge = 0;
                for (int i = 0; i < dtChargeBestand.DefaultView.Count; i++)
                {
                    chargeDr = dtChargeBestand.DefaultView[i].Row;
                    mengeSumme = chargeDr.IsNull("Menge") ? (decimal)0 : (decimal)chargeDr["Menge"];
                    summeMenge = summeMenge + mengeSumme;
                }
            }

            else if (dtChargeBestand.DefaultView.Count == 1)
            {
                chargeDr = dtChargeBestand.DefaultView[0].Row;
                Charge = chargeDr.IsNull("Charge") ? "" : chargeDr["Charge"].ToString().Trim();
                Mhd = chargeDr.IsNull("Verfallsdatum") ? new DateTime(0) : (DateTime)chargeDr["Verfallsdatum"];
                // The release status column is optional; without it the batch counts as released,
                // and a null value counts as unchecked.
                if (chargeDr.Table.Columns.Contains("abaFreigabeStatus"))
                {
                    statusFreigabe = chargeDr.IsNull("abaFreigabeStatus") ? (Enumerations.FreigabeStatus)Enumerations.FreigabeStatus.Ungeprueft : (Enumerations.FreigabeStatus)chargeDr["abaFreigabeStatus"];
                }
                // A batch whose release status the document type does not allow is not assigned,
                // and the position stays without a batch.
                if (!Tools.ValidateFreigabeStatus(statusFreigabe, _session.aktuellerBeleg.Belegart.FreigabeStatusZulaessigModus))
                {
                    return;
                }
                if (Charge != "")
                {

                    // The batch is recorded on the first reference with the full base quantity of
                    // the position and the batch's expiry date.
                    BelegPositionReferenz bpref = belPos.BelPosReferenzListe[0];

                    bpref.NewBelPosRefCh(0,
                                        0,
                                        Charge,
                                        belPos.MengeBasis,
                                        Mhd,
                                        statusFreigabe,
                                        0, true);
                }
            }


        }
        /// <summary>
        /// Adds one list item per stock row in row order and stops at the first row that cannot be
        /// converted, so each item index stays equal to its row index, which the caller relies on.
        /// </summary>
        private void LoadAuswahlForm2ArtikelBestand(frmAuswahl frmArtkikelBestand, DataTable dtArtikelBestand)
        {
            if (dtArtikelBestand == null)
            {
                return;
            }
            if (dtArtikelBestand.Rows.Count == 0)
            {
                return;
            }

            ListViewItem lstItem;
            DataRow drChargeBestand;
            for (int i = 0; dtArtikelBestand.Rows.Count > i; i++)
            {

                drChargeBestand = dtArtikelBestand.Rows[i];
                lstItem = getItem2ArtikelBestand(drChargeBestand);
                if (lstItem == null)
                {
                    return;
                }

                frmArtkikelBestand.lstView.Items.Add(lstItem);
            }
        }


        /// <summary>
        /// Fills the pallet list in row order and stops at the first row that fails, keeping each
        /// checked item index equal to its row index in the cached table.
        /// </summary>
        private void loadAuswahlForm2ArtikelZupaletten(frmPalettenZuArtikelAuswahl frm, DataTable dt)
        {
            if (dt == null)
            {
                return;
            }
            if (dt.Rows.Count == 0)
            {
                return;
            }

            ListViewItem lstItem;
            DataRow drChargeBestand;
            for (int i = 0; dt.Rows.Count > i; i++)
            {

                drChargeBestand = dt.Rows[i];
                lstItem = getItem2PalettenZuArtikel(drChargeBestand);
                if (lstItem == null)
                {
                    return;
                }

                frm.lstView.Items.Add(lstItem);
            }
        }

        /// <summary>
        /// Builds a list item with the hidden article number as text and stock, description, unit
        /// and variant ID as sub-items; any cast failure returns null, which ends the list filling.
        /// </summary>
        private ListViewItem getItem2ArtikelBestand(DataRow drArtikelCharge)
        {
            string Artikelnummer = string.Empty;
            int AuspraegungID;
            decimal Bestand;
            string Einheit, Bezeichnung;
            ListViewItem result = new ListViewItem();
            try
            {
                Artikelnummer = drArtikelCharge.IsNull("Artikelnummer") ? "" : (string)drArtikelCharge["Artikelnummer"];
                AuspraegungID = drArtikelCharge.IsNull("AuspraegungID") ? 0 : (int)drArtikelCharge["AuspraegungID"];
                Bestand = drArtikelCharge.IsNull("Bestand") ? (decimal)0 : (decimal)drArtikelCharge["Bestand"];
                Einheit = drArtikelCharge.IsNull("Lagermengeneinheit") ? "" : (string)drArtikelCharge["Lagermengeneinheit"];
                Bezeichnung = drArtikelCharge.IsNull("Bezeichnung1") ? "" : (string)drArtikelCharge["Bezeichnung1"];

                result.Text = Artikelnummer;
                result.SubItems.Add(Bestand.ToString("G0"));
                result.SubItems.Add(Bezeichnung);
                result.SubItems.Add(Einheit);
                result.SubItems.Add(AuspraegungID.ToString());
            }
            catch
            {
                return null;
            }
            return result;
        }

        /// <summary>
        /// Builds a pallet list item with the shipping unit as text and quantity, batch, expiry
        /// text and year as sub-items. Null batch fields from the left joins become 0 or empty
        /// text, but a null unit or year throws and returns null.
        /// </summary>
        private ListViewItem getItem2PalettenZuArtikel(DataRow dr)
        {
            long ve = 0;
            short BelegJahr = 0;
            decimal menge = 0;
            string charge = "";
            ListViewItem result = new ListViewItem();
            try
            {
                ve = (long)dr["Versandeinheit"];
                menge  = dr.IsNull("Menge") ? (decimal)0 : (decimal)dr["Menge"];
                charge = dr.IsNull("Charge") ? "" : dr["Charge"].ToString().Trim();
                string mhd = dr.IsNull("MHD") ? "" : (string)dr["MHD"];
                BelegJahr = (short)dr["belegjahr"];

                result.Text = ve.ToString();
                result.SubItems.Add(menge.ToString("G0"));
                result.SubItems.Add(charge);
                result.SubItems.Add(mhd);
                result.SubItems.Add(BelegJahr.ToString());
            }
            catch
            {
                return null;
            }
            return result;
        }
    }
}
