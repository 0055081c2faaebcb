using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// One instance holds the current article; every search or Init call overwrites the public
    /// fields in place, so a caller that needs the previous article must copy its values first.
    /// Many methods open modal WinForms dialogs from inside, so they have to be called on the UI
    /// thread.
    /// </summary>
    public class Artikel
    {
        public short Mandant = 0;
        /// <summary>
        /// Variant of the current article. InitArtikel always stores 0 here when an article is
        /// loaded; the search methods set it afterwards from the variant or supplier choice, and
        /// several selection forms write into it directly through out parameters.
        /// </summary>
        public int AuspraegungID = 0;
        /// <summary>
        /// The short flags and decimal-place counts are copied from the selected row;
        /// InitArtikelKHK turns NULL into 0.
        /// </summary>
        public short Nachweispflicht = 0;
        public short DezimalstellenVK = 0;
        /// <summary>
        /// AutovergabeMHD produces no date while this is 0.
        /// </summary>
        public short Chargenpflicht = 0;
        /// <summary>
        /// InitArtikelKHK always passes 0 for this, for both prices and an empty
        /// Einkaufsmengeneinheit, so these fields only change when assigned from outside.
        /// </summary>
        public short DezimalstellenEK = 0;
        public short DezimalstellenBasis = 0;
        public short DezimalstellenLager = 0;
        /// <summary>
        /// Filled from the PlatzID column. UpdateKHKArtikelLagerplatz writes that column but leaves
        /// this field as it is; the stock dialogs show it in their header.
        /// </summary>
        public int HauptlagerplatzID = 0;
        public decimal UmrechnungsfaktorVK = 0;
        public decimal UmrechnungsFaktorLME = 0;
        public decimal Einkaufspreis = 0;
        public decimal Verkaufspreis = 0;
        public decimal UmrechnungsfaktorVPVK = 0;
        /// <summary>
        /// This field and the following USER_ fields are read by InitArtikelKHK only when the row's
        /// table has the matching column; otherwise the value Structurs.Artikel holds is passed on.
        /// </summary>
        public decimal USER_CUinVKME = 0;
        /// <summary>
        /// A struct stored in a field: InitArtikel changes its members in place, and a copy taken
        /// from it does not follow later changes.
        /// </summary>
        public Verbrauchereinheit USER_Verbrauchereinheit = new Verbrauchereinheit();
        public Handelseinheit USER_Handelseinheit = new Handelseinheit();
        public short USER_StckLage = 0;
        public decimal USER_ColliUmrechnung = 0;
        /// <summary>
        /// True only when the column held -1; InitArtikelKHK maps NULL to -1, so a NULL also
        /// switches automatic MHD on.
        /// </summary>
        public bool USER_IstScannerMHDAutovergabe = false;
        /// <summary>
        /// Count of USER_MHDME units added to today's date by AutovergabeMHD; 0 disables the
        /// automatic date.
        /// </summary>
        public int USER_MHD = 0;
        public int USER_PickplatzID = 0;
        public decimal USER_VPVKUmrechnung = 0;
        public decimal USER_MengenvorschlagMDE = 0;
        /// <summary>
        /// Kept as the raw short value, unlike the -1 flags that InitArtikel converts to bool.
        /// </summary>
        public short USER_ChargennummerManuelleEingabe = 0;
        public short USER_MHDManuelleEingabe = 0;
        public int USER_PalettenetikettAnzahl = 0;
        /// <summary>
        /// True only for a stored -1; NULL arrives as 0 and gives false.
        /// </summary>
        public bool USER_IstExterneChargeNotwendig = false;
        public bool USER_IstChargeOhneMHD = false;
        public int USER_ChargennummerRegel = 0;
        /// <summary>
        /// Converted from the short column value by Tools.KHKBooleanToBool.
        /// </summary>
        public bool Lagerfuehrung = false;
        /// <summary>
        /// Set to true only by InitArtikel and to false by Reset; most methods that need a loaded
        /// article return early while it is false.
        /// </summary>
        public bool IsInitialize = false;
        /// <summary>
        /// Filled, together with Seriennummer, by GetArtikelnummerZuVorgangID when a row is taken;
        /// Reset does not clear it.
        /// </summary>
        public int VorPosID = 0;
        /// <summary>
        /// Created in the constructor before Reset runs, because Reset replaces its ArtikelVariant
        /// and clears its variant table.
        /// </summary>
        public ArtikelVarianten ArtikelVarianten;
        /// <summary>
        /// Article rows found by EAN for the pallet lookup; OpenArtikelAuswahlForm and
        /// LoadArtikelInForm read it.
        /// </summary>
        public System.Data.DataTable ArtikelList;
        /// <summary>
        /// Replaced by InitArtikelLieferant and InitArtikelLieferantFromPublisher; its
        /// drArtikelLieferant is the chosen supplier row or null.
        /// </summary>
        public ArtikelLieferant ArtikelLieferant = null;
        /// <summary>
        /// InitArtikelKHK adds at most one batch here, taken from the row's Charge column when the
        /// article was found through the batch search.
        /// </summary>
        public List<string> Chargen = null;
        /// <summary>
        /// Batches listed first and highlighted light green in the batch stock dialog; the
        /// comparison uses the trimmed batch value of each stock row.
        /// </summary>
        public List<Structurs.PositionCharge> SelectedChargen = null;
        /// <summary>
        /// When loaded and MinRestlaufzeit is not 0, GetListViewItemColor2Charge colors batches
        /// violet that are past their end date or within that many days of it.
        /// </summary>
        public ArtikelRestlaufzeit ArtikelRestlaufzeit = null;

        /// <summary>
        /// Key of the current article together with Mandant; supplier and variant forms write it
        /// directly through out parameters before the article row is read.
        /// </summary>
        public string Artikelnummer = string.Empty;
        public string Variante = string.Empty;
        public string Matchcode = string.Empty;
        public string Bezeichnung1 = string.Empty;
        public string Bezeichnung2 = string.Empty;
        /// <summary>
        /// InitArtikelKHK always passes an empty string here.
        /// </summary>
        public string EANNummer = string.Empty;
        public string Verkaufsmengeneinheit = string.Empty;
        public string Basismengeneinheit = string.Empty;
        public string Lagermengeneinheit = string.Empty;
        public string Einkaufsmengeneinheit = string.Empty;
        public string VerpackungseinheitVK = string.Empty;
        public string USER_EANUnterVP = string.Empty;
        public string USER_EANHandelseinheit = string.Empty;
        public string USER_EANPalette = string.Empty;
        public string USER_PalettenLadungstraeger = string.Empty;
        /// <summary>
        /// Unit letter for AutovergabeMHD: n, h, d, w or m; any other non-empty value makes it
        /// throw.
        /// </summary>
        public string USER_MHDME = string.Empty;
        public string USER_MHDSonderregel = string.Empty;
        /// <summary>
        /// Set together with VorPosID by GetArtikelnummerZuVorgangID; Reset does not clear it.
        /// </summary>
        public string Seriennummer = string.Empty;

        /// <summary>
        ///     Das Feld beinhaltet das ausgewählte Lager für eine Artikelbuchung
        /// </summary>
        public int SelectedLager
        {
            // Only setSelectedLager writes the backing field, after a stock dialog closes.
            get { return _selectedLager; }
        }

        #region privateProperties

        /// <summary>
        /// -1 means no location chosen; setSelectedLager sets it back to -1 at the start of every
        /// evaluation.
        /// </summary>
        private int _selectedLager = -1;
        /// <summary>
        /// Proposed variant used to narrow the variant list in SuchenArtikel and
        /// InitArtikelFromPublisher; null when none is set, and Reset clears it.
        /// </summary>
        private Nullable<int> _auspraegungIDVorschlag = null;

        /// <summary>
        /// Cache of the last GetLagerBestandChargen result; read by the batch properties and the
        /// batch stock dialog.
        /// </summary>
        private DataSet _dsArtikelLagerplatzbestaendeChargen = null;
        /// <summary>
        /// Cache of the last GetLagerBestand result; read by ArtikelLagerplatzbestaende and
        /// OpenLagerBestandDialog.
        /// </summary>
        private DataSet _dsArtikelLagerplatzbestaende = null;
        /// <summary>
        /// Cache of the last GetLagerBestandSeriennummer result; Reset does not clear it.
        /// </summary>
        private DataSet _dsArtikelLagerplatzbestaendeSeriennummern = null;

        /// <summary>
        /// Filled by GetKHKArtikel; InitArtikelFromPublisher reads tables 0 and 1 from it and then
        /// disposes it.
        /// </summary>
        private DataSet _dsKHKArtikel = null;
        /// <summary>
        /// Filled by GetKHKArtikelLieferant; InitArtikelLieferantFromPublisher reads its first
        /// table.
        /// </summary>
        private DataSet _dsKHKArtikelLieferant = null;

        private DataSet _dsAbaReservierungen = null;

        /// <summary>
        /// Used for local reads and writes (GetDataTable, ExecuteReader, ExecuteNonQuery) and for
        /// the server side (ExecuteProcedure with SqlClient parameters, GetDataTableFromPublisher,
        /// ExecuteNonQueryPublisher).
        /// </summary>
        private DBManager _dbManager;
        /// <summary>
        /// Supplies Grundlage values, among them the row limit in CheckRecordCount2AuswahlForm and
        /// the query template in GetArtikelnummerZuVorgangID.
        /// </summary>
        private Tools _tools;

        #endregion

        #region constructor

        /// <summary>
        /// The structs are created and reset here, then Reset replaces them again with default
        /// values and clears the remaining state.
        /// </summary>
        public Artikel(DBManager dbManager, Tools Tools, short mandant, bool MitUserFields)
        {
            _dbManager = dbManager;

            _tools = Tools;

            Mandant = mandant;
            ArtikelVarianten = new ArtikelVarianten(_dbManager, _tools, Mandant);
            ArtikelList = new DataTable();
            USER_Verbrauchereinheit = new Verbrauchereinheit();
            USER_Handelseinheit = new Handelseinheit();
            USER_Verbrauchereinheit.Reset();
            USER_Handelseinheit.Reset();

            // Reset dereferences ArtikelVarianten, so this call has to stay after ArtikelVarianten
            // is created.
            Reset();
        }

        #endregion

        #region publicProperties

        /// <summary>
        /// Returns the cached DataSet even when GetLagerBestand returned null for it, so it can be
        /// null or hold no tables.
        /// </summary>
        public DataSet ArtikelLagerplatzbestaende
        {
            get { return _dsArtikelLagerplatzbestaende; }
        }

        /// <summary>
        ///     Gibt die Anzahl der gelieferten Chargen im Lager =0 wenn nicht möglich
        /// </summary>
        public int AnzahlChargenInBestand
        {
            get
            {
                // Counts the rows of the first table of the batch stock cache; 0 when nothing is
                // cached or the DataSet has no table, which the catch covers.
                int Anz = 0;
                if (_dsArtikelLagerplatzbestaendeChargen != null)
                {
                    try
                    {
                        DataTable dt = _dsArtikelLagerplatzbestaendeChargen.Tables[0];
                        Anz = dt.Rows.Count;
                    }
                    catch
                    {
                        Anz = 0;
                    }
                }
                return Anz;
            }
        }

        public DataTable ArtikelLagerplatzbestaendeChargen
        {
            get
            {
                // null when nothing is cached or the cached DataSet has no table.
                DataTable dt = null;
                if (_dsArtikelLagerplatzbestaendeChargen != null)
                {
                    try
                    {
                        dt = _dsArtikelLagerplatzbestaendeChargen.Tables[0];
                    }
                    catch
                    {
                        dt = null;
                    }
                }

                return dt;
            }
        }

        public DataTable ArtikelLagerplatzbestaendeSeriennummern
        {
            get
            {
                // null when no serial number read was done or its result has no table.
                DataTable dt = null;
                if (_dsArtikelLagerplatzbestaendeSeriennummern != null)
                {
                    try
                    {
                        dt = _dsArtikelLagerplatzbestaendeSeriennummern.Tables[0];
                    }
                    catch
                    {
                        dt = null;
                    }
                }

                return dt;
            }
        }

        #endregion

        #region Clear-Methods

        /// <summary>
        /// Disposes and drops only the batch stock cache; AnzahlChargenInBestand reads 0 until the
        /// next GetLagerBestandChargen call.
        /// </summary>
        public void ClearArtikelLagerplatzbestaendeChargen()
        {
            if (_dsArtikelLagerplatzbestaendeChargen != null) _dsArtikelLagerplatzbestaendeChargen.Dispose();
            _dsArtikelLagerplatzbestaendeChargen = null;
        }

        /// <summary>
        /// Disposes the cached supplier result and the three stock caches; the stock caches are set
        /// to null so the stock properties and dialogs find no data.
        /// </summary>
        public void ClearLagerplatzbestaende()
        {
            if (_dsKHKArtikelLieferant != null) _dsKHKArtikelLieferant.Dispose();
            if (_dsArtikelLagerplatzbestaende != null) _dsArtikelLagerplatzbestaende.Dispose();
            _dsArtikelLagerplatzbestaende = null;
            if (_dsArtikelLagerplatzbestaendeChargen != null) _dsArtikelLagerplatzbestaendeChargen.Dispose();
            _dsArtikelLagerplatzbestaendeChargen = null;
            if (_dsArtikelLagerplatzbestaendeSeriennummern != null) _dsArtikelLagerplatzbestaendeSeriennummern.Dispose();
            _dsArtikelLagerplatzbestaendeSeriennummern = null;
        }

        #endregion

        #region publicMethods

        /// <summary>
        /// Checks the local KHKArtikel table for this exact number within Mandant; the object's
        /// fields are not changed.
        /// </summary>
        public bool IsArtikelNummer(string Artikelnummer)
        {
            List<string> Result = new List<string>();
            string sqlQuery = "SELECT Artikelnummer FROM KHKArtikel WHERE Artikelnummer = " +
                              Tools.Str2Sql(Artikelnummer) + " AND Mandant = " + Mandant;

            using (SqlCeDataReader rd = _dbManager.ExecuteReader(sqlQuery))
            {
                try
                {
                    while (rd.Read())
                    {
                        Result.Add(rd.GetString(0));
                        // Reading stops at the second row, since only whether any row exists
                        // matters.
                        if (Result.Count > 1) break;
                    }
                }
                catch
                {
                    // A read error drops the rows found so far, so the method then reports false.
                    Result = new List<string>();
                }
                finally
                {
                    if (!rd.IsClosed) rd.Close();
                }
            }

            if (Result.Count > 0) return true;
            return false;
        }

        /// <summary>
        /// Aktualisiert den ausgewählten Artikeldatensatz
        /// </summary>
        /// <param name="artikelNummer"></param>
        public void ReadArtikelKHKByArtikelNummer(string artikelNummer)
        {
            // Without a preselected row InitArtikelKHK loads only when exactly one row matches;
            // zero or several rows leave the previous article in place.
            DataTable dtArtikel = GetArtikelDataTableByArtikelNummer(artikelNummer);
            InitArtikelKHK(dtArtikel, null);
        }

        /// <summary>
        ///     Öffnet das Eingabeformular zur Artikelsuche der Backofficeversion
        /// </summary>
        /// <param name="Eingabe"></param>
        public void OpenForm2ArtikelInit(string Eingabe, out string outEingabe)
        {
            // outEingabe stays empty when the dialog is cancelled; otherwise it receives the text
            // as typed, before any wildcard rewriting.
            outEingabe = string.Empty;
            frmInput frmArtikelSuche;
            string Clause;
            DataTable dtArtikelStruktur = null;

            if (Eingabe != null || Eingabe != "")
            {
                Cursor.Current = Cursors.WaitCursor;
                frmArtikelSuche = new frmInput();
                Cursor.Current = Cursors.Default;

                // Captions come from Strings.String; the four radio buttons select which search
                // the branches below run: rbt1 EAN, rbt2 article number, rbt3 matchcode, rbt4
                // supplier order number.
                frmArtikelSuche.Text = Strings.String("*", 256).String;
                frmArtikelSuche.lblInfo.Text = Strings.String("*", 255).String;
                frmArtikelSuche.lblInfo2.Text = Strings.String("*", 254).String;
                frmArtikelSuche.lblInfo2.Visible = true;
                frmArtikelSuche.rbt1.Text = Strings.String("*", 246).String;
                frmArtikelSuche.rbt1.Visible = true;
                frmArtikelSuche.rbt2.Text = Strings.String("*", 8).String;
                frmArtikelSuche.rbt2.Visible = true;
                frmArtikelSuche.rbt3.Text = Strings.String("*", 253).String;
                frmArtikelSuche.rbt3.Visible = true;
                frmArtikelSuche.rbt4.Text = Strings.String("*", 251).String;
                frmArtikelSuche.rbt4.Visible = true;

                frmArtikelSuche.ShowDialog();

                if (frmArtikelSuche.DialogResult == DialogResult.Cancel)
                {
                    return;
                }

                // An empty text ends the method without loading an article.
                Eingabe = frmArtikelSuche.ReturnValue;
                outEingabe = Eingabe;
                if (Eingabe == "")
                {
                    return;
                }

                // EAN search through ArtikelVarianten: several hits open the variant list, a
                // single hit is taken and its variant initialised, and then the article rows are
                // read by the article number of that variant.
                if (frmArtikelSuche.rbt1.Checked)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    ArtikelVarianten.ReadArtikelVariantenByEAN(Eingabe);
                    Cursor.Current = Cursors.Default;

                    string artikelnummer;
                    int auspraegungsID;

                    if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count > 1)
                    {
                        ArtikelVarianten.OpenVariantenAuswahlForm(out artikelnummer, out auspraegungsID);
                        if (artikelnummer != "")
                        {
                            Eingabe = artikelnummer;
                            dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(artikelnummer);
                        }
                    }
                    else if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count == 1)
                    {
                        DataRow drArtikel = ArtikelVarianten.dtMdeArtikelVarianten.Rows[0];
                        Eingabe = (string) drArtikel["Artikelnummer"];
                        auspraegungsID = (int) drArtikel["AuspraegungID"];
                        ArtikelVarianten.ArtikelVariant.InitArtikelVariant(drArtikel);
                        dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(Eingabe);
                    }
                }
                else if (frmArtikelSuche.rbt2.Checked)
                {
                    // Without '*' the number must match exactly. With it every '*' becomes the SQL
                    // wildcard '%', e.g. AB*7 turns into AB%7 before Tools.Str2Sql prepares it for
                    // the LIKE.
                    if (Eingabe.IndexOf("*") == -1)
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(Eingabe);
                        Cursor.Current = Cursors.Default;
                    }
                    else
                    {
                        Eingabe = Eingabe.Replace("*", "%");
                        Eingabe = Tools.Str2Sql(Eingabe);
                        Clause = " Mandant = " + Mandant + " AND Artikelnummer LIKE " + Eingabe +
                                 " ORDER BY Artikelnummer";
                        Cursor.Current = Cursors.WaitCursor;
                        dtArtikelStruktur = GetArtikelDataTableByClause(Clause);
                        Cursor.Current = Cursors.Default;
                    }
                }
                else if (frmArtikelSuche.rbt3.Checked)
                {
                    // A '%' is always appended, so the matchcode is searched as a prefix: Tee*rot
                    // becomes Tee%rot%.
                    Eingabe = Eingabe.Replace("*", "%");
                    Eingabe = Eingabe + "%";
                    Eingabe = Tools.Str2Sql(Eingabe);
                    dtArtikelStruktur = GetArtikelDataTableByMatchcode(Eingabe);
                }
                else if (frmArtikelSuche.rbt4.Checked)
                {
                    // Searches supplier order numbers that start with the input. The supplier list
                    // writes straight into this object's Artikelnummer and AuspraegungID fields,
                    // and the article is read only if the list was not cancelled and returned a
                    // number.
                    ArtikelLieferant artLief = new ArtikelLieferant(_dbManager, Mandant);
                    Eingabe = Eingabe.Replace("*", "%");
                    Clause = "KHKArtikelLieferant.Mandant = " + Mandant + " AND KHKArtikelLieferant.Bestellnummer LIKE " +
                             Tools.Str2Sql(Eingabe + "%", false) + " ORDER BY Bestellnummer";
                    Cursor.Current = Cursors.WaitCursor;
                    artLief.ReadArtikelLieferantByClause(Clause);
                    Cursor.Current = Cursors.Default;
                    if (artLief.dtArtikelLieferant.Rows.Count > 0)
                    {
                        DialogResult dres;
                        string lieferantNummer;
                        dres = artLief.OpenArtikelLieferantAuswahlForm(out Artikelnummer, out AuspraegungID,
                                                                       out lieferantNummer);
                        if (dres != DialogResult.Cancel && Artikelnummer != "")
                        {
                            Cursor.Current = Cursors.WaitCursor;
                            dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(Artikelnummer);
                            Cursor.Current = Cursors.Default;
                        }
                    }
                }

                // Several rows open the article list, which returns null on cancel; InitArtikelKHK
                // then loads the row, or leaves the current state when no row was found or chosen.
                DataRow drArtikelDatensatz = LoadAuswahlForm2ArtikelDataRow(dtArtikelStruktur);
                InitArtikelKHK(dtArtikelStruktur, drArtikelDatensatz);
                return;
            }

            SuchenArtikel(Eingabe);
        }

        /// <summary>
        /// Returns only an article number and does not load the article into this object's fields,
        /// although a single EAN hit still initialises ArtikelVarianten.ArtikelVariant. The input
        /// dialog repeats until a search yields at least one row or the user cancels.
        /// </summary>
        public void GetArtikelnummerSucheDialog(out string artikelnummer)
        {
            artikelnummer = string.Empty;
            string eingabe = string.Empty;
            int auspraegungsID = 0;
            string clause;
            frmInput frmArtikelSuche;
            // Starts as an empty table so the loop runs at least once; each branch replaces it
            // with its query result.
            DataTable dtArtikelStruktur = new DataTable("abaMDEArtikel");
            DataRow drArtikelDatensatz = null;

            Cursor.Current = Cursors.WaitCursor;
            frmArtikelSuche = new frmInput();
            Cursor.Current = Cursors.Default;
            frmArtikelSuche.Text = Strings.String("*", 256).String;
            frmArtikelSuche.lblInfo.Text = Strings.String("*", 255).String;
            frmArtikelSuche.lblInfo2.Text = Strings.String("*", 254).String;
            frmArtikelSuche.lblInfo2.Visible = true;
            frmArtikelSuche.rbt1.Text = Strings.String("*", 246).String;
            frmArtikelSuche.rbt1.Visible = true;
            frmArtikelSuche.rbt2.Text = Strings.String("*", 8).String;
            frmArtikelSuche.rbt2.Visible = true;
            frmArtikelSuche.rbt3.Text = Strings.String("*", 253).String;
            frmArtikelSuche.rbt3.Visible = true;
            frmArtikelSuche.rbt4.Text = Strings.String("*", 251).String;
            frmArtikelSuche.rbt4.Visible = true;

            while (dtArtikelStruktur.Rows.Count <= 0)
            {
                // Clears the previous input so each round starts with an empty field.
                frmArtikelSuche.txtEingabe.Text = string.Empty;
                frmArtikelSuche.ShowDialog();

                if (frmArtikelSuche.DialogResult == DialogResult.Cancel)
                {
                    break;
                }

                eingabe = frmArtikelSuche.ReturnValue;
                if (eingabe != "")
                {
                    if (frmArtikelSuche.rbt1.Checked)
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        ArtikelVarianten.ReadArtikelVariantenByEAN(eingabe);
                        Cursor.Current = Cursors.Default;
                        // A null variant table ends the method at once with artikelnummer
                        // unchanged.
                        if (ArtikelVarianten.dtMdeArtikelVarianten == null)
                        {
                            return;
                        }

                        if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count > 1)
                        {
                            // The variant list's out parameter writes straight into the returned
                            // artikelnummer.
                            ArtikelVarianten.OpenVariantenAuswahlForm(out artikelnummer, out auspraegungsID);
                            if (artikelnummer != "")
                            {
                                eingabe = artikelnummer;
                                // Both settings read the article through
                                // GetArtikelDataTableByArtikelNummer; only the matchcode search
                                // below switches to the publisher when online.
                                if (_dbManager.Konfiguration.Settings.Online)
                                {
                                    dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(artikelnummer);
                                }                                    
                                else
                                {
                                    dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(artikelnummer);
                                }
                            }
                        }
                        else if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count == 1)
                        {
                            DataRow drArtikel = ArtikelVarianten.dtMdeArtikelVarianten.Rows[0];
                            eingabe = (string) drArtikel["Artikelnummer"];
                            auspraegungsID = (int) drArtikel["AuspraegungID"];
                            ArtikelVarianten.ArtikelVariant.InitArtikelVariant(drArtikel);
                            if (_dbManager.Konfiguration.Settings.Online)
                            {
                                dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(eingabe);
                            }
                            else
                            {
                                dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(eingabe);
                            }
                        }
                    }
                    else if (frmArtikelSuche.rbt2.Checked)
                    {
                        if (eingabe.IndexOf("*") == -1)
                        {
                            if (_dbManager.Konfiguration.Settings.Online)
                            {
                                Cursor.Current = Cursors.WaitCursor;
                                dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(eingabe);
                                Cursor.Current = Cursors.Default;
                            }
                            else
                            {
                                Cursor.Current = Cursors.WaitCursor;
                                dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(eingabe);
                                Cursor.Current = Cursors.Default;
                            }
                        }
                        else if (eingabe.Length == 1 && eingabe.IndexOf("*", 0) != -1)
                        {
                            // A lone '*' is refused with message 5058. The table stays empty, so
                            // the check after the branches also shows message 5021 and the dialog
                            // opens again.
                            Messages.ZeigeMeldung(5058);
                        }
                        else
                        {
                            // Turns every '*' into '%' for a LIKE search, e.g. 10*A becomes 10%A.
                            eingabe = eingabe.Replace("*", "%");
                            eingabe = Tools.Str2Sql(eingabe);
                            clause = " Mandant = " + Mandant + " AND Artikelnummer LIKE " + eingabe +
                                     " ORDER BY Artikelnummer ";
                            Cursor.Current = Cursors.WaitCursor;
                            dtArtikelStruktur = GetArtikelDataTableByClause(clause);
                            Cursor.Current = Cursors.Default;
                        }

                        // A null result from the database layer ends the method at once.
                        if (dtArtikelStruktur == null)
                        {
                            return;
                        }
                    }
                    else if (frmArtikelSuche.rbt3.Checked)
                    {
                        // The same lone-'*' rule applies to the matchcode search.
                        if (eingabe.Length == 1 && eingabe.IndexOf("*", 0) != -1)
                        {
                            Messages.ZeigeMeldung(5058);
                        }
                        else
                        {
                            eingabe = eingabe.Replace("*", "%");
                            eingabe = eingabe + "%";
                            eingabe = Tools.Str2Sql(eingabe);

                            // Online, the matchcode query runs on the publisher through
                            // GetArtikelDataTableByMatchcode_Publisher; offline it runs on the
                            // local database.
                            if (_dbManager.Konfiguration.Settings.Online)
                            {
                                Cursor.Current = Cursors.WaitCursor;
                                dtArtikelStruktur = GetArtikelDataTableByMatchcode_Publisher(eingabe);
                                Cursor.Current = Cursors.Default;
                            }
                            else
                            {
                                Cursor.Current = Cursors.WaitCursor;
                                dtArtikelStruktur = GetArtikelDataTableByMatchcode(eingabe);
                                Cursor.Current = Cursors.Default;
                            }
                        }

                        if (dtArtikelStruktur == null)
                        {
                            return;
                        }
                    }
                    else if (frmArtikelSuche.rbt4.Checked)
                    {
                        // Supplier order numbers starting with the input, with '*' turned into
                        // '%'; the supplier list writes the article number straight into the
                        // returned artikelnummer.
                        ArtikelLieferant artLief = new ArtikelLieferant(_dbManager, Mandant);

                        eingabe = eingabe.Replace("*", "%");
                        clause = "KHKArtikelLieferant.Mandant = " + Mandant +
                                 " AND KHKArtikelLieferant.Bestellnummer LIKE " + Tools.Str2Sql(eingabe + "%", false) +
                                 " ORDER BY Bestellnummer";
                        Cursor.Current = Cursors.WaitCursor;
                        artLief.ReadArtikelLieferantByClause(clause);
                        Cursor.Current = Cursors.Default;
                        if (artLief.dtArtikelLieferant == null)
                        {
                            return;
                        }

                        if (artLief.dtArtikelLieferant.Rows.Count > 0)
                        {
                            DialogResult dres;
                            string lieferantennummer;
                            dres = artLief.OpenArtikelLieferantAuswahlForm(out artikelnummer, out auspraegungsID,
                                                                           out lieferantennummer);
                            if (dres != DialogResult.Cancel && artikelnummer != "")
                            {
                                Cursor.Current = Cursors.WaitCursor;
                                dtArtikelStruktur = GetArtikelDataTableByArtikelNummer(artikelnummer);
                                Cursor.Current = Cursors.Default;
                                if (dtArtikelStruktur == null)
                                {
                                    return;
                                }
                            }
                        }
                    }

                    // No rows: message 5021, and the while condition opens the dialog again.
                    if (dtArtikelStruktur != null && dtArtikelStruktur.Rows.Count == 0)
                    {
                        Messages.ZeigeMeldung(5021);
                    }
                }
            }

            // Several rows open the article list; cancelling it leaves artikelnummer as it was.
            if (dtArtikelStruktur != null && dtArtikelStruktur.Rows.Count > 1)
            {
                drArtikelDatensatz = LoadAuswahlForm2ArtikelDataRow(dtArtikelStruktur);
                if (drArtikelDatensatz != null)
                {
                    artikelnummer = (string) (drArtikelDatensatz.IsNull("Artikelnummer")
                                                  ? ""
                                                  : drArtikelDatensatz["Artikelnummer"]);
                }
            }

            // A single row is taken without a list.
            if (dtArtikelStruktur != null && dtArtikelStruktur.Rows.Count == 1)
            {
                drArtikelDatensatz = dtArtikelStruktur.Rows[0];
                artikelnummer = (string) (drArtikelDatensatz.IsNull("Artikelnummer")
                                              ? ""
                                              : drArtikelDatensatz["Artikelnummer"]);
            }
            System.GC.Collect();
        }

        /// <summary>
        ///     Sucht nach Artikeln über Artikelnummer, Matchcode und Barcode in der lokalen MobileDataBase
        /// </summary>
        /// <param name="Eingabe"></param>
        public void SuchenArtikel(string Eingabe)
        {
            // Starts as an empty table so the Rows.Count == 0 tests let the first enabled search
            // area run; each later area runs only while no row has been found.
            DataTable dtArtikelDatensatz = new DataTable("KHKArtikel");
            DataRow drArtikelDatensatz = null;
            string clause;
            // Keeps the variant chosen in the supplier list, because InitArtikelKHK sets
            // AuspraegungID to 0 before it can be applied.
            int selectedAuspraegungsID = 0;
            DialogResult dres = DialogResult.None;
            // Set when the EAN or supplier step already fixed the variant; the variant resolution
            // after loading is then skipped.
            bool gefunden = false;

            #region EANNummer

            // Each area runs only when enabled in ArtikelSucheBereichInLocalDB of the
            // configuration.
            if (_dbManager.Konfiguration.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer)
            {
                Cursor.Current = Cursors.WaitCursor;
                ArtikelVarianten.ReadArtikelVariantenByEAN(Eingabe);
                Cursor.Current = Cursors.Default;
                if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count > 1)
                {
                    // Writes the chosen article and variant straight into the fields and replaces
                    // the input with the article number.
                    dres = ArtikelVarianten.OpenVariantenAuswahlForm(out Artikelnummer, out AuspraegungID);
                    Eingabe = Artikelnummer;
                    gefunden = true;
                }
                else if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count == 1)
                {
                    DataRow drArtikel = ArtikelVarianten.dtMdeArtikelVarianten.Rows[0];
                    Eingabe = (string) drArtikel["Artikelnummer"];
                    AuspraegungID = (int) drArtikel["AuspraegungID"];
                    ArtikelVarianten.ArtikelVariant.InitArtikelVariant(drArtikel);
                    gefunden = true;
                }

                // Cancelling the variant list resets the object and ends the search; later areas
                // are not tried.
                if (dres == DialogResult.Cancel)
                {
                    Reset();
                    return;
                }

                // The article rows are read by the number from the variant row, not by the scanned
                // code.
                if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count >= 1 && dres != DialogResult.Cancel)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    dtArtikelDatensatz = GetArtikelDataTableByArtikelNummer(Eingabe);
                    Cursor.Current = Cursors.Default;
                }
            }

            #endregion

            #region Artikelnummer

            // Without '*' this is an exact match and no list is shown here; with '*' it is a LIKE
            // search whose result is checked against the row limit first.
            if (dtArtikelDatensatz.Rows.Count == 0 &&
                _dbManager.Konfiguration.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer)
            {
                if (Eingabe.IndexOf("*", 0) == -1)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    dtArtikelDatensatz = GetArtikelDataTableByArtikelNummer(Eingabe);
                    Cursor.Current = Cursors.Default;
                }
                else
                {
                    string artikelnummer = Eingabe;
                    artikelnummer = artikelnummer.Replace("*", "%");
                    artikelnummer = Tools.Str2Sql(artikelnummer);
                    clause = " Mandant = " + Mandant + " AND Artikelnummer LIKE " + artikelnummer;
                    Cursor.Current = Cursors.WaitCursor;
                    dtArtikelDatensatz = GetArtikelDataTableByClause(clause);
                    Cursor.Current = Cursors.Default;
                    // Too many rows: CheckRecordCount2AuswahlForm shows its message and the rows
                    // are dropped, so the next area may still run with the same input.
                    if (!CheckRecordCount2AuswahlForm(dtArtikelDatensatz))
                    {
                        dtArtikelDatensatz.Rows.Clear();
                    }

                    // Returns the only row without a list; when the user cancels a list of several
                    // rows, those rows stay in the table, the later areas are skipped and
                    // InitArtikelKHK loads nothing.
                    drArtikelDatensatz = LoadAuswahlForm2ArtikelDataRow(dtArtikelDatensatz);
                }
            }

            #endregion

            #region Matchcode

            // Prefix search on the matchcode, e.g. Tee*rot is searched as Tee%rot%, with the same
            // row limit as the number search.
            if (dtArtikelDatensatz.Rows.Count == 0 &&
                _dbManager.Konfiguration.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode)
            {
                string matchcode = Eingabe;
                matchcode = matchcode.Replace("*", "%");
                matchcode = matchcode + "%";
                matchcode = Tools.Str2Sql(matchcode);

                Cursor.Current = Cursors.WaitCursor;
                dtArtikelDatensatz = GetArtikelDataTableByMatchcode(matchcode);
                Cursor.Current = Cursors.Default;
                if (!CheckRecordCount2AuswahlForm(dtArtikelDatensatz))
                {
                    dtArtikelDatensatz.Rows.Clear();
                }

                drArtikelDatensatz = LoadAuswahlForm2ArtikelDataRow(dtArtikelDatensatz);
            }

            #endregion

            #region Bestellnummer

            // Looks for supplier order numbers starting with the raw input; '*' is not translated
            // to '%' here.
            if (dtArtikelDatensatz.Rows.Count == 0 &&
                _dbManager.Konfiguration.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer)
            {
                ArtikelLieferant artLief = new ArtikelLieferant(_dbManager, Mandant);

                clause = "KHKArtikelLieferant.Mandant = " + Mandant + " AND KHKArtikelLieferant.Bestellnummer LIKE " +
                         Tools.Str2Sql(Eingabe + "%", false);
                Cursor.Current = Cursors.WaitCursor;
                artLief.ReadArtikelLieferantByClause(clause);
                Cursor.Current = Cursors.Default;
                if (artLief.dtArtikelLieferant.Rows.Count > 0)
                {
                    string lieferantennummer;
                    dres = artLief.OpenArtikelLieferantAuswahlForm(out Artikelnummer, out AuspraegungID,
                                                                   out lieferantennummer);
                    // The supplier's variant is kept in selectedAuspraegungsID, since
                    // InitArtikelKHK would otherwise leave AuspraegungID at 0.
                    if (dres != DialogResult.Cancel && Artikelnummer != "")
                    {
                        gefunden = true;
                        selectedAuspraegungsID = AuspraegungID;
                        Cursor.Current = Cursors.WaitCursor;
                        dtArtikelDatensatz = GetArtikelDataTableByArtikelNummer(Artikelnummer);
                        Cursor.Current = Cursors.Default;
                    }
                }
            }

            #endregion

            #region Charge

            // Looks up the exact batch number in KHKChargen and joins the article rows; the chosen
            // row carries the Charge column, which InitArtikelKHK adds to Chargen. Several
            // articles with that batch open the article list.
            if (dtArtikelDatensatz.Rows.Count == 0 &&
                _dbManager.Konfiguration.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge)
            {
                string query = "SELECT KHKArtikel.*, KHKChargen.Charge FROM KHKArtikel " +
                               " INNER JOIN KHKChargen " +
                               " ON " +
                               " (KHKArtikel.Mandant = KHKChargen.Mandant AND KHKArtikel.Artikelnummer = KHKChargen.Artikel)" +
                               " WHERE KHKChargen.Charge = " + Tools.Str2Sql(Eingabe) + " AND KHKChargen.Mandant = " +
                               Mandant;
                Cursor.Current = Cursors.WaitCursor;
                dtArtikelDatensatz = _dbManager.GetDataTable(query, "KHKArtikel");
                Cursor.Current = Cursors.Default;
                drArtikelDatensatz = LoadAuswahlForm2ArtikelDataRow(dtArtikelDatensatz);
            }

            #endregion

            // Loads the chosen row; when it loads, AuspraegungID is 0 until the steps below set
            // it.
            InitArtikelKHK(dtArtikelDatensatz, drArtikelDatensatz);

            // For articles found by number, matchcode or batch, the variants are read by article
            // number, rows of other articles are removed, the list is narrowed to the proposed
            // variant when one is set and present, then several rows open the variant list and one
            // row is taken directly.
            if (IsInitialize && !gefunden)
            {
                // Runs only when exactly one article row was found; for a row chosen from several,
                // AuspraegungID stays 0 unless the ArtikelVariant check at the end sets it.
                if (dtArtikelDatensatz.Rows.Count == 1)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    ArtikelVarianten.ReadArtikelVariantenByArtikelnummer(Artikelnummer);
                    Cursor.Current = Cursors.Default;

                    // Removes variant rows of other article numbers. After each removal the scan
                    // restarts at index 0 because later rows shift down; e.g. rows A, B, A for
                    // article A: keep A, remove B and restart, keep both A rows, stop at index 2.
                    // The empty-table check keeps Rows[0] from throwing.
                    int i = 0;
                    do
                    {
                        if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count == 0)
                        {
                            break;
                        }

                        DataRow drVarianten = ArtikelVarianten.dtMdeArtikelVarianten.Rows[i];
                        if ((string) drVarianten["Artikelnummer"] != Artikelnummer)
                        {
                            ArtikelVarianten.dtMdeArtikelVarianten.Rows.Remove(drVarianten);
                            i = 0;
                            continue;
                        }

                        i = i + 1;
                    } while (i < ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count);

                    bool bolAuspraegungsIDGefunden = false;
                    // A row filter tests whether the proposed variant exists; it is cleared again
                    // so the table's default view is left unfiltered.
                    if (_auspraegungIDVorschlag.HasValue)
                    {
                        ArtikelVarianten.dtMdeArtikelVarianten.DefaultView.RowFilter = "AuspraegungID = " +
                                                                                       _auspraegungIDVorschlag;
                        if (ArtikelVarianten.dtMdeArtikelVarianten.DefaultView.Count > 0)
                        {
                            bolAuspraegungsIDGefunden = true;
                        }

                        ArtikelVarianten.dtMdeArtikelVarianten.DefaultView.RowFilter = "";
                    }

                    // Narrowing happens only if the proposal matched: with proposal 7 and variants
                    // 3, 7 and 9 only 7 remains and is taken without a list; with proposal 8 all
                    // three stay and the list opens.
                    if (_auspraegungIDVorschlag != null && _auspraegungIDVorschlag.HasValue)
                    {
                        if (bolAuspraegungsIDGefunden)
                        {
                            i = 0;
                            do
                            {
                                if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count == 0)
                                {
                                    break;
                                }

                                DataRow drVarianten = ArtikelVarianten.dtMdeArtikelVarianten.Rows[i];
                                if ((int) drVarianten["AuspraegungID"] != _auspraegungIDVorschlag)
                                {
                                    ArtikelVarianten.dtMdeArtikelVarianten.Rows.Remove(drVarianten);
                                    i = 0;
                                    continue;
                                }

                                i = i + 1;
                            } while (i < ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count);
                        }
                    }

                    // Cancelling the variant list resets the whole object, so IsInitialize is
                    // false and the final step is skipped.
                    if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count > 1)
                    {
                        dres = ArtikelVarianten.OpenVariantenAuswahlForm(out Artikelnummer, out AuspraegungID);
                        if (dres == DialogResult.Cancel)
                        {
                            Reset();
                        }
                    }
                    else if (ArtikelVarianten.dtMdeArtikelVarianten.Rows.Count == 1)
                    {
                        DataRow drArtikel = ArtikelVarianten.dtMdeArtikelVarianten.Rows[0];
                        AuspraegungID = (int) drArtikel["AuspraegungID"];
                        ArtikelVarianten.ArtikelVariant.InitArtikelVariant(drArtikel);
                    }
                }
            }
            else if (IsInitialize)
            {
                // Article and variant came from the EAN or supplier step. The supplier's variant
                // is restored here; for an EAN hit selectedAuspraegungsID is still 0 and the step
                // below supplies the variant.
                if (gefunden)
                {
                    AuspraegungID = selectedAuspraegungsID;
                }
            }

            // Whenever ArtikelVariant holds an initialised variant, its AuspraegungID replaces
            // whatever was set above.
            if (IsInitialize)
            {
                if (ArtikelVarianten.ArtikelVariant.IsInitialize)
                {
                    AuspraegungID = ArtikelVarianten.ArtikelVariant.AuspraegungID;
                }
            }
        }


        /// <summary>
        ///     Initialisiert das Objekt ArtikelLieferant
        /// </summary>
        public void InitArtikelLieferant()
        {
            // Needs a loaded article. Reads the local supplier rows for this article and variant
            // and sets drArtikelLieferant to the only row, the row picked in the supplier list, or
            // null when there is none.
            if (!IsInitialize) return;

            string Clause = string.Empty;

            // A new supplier object replaces any earlier one, so a previous supplier choice is
            // dropped.
            ArtikelLieferant = null;
            ArtikelLieferant = new ArtikelLieferant(_dbManager, Mandant);

            Clause = "KHKArtikelLieferant.Artikelnummer = " + Tools.Str2Sql(Artikelnummer) +
                     " AND KHKArtikelLieferant.Mandant = " + Mandant +
                     " AND KHKArtikelLieferant.AuspraegungID = " + AuspraegungID;
            ArtikelLieferant.ReadArtikelLieferantByClause(Clause);
            if (ArtikelLieferant.dtArtikelLieferant.Rows.Count > 1)
            {
                string artikelnummer;
                int auspraegungsID;
                string lieferantennummer;
                DialogResult dres = ArtikelLieferant.OpenArtikelLieferantAuswahlForm(out artikelnummer, out auspraegungsID,
                                                              out lieferantennummer);
                // The chosen supplier is found again by a row filter on supplier, article, Mandant
                // and variant; DefaultView[0] is the first match and the filter stays on the view.
                // On cancel drArtikelLieferant stays as the new object holds it.
                if (dres != DialogResult.Cancel && artikelnummer != "" && lieferantennummer != "")
                {
                    string condition = "Lieferant = " + Tools.Str2Sql(lieferantennummer) + " AND Artikelnummer = " +
                                       Tools.Str2Sql(artikelnummer) + " AND Mandant = " + Mandant +
                                       " AND AuspraegungID = " + auspraegungsID;
                    ArtikelLieferant.dtArtikelLieferant.DefaultView.RowFilter = condition;
                    ArtikelLieferant.drArtikelLieferant =
                        ArtikelLieferant.dtArtikelLieferant.DefaultView[0].Row;
                }
            }
            else if (ArtikelLieferant.dtArtikelLieferant.Rows.Count == 1)
            {
                ArtikelLieferant.drArtikelLieferant = ArtikelLieferant.dtArtikelLieferant.Rows[0];
            }
            else if (ArtikelLieferant.dtArtikelLieferant.Rows.Count == 0)
            {
                ArtikelLieferant.drArtikelLieferant = null;
            }
        }


        /// <summary> 
        /// Druchsucht alle Artikel vom Lieferant
        /// </summary>
        /// <param name="defaultLieferant">wenn dieser vorhanden ist wird er bevorzugt behandelt und eine Auswahl wird nicht angeboten</param>
        public void InitArtikelLieferantFromPublisher(string defaultLieferant)
        {
            // Uses the supplier rows cached by GetKHKArtikelLieferant instead of a local query, so
            // that call must come first; without a loaded article or a cache nothing changes.
            if (!IsInitialize) return;
            if (_dsKHKArtikelLieferant == null) return;

            string Clause = string.Empty;

            ArtikelLieferant = null;
            ArtikelLieferant = new ArtikelLieferant(_dbManager, Mandant);
            ArtikelLieferant.SetArtikelLieferant(_dsKHKArtikelLieferant.Tables[0]);

            if (ArtikelLieferant.dtArtikelLieferant.Rows.Count > 1)
            {
                string artikelnummer;
                int auspraegungsID;
                string lieferantennummer;

                bool bolAuswahl = true;
                // A default supplier skips the list only when the filter on it, with the current
                // article and variant, leaves exactly one row; zero or two matching rows still
                // open the list.
                if (defaultLieferant != string.Empty)
                {
                    string condition = "Lieferant = " + Tools.Str2Sql(defaultLieferant) + " AND Artikelnummer = " +
                                       Tools.Str2Sql(Artikelnummer) + " AND Mandant = " + Mandant +
                                       " AND AuspraegungID = " + AuspraegungID;
                    ArtikelLieferant.dtArtikelLieferant.DefaultView.RowFilter = condition;
                    if (ArtikelLieferant.dtArtikelLieferant.DefaultView.Count == 1)
                    {
                        bolAuswahl = false;
                    }
                }

                if (bolAuswahl)
                {
                    DialogResult dres = ArtikelLieferant.OpenArtikelLieferantAuswahlForm(out artikelnummer,
                                                                                         out auspraegungsID,
                                                                                         out lieferantennummer);
                    if (dres != DialogResult.Cancel && artikelnummer != "" && lieferantennummer != "")
                    {
                        string condition = "Lieferant = " + Tools.Str2Sql(lieferantennummer) + " AND Artikelnummer = " +
                                           Tools.Str2Sql(artikelnummer) + " AND Mandant = " + Mandant +
                                           " AND AuspraegungID = " + auspraegungsID;
                        ArtikelLieferant.dtArtikelLieferant.DefaultView.RowFilter = condition;
                        ArtikelLieferant.drArtikelLieferant =
                            ArtikelLieferant.dtArtikelLieferant.DefaultView[0].Row;
                    }
                }
                else
                {
                    // Takes the single row the default-supplier filter left in the view.
                    string condition = "Lieferant = " + Tools.Str2Sql(defaultLieferant) + " AND Artikelnummer = " +
                                       Tools.Str2Sql(Artikelnummer) + " AND Mandant = " + Mandant +
                                       " AND AuspraegungID = " + AuspraegungID;
                    ArtikelLieferant.dtArtikelLieferant.DefaultView.RowFilter = condition;
                    ArtikelLieferant.drArtikelLieferant =
                        ArtikelLieferant.dtArtikelLieferant.DefaultView[0].Row;
                }
            }
            else if (ArtikelLieferant.dtArtikelLieferant.Rows.Count == 1)
            {
                ArtikelLieferant.drArtikelLieferant = ArtikelLieferant.dtArtikelLieferant.Rows[0];
            }
            else if (ArtikelLieferant.dtArtikelLieferant.Rows.Count == 0)
            {
                ArtikelLieferant.drArtikelLieferant = null;
            }
        }


        /// <summary>
        /// Initialisiert den ausgewählten Artikel aus den Publisher
        /// </summary>
        public DialogResult InitArtikelFromPublisher()
        {
            // Works on the DataSet cached by GetKHKArtikel: table 0 holds article rows, table 1
            // variant rows. Returns None without a cache, without article rows or when no article
            // ends up loaded, Cancel after a cancelled variant list and Reset, and OK once the
            // article and its variant are set.
            DataTable dtArtikelDatensatz = new DataTable("KHKArtikel");
            DataRow drArtikelDatensatz = null;
            string clause;
            int selectedAuspraegungsID = 0;
            DataTable dtArtikelVariante = new DataTable("KHKArtikelVarianten");
            DialogResult dres = DialogResult.None;

            if (_dsKHKArtikel == null)
            {
                return DialogResult.None;
            }

            dtArtikelDatensatz = _dsKHKArtikel.Tables[0];
            if (dtArtikelDatensatz.Rows.Count == 0)
            {
                return DialogResult.None;
            }

            // A single row is taken directly; several rows open the article list, which returns
            // null on cancel.
            if (dtArtikelDatensatz.Rows.Count == 1)
            {
                drArtikelDatensatz = dtArtikelDatensatz.Rows[0];
            }
            else if (dtArtikelDatensatz.Rows.Count > 1)
            {
                drArtikelDatensatz = LoadAuswahlForm2ArtikelDataRow(dtArtikelDatensatz);
            }

            InitArtikelKHK(dtArtikelDatensatz, drArtikelDatensatz);
            if (IsInitialize)
            {
                // The variant rows are filtered exactly as in SuchenArtikel: other article numbers
                // removed, then narrowed to the proposed variant only if it is present.
                dtArtikelVariante = _dsKHKArtikel.Tables[1];
                int i = 0;
                do
                {
                    if (dtArtikelVariante.Rows.Count == 0)
                    {
                        break;
                    }

                    DataRow drVarianten = dtArtikelVariante.Rows[i];
                    if ((string) drVarianten["Artikelnummer"] != Artikelnummer)
                    {
                        dtArtikelVariante.Rows.Remove(drVarianten);
                        i = 0;
                        continue;
                    }

                    i = i + 1;
                } while (i < dtArtikelVariante.Rows.Count);

                bool bolAuspraegungsIDGefunden = false;
                if (_auspraegungIDVorschlag.HasValue)
                {
                    dtArtikelVariante.DefaultView.RowFilter = "AuspraegungID = " + _auspraegungIDVorschlag;
                    if (dtArtikelVariante.DefaultView.Count > 0)
                    {
                        bolAuspraegungsIDGefunden = true;
                    }

                    dtArtikelVariante.DefaultView.RowFilter = "";
                }

                if (_auspraegungIDVorschlag != null && _auspraegungIDVorschlag.HasValue)
                {
                    if (bolAuspraegungsIDGefunden)
                    {
                        i = 0;
                        do
                        {
                            if (dtArtikelVariante.Rows.Count == 0)
                            {
                                break;
                            }

                            DataRow drVarianten = dtArtikelVariante.Rows[i];
                            if ((int) drVarianten["AuspraegungID"] != _auspraegungIDVorschlag)
                            {
                                dtArtikelVariante.Rows.Remove(drVarianten);
                                i = 0;
                                continue;
                            }

                            i = i + 1;
                        } while (i < dtArtikelVariante.Rows.Count);
                    }
                }

                // Several variants are handed to ArtikelVarianten so its list shows them; the
                // article number the list returns is not needed and lands in clause.
                if (dtArtikelVariante.Rows.Count > 1)
                {
                    ArtikelVarianten.InitKHKArtikelVarianten(dtArtikelVariante);
                    dres = ArtikelVarianten.OpenVariantenAuswahlForm(out clause, out selectedAuspraegungsID);
                    if (dres == DialogResult.Cancel)
                    {
                        Reset();
                        return DialogResult.Cancel;
                    }

                    // An initialised ArtikelVariant replaces the ID returned by the list.
                    if (ArtikelVarianten.ArtikelVariant.IsInitialize)
                    {
                        selectedAuspraegungsID = ArtikelVarianten.ArtikelVariant.AuspraegungID;
                    }
                }
                else if (dtArtikelVariante.Rows.Count == 1)
                {
                    DataRow drArtikel = dtArtikelVariante.Rows[0];
                    ArtikelVarianten.ArtikelVariant.InitArtikelVariant(drArtikel);
                    selectedAuspraegungsID = ArtikelVarianten.ArtikelVariant.AuspraegungID;
                }
            }

            // AuspraegungID is applied only now because InitArtikelKHK set it to 0; with no
            // variant rows it stays 0.
            if (IsInitialize)
            {
                AuspraegungID = selectedAuspraegungsID;
                dres = DialogResult.OK;
            }

            // The cache is disposed after use, so a second call returns None until GetKHKArtikel
            // runs again.
            if (_dsKHKArtikel != null)
            {
                _dsKHKArtikel.Dispose();
                _dsKHKArtikel = null;
            }

            return dres;
        }


        /// <summary>
        /// Reset clears this proposal, so set it after any Reset and before SuchenArtikel or
        /// InitArtikelFromPublisher.
        /// </summary>
        public void SetAuspraegungIDVorschlag(int auspraegungID)
        {
            _auspraegungIDVorschlag = auspraegungID;
        }

        /// <summary>
        ///     Setzt alle Werte auf den Ursprungszustand
        /// </summary>
        public void Reset()
        {
            // Clears the article data, the variant state, the article list and the server and
            // stock caches, and sets IsInitialize false. Some fields keep their values, among them
            // VerpackungseinheitVK, UmrechnungsfaktorVPVK, USER_PalettenLadungstraeger,
            // USER_MHDSonderregel, Lagerfuehrung, Chargen, SelectedChargen, VorPosID,
            // Seriennummer, ArtikelLieferant, ArtikelRestlaufzeit, the serial number cache and
            // SelectedLager.
            Artikelnummer = string.Empty;
            AuspraegungID = 0;
            Variante = string.Empty;
            Matchcode = string.Empty;
            Bezeichnung1 = string.Empty;
            Bezeichnung2 = string.Empty;
            EANNummer = string.Empty;
            Nachweispflicht = 0;
            Verkaufsmengeneinheit = string.Empty;
            DezimalstellenVK = 0;
            Chargenpflicht = 0;
            DezimalstellenEK = 0;
            Basismengeneinheit = string.Empty;
            DezimalstellenBasis = 0;
            Lagermengeneinheit = string.Empty;
            Einkaufsmengeneinheit = string.Empty;
            DezimalstellenLager = 0;
            HauptlagerplatzID = 0;
            UmrechnungsfaktorVK = 0;
            UmrechnungsFaktorLME = 0;
            Einkaufspreis = 0;
            Verkaufspreis = 0;
            USER_EANUnterVP = string.Empty;
            USER_CUinVKME = 0;
            // new Verbrauchereinheit() gives C# default values, so USER_VerbraucherEinheitME
            // becomes null here, not the empty string the struct's own Reset sets.
            USER_Verbrauchereinheit = new Verbrauchereinheit();
            USER_Handelseinheit = new Handelseinheit();
            USER_EANHandelseinheit = string.Empty;
            USER_EANPalette = string.Empty;
            USER_StckLage = 0;
            USER_ColliUmrechnung = 0;
            USER_IstScannerMHDAutovergabe = false;
            USER_MHD = 0;
            USER_MHDME = "";
            USER_PickplatzID = 0;
            USER_VPVKUmrechnung = 0;
            // Needs ArtikelVarianten to exist; its variant table becomes null until the next
            // variant read.
            ArtikelVarianten.dtMdeArtikelVarianten = null;
            ArtikelVarianten.ArtikelVariant = new ArtikelVariant(_dbManager,_tools);
            ArtikelList = new DataTable();
            // The caches are dropped without Dispose, unlike in the Clear methods.
            _dsArtikelLagerplatzbestaendeChargen = null;
            _dsArtikelLagerplatzbestaende = null;
            _dsKHKArtikel = null;
            _dsKHKArtikelLieferant = null;
            _auspraegungIDVorschlag = null;
            IsInitialize = false;
        }


        /// <summary>
        ///     Liefert die Artikelnummer zu einem Vorgang
        /// </summary>
        public string GetArtikelnummerZuVorgangID(int grundlageID, string clause, out int vorPosID, out string seriennummer)
        {

            // Returns an empty string, with vorPosID 0 and an empty seriennummer, when clause is
            // empty, when Grundlage grundlageID does not exist, when the query gives no rows or no
            // table, or when the serial number list is cancelled.
            vorPosID = 0;
            seriennummer = string.Empty;

            if (clause == null || clause == string.Empty)
                return string.Empty;

            Structurs.Grundlage g = _tools.Grundlage(grundlageID);
            if (!g.Exist)
                return string.Empty;

            Structurs.Grundlage grundlage = _tools.Grundlage(grundlageID);
            string sql = grundlage.Wert;
            // The Grundlage value is a format string: {0} receives clause and {1} the Mandant, so
            // clause X with Mandant 1 fills those placeholders with X and 1. The query runs on the
            // publisher.
            sql = String.Format(sql, clause, Mandant.ToString());

            DataTable dtVorgaenge = _dbManager.GetDataTableFromPublisher(sql, "");
            String artikelnummer = String.Empty;
            seriennummer = String.Empty;

            // One row is taken directly; the fields VorPosID and Seriennummer change only when a
            // row is taken.
            if (dtVorgaenge != null && dtVorgaenge.Rows.Count == 1)
            {
                artikelnummer = dtVorgaenge.Rows[0].IsNull("Artikelnummer") ? String.Empty : (string)dtVorgaenge.Rows[0]["Artikelnummer"];
                seriennummer = dtVorgaenge.Rows[0].IsNull("Seriennummer") ? String.Empty : (string)dtVorgaenge.Rows[0]["Seriennummer"];
                vorPosID = dtVorgaenge.Rows[0].IsNull("VorPosID") ? 0 : (int)dtVorgaenge.Rows[0]["VorPosID"];
                VorPosID = vorPosID;
                Seriennummer = seriennummer;
            }
            else if (dtVorgaenge != null && dtVorgaenge.Rows.Count > 1)
            {
                int selectedItem = -1;
                // The returned index is the list position, which equals the row index because the
                // list holds one item per row in table order.
                DialogResult dres = OpenArtikelSeriennummerAuswahlForm(out selectedItem, dtVorgaenge);
                if (dres == DialogResult.OK && selectedItem != -1)
                {
                    DataRow dr = (DataRow)dtVorgaenge.Rows[selectedItem];
                    artikelnummer = dr.IsNull("Artikelnummer") ? String.Empty : (string)dr["Artikelnummer"];
                    seriennummer = dr.IsNull("Seriennummer") ? String.Empty : (string)dr["Seriennummer"];
                    vorPosID = dr.IsNull("VorPosID") ? 0 : (int)dr["VorPosID"];
                    VorPosID = vorPosID;
                    Seriennummer = seriennummer;
                }
            }
            return artikelnummer;
        }


        /// <summary>
        ///Öffnet das Dialogfenster zur Artikel-Seriennummernauswahl
        /// </summary>
        /// <param name="selectedIndex"></param>
        /// <param name="dt"></param>
        public DialogResult OpenArtikelSeriennummerAuswahlForm(out int selectedIndex, DataTable dt)
        {
            // -1 when the list is cancelled or nothing is selected; the first item is preselected,
            // so OK without touching the list returns 0.
            selectedIndex = -1;
            string headerArtikelnummer = Strings.String("*", 9).String;
            string headerSeriennummer = "Seriennummer";

            frmAuswahl forms = new frmAuswahl();
            forms.Text = Strings.String("*", 8).String;
            forms.lstView.View = View.Details;
            forms.lstView.CheckBoxes = false;
            forms.lstView.FullRowSelect = true;

            forms.lstView.Columns.Add(headerArtikelnummer, -2, HorizontalAlignment.Left);
            forms.lstView.Columns.Add(headerSeriennummer, -2, HorizontalAlignment.Left);

            loadArtikelSeriennummerInForm(forms, dt);

            if (forms.lstView.Items.Count > 0)
                forms.lstView.Items[0].Selected = true;

            forms.ShowDialog();
            if (forms.DialogResult == DialogResult.OK)
            {
                if (forms.lstView.SelectedIndices.Count != 0)
                {
                    selectedIndex = forms.lstView.SelectedIndices[0];
                }
            }
            return forms.DialogResult;
        }

        /// <summary>
        /// Adds one item per row in table order, which callers rely on to map the selected index
        /// back to a row. Artikelnummer is cast without a NULL check, so every row must carry it; a
        /// NULL Seriennummer shows as empty.
        /// </summary>
        private void loadArtikelSeriennummerInForm(frmAuswahl frmArtikelSeriennummerAuswahl, DataTable dt)
        {
            string artikelnummer = String.Empty;
            string seriennummer = String.Empty;
            for (int i = 0; dt.Rows.Count > i; i++)
            {
                DataRow dr = (DataRow)dt.Rows[i];
                ListViewItem item = new ListViewItem();
                artikelnummer = (string)dr["Artikelnummer"];
                seriennummer = dr.IsNull("Seriennummer") ? String.Empty : (string)dr["Seriennummer"];
                item.Text = artikelnummer;
                item.SubItems.Add(seriennummer);
                frmArtikelSeriennummerAuswahl.lstView.Items.Add(item);
            }
        }


        /// <summary>
        ///     Liefert das Artikelstamm aus der abaArtikelDB
        /// </summary>
        /// <param name="sucheBereich">
        ///     Auf welchen Bereich bezieht sich die Suche
        /// </param>
        /// <param name="clause"> Where-Klausel zum Sql-Query</param>
        /// <returns></returns>
        public DataSet GetKHKArtikel(Konfigurator.ArtikelSucheBereich sucheBereich, string clause)
        {
            // Calls up to three stored procedures in turn (EAN, article number, matchcode with an
            // added '%'), each only when its area is enabled and no earlier call found rows. An
            // empty result becomes null so the next area runs; a null from ExecuteProcedure ends
            // the cascade at once. The result is also cached for InitArtikelFromPublisher.
            List<SqlParameter> paramList;
            _dsKHKArtikel = null;
            paramList = new List<SqlParameter>();

            clause = clause.Replace("'", "''");
            if (sucheBereich.EANNummer)
            {
                SqlParameter param1 = new SqlParameter("@Mandant", SqlDbType.SmallInt);
                param1.Value = Mandant;
                paramList.Add(param1);
                SqlParameter param2 = new SqlParameter("@EANNummer", SqlDbType.VarChar);
                param2.Value = clause;
                paramList.Add(param2);
                _dsKHKArtikel = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelByEAN", paramList);
                if (_dsKHKArtikel == null)
                    return _dsKHKArtikel;
                // Assumes the procedure returns at least one table.
                if (_dsKHKArtikel.Tables[0].Rows.Count == 0)
                    _dsKHKArtikel = null;
            }

            if (sucheBereich.Artikelnummer)
            {
                if (_dsKHKArtikel == null)
                {
                    paramList.Clear();

                    SqlParameter param1 = new SqlParameter("@Mandant", SqlDbType.SmallInt);
                    param1.Value = Mandant;
                    paramList.Add(param1);

                    SqlParameter param2 = new SqlParameter("@Artikelnummer", SqlDbType.VarChar);
                    param2.Value = clause;
                    paramList.Add(param2);

                    _dsKHKArtikel = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelByArtikelnummer", paramList);
                    if (_dsKHKArtikel == null)
                        return _dsKHKArtikel;
                    if (_dsKHKArtikel.Tables[0].Rows.Count == 0)
                        _dsKHKArtikel = null;
                }
            }

            if (sucheBereich.Matchcode)
            {
                if (_dsKHKArtikel == null)
                {
                    paramList.Clear();

                    SqlParameter param1 = new SqlParameter("@Mandant", SqlDbType.SmallInt);
                    param1.Value = Mandant;
                    paramList.Add(param1);

                    SqlParameter param2 = new SqlParameter("@Matchcode", SqlDbType.VarChar);
                    param2.Value = clause + "%";
                    paramList.Add(param2);

                    _dsKHKArtikel = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelByMatchcode", paramList);
                    if (_dsKHKArtikel == null)
                        return _dsKHKArtikel;
                    if (_dsKHKArtikel.Tables[0].Rows.Count == 0)
                        _dsKHKArtikel = null;
                }
            }

            if (_dsKHKArtikel != null)
            {
                // The DataSet name distinguishes this result from the supplier request, which gets
                // its own name.
                _dsKHKArtikel.DataSetName = "ArtikelRequest";
            }

            return _dsKHKArtikel;
        }


        /// <summary>
        ///     Liefert das Artikellieferant aus der abaArtikelDB
        /// </summary>
        /// <param name="sucheBereich">
        ///     Auf welchen Bereich bezieht sich die Suche
        /// </param>
        /// <param name="clause"> Where-Klausel zum Sql-Query</param>
        /// <returns></returns>
        public DataSet GetKHKArtikelLieferant(Konfigurator.ArtikelSucheBereich sucheBereich, string clause)
        {
            // Same cascade for supplier rows, except that a null result does not stop it and the
            // next enabled area is still tried. The result is cached for
            // InitArtikelLieferantFromPublisher.
            List<SqlParameter> paramList = null;
            _dsKHKArtikelLieferant = null;
            if (sucheBereich.EANNummer)
            {
                paramList = new List<SqlParameter>();

                SqlParameter param1 = new SqlParameter("@Mandant", SqlDbType.SmallInt);
                param1.Value = Mandant;
                paramList.Add(param1);
                SqlParameter param2 = new SqlParameter("@EANNummer", SqlDbType.VarChar);
                param2.Value = clause;
                paramList.Add(param2);
                _dsKHKArtikelLieferant = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelLieferantByEANNummer",
                                                                     paramList);
                // Empty results become null so the following areas run.
                if (_dsKHKArtikelLieferant != null && _dsKHKArtikelLieferant.Tables[0].Rows.Count == 0)
                    _dsKHKArtikelLieferant = null;
            }

            if (sucheBereich.Artikelnummer)
            {
                if (_dsKHKArtikelLieferant == null)
                {
                    paramList = new List<SqlParameter>();

                    SqlParameter param1 = new SqlParameter("@Mandant", SqlDbType.SmallInt);
                    param1.Value = Mandant;
                    paramList.Add(param1);

                    SqlParameter param2 = new SqlParameter("@Artikelnummer", SqlDbType.VarChar);
                    param2.Value = clause;
                    paramList.Add(param2);

                    _dsKHKArtikelLieferant = _dbManager.ExecuteProcedure(
                        "abaMDEsp_getArtikelLieferantByArtikelnummer", paramList);
                    if (_dsKHKArtikelLieferant != null && _dsKHKArtikelLieferant.Tables[0].Rows.Count == 0)
                        _dsKHKArtikelLieferant = null;
                }
            }
            if (sucheBereich.Matchcode)
            {
                if (_dsKHKArtikelLieferant == null)
                {
                    paramList = new List<SqlParameter>();

                    SqlParameter param1 = new SqlParameter("@Mandant", SqlDbType.SmallInt);
                    param1.Value = Mandant;
                    paramList.Add(param1);
                    SqlParameter param2 = new SqlParameter("@Matchcode", SqlDbType.VarChar);
                    param2.Value = clause + "%";
                    paramList.Add(param2);
                    _dsKHKArtikelLieferant = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelLieferantByMatchcode",
                                                                         paramList);
                    if (_dsKHKArtikelLieferant != null && _dsKHKArtikelLieferant.Tables[0].Rows.Count == 0)
                        _dsKHKArtikelLieferant = null;
                }
            }

            if (_dsKHKArtikelLieferant != null)
            {
                _dsKHKArtikelLieferant.DataSetName = "ArtikelLieferantRequest";
            }

            return _dsKHKArtikelLieferant;
        }

        /// <summary>
        /// Reads stock for the loaded article and variant; LagerplatzID of 0 or less calls the
        /// procedure without a location.
        /// </summary>
        public DataSet GetLagerBestand(int LagerplatzID)
        {
            _dsArtikelLagerplatzbestaende = GetLagerBestand(LagerplatzID, Mandant, Artikelnummer, AuspraegungID);
            return _dsArtikelLagerplatzbestaende;
        }

        /// <summary>
        /// The parameters shadow the fields of the same names, so this overload can read any
        /// article, but it still replaces the object's stock cache.
        /// </summary>
        public DataSet GetLagerBestand(int LagerplatzID, short Mandant, string Artikelnummer, int AuspraegungID)
        {
            _dsArtikelLagerplatzbestaende = new DataSet();
            List<SqlParameter> paramList = new List<SqlParameter>();

            SqlParameter param = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            param.Value = Mandant;
            paramList.Add(param);
            param = new SqlParameter("@Artikelnummer", SqlDbType.VarChar);
            param.Value = Artikelnummer;
            paramList.Add(param);
            param = new SqlParameter("@AuspraegungID", SqlDbType.Int);
            param.Value = AuspraegungID;
            paramList.Add(param);

            // A positive ID adds @LagerPlatzID and calls abaMDEsp_getArtikelLagerBestand; zero or
            // a negative ID calls abaMDEsp_getArtikelBestand without a location.
            if (LagerplatzID > 0)
            {
                param = new SqlParameter("@LagerPlatzID", SqlDbType.Int);
                param.Value = LagerplatzID;
                paramList.Add(param);
                _dsArtikelLagerplatzbestaende = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelLagerBestand", paramList);
            }
            else
            {
                _dsArtikelLagerplatzbestaende = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelBestand", paramList);
            }

            // A null or tableless result returns null; the cache then holds that null or empty
            // DataSet.
            if (_dsArtikelLagerplatzbestaende == null)
                return null;
            if (_dsArtikelLagerplatzbestaende.Tables.Count == 0)
                return null;

            // Renamed by position, so the procedures must return stock rows, supplier rows and
            // variant rows in this order; LoadLagerBestandForm reads them by the same positions.
            _dsArtikelLagerplatzbestaende.Tables[0].TableName = "KHKLagerplatzbestaende";
            _dsArtikelLagerplatzbestaende.Tables[1].TableName = "KHKArtikelLieferant";
            _dsArtikelLagerplatzbestaende.Tables[2].TableName = "KHKVariantenAuspraegungen";

            return _dsArtikelLagerplatzbestaende;
        }

        /// <summary>
        /// Reads batch stock for the loaded article and variant into the batch cache.
        /// </summary>
        public DataSet GetLagerBestandChargen(int LagerPlatzID)
        {
            _dsArtikelLagerplatzbestaendeChargen = GetLagerBestandChargen(LagerPlatzID, Mandant, Artikelnummer,
                                                                          AuspraegungID);
            return _dsArtikelLagerplatzbestaendeChargen;
        }

        public DataSet GetLagerBestandChargen(int LagerPlatzID, short Mandant, string Artikelnummer, int AuspraegungID)
        {
            _dsArtikelLagerplatzbestaendeChargen = new DataSet();
            List<SqlParameter> paramList = new List<SqlParameter>();

            SqlParameter param = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            param.Value = Mandant;
            paramList.Add(param);
            param = new SqlParameter("@Artikelnummer", SqlDbType.VarChar);
            param.Value = Artikelnummer;
            paramList.Add(param);
            param = new SqlParameter("@AuspraegungID", SqlDbType.Int);
            param.Value = AuspraegungID;
            paramList.Add(param);

            // Same location rule as GetLagerBestand: only a positive ID selects the per-location
            // procedure.
            if (LagerPlatzID > 0)
            {
                param = new SqlParameter("@LagerPlatzID", SqlDbType.Int);
                param.Value = LagerPlatzID;
                paramList.Add(param);
                _dsArtikelLagerplatzbestaendeChargen = _dbManager.ExecuteProcedure(
                    "abaMDEsp_getChargenLagerBestand", paramList);
            }
            else
            {
                _dsArtikelLagerplatzbestaendeChargen = _dbManager.ExecuteProcedure("abaMDEsp_getChargenBestand",
                                                                                    paramList);
            }

            if (_dsArtikelLagerplatzbestaendeChargen == null)
                return null;
            if (_dsArtikelLagerplatzbestaendeChargen.Tables.Count == 0)
                return null;

            // Two tables are expected: batch stock rows first, supplier rows second, as
            // LoadLagerBestandChargenForm reads them.
            _dsArtikelLagerplatzbestaendeChargen.Tables[0].TableName = "KHKLagerplatzbestaende";
            _dsArtikelLagerplatzbestaendeChargen.Tables[1].TableName = "KHKArtikelLieferant";

            return _dsArtikelLagerplatzbestaendeChargen;
        }

        /// <summary>
        /// Reads serial number stock for the loaded article and variant; the tables keep the names
        /// the procedure gives them.
        /// </summary>
        public DataSet GetLagerBestandSeriennummer(int LagerPlatzID)
        {
            List<SqlParameter> paramList = new List<SqlParameter>();

            SqlParameter param = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            param.Value = Mandant;
            paramList.Add(param);
            param = new SqlParameter("@Artikelnummer", SqlDbType.VarChar);
            param.Value = Artikelnummer;
            paramList.Add(param);
            param = new SqlParameter("@AuspraegungID", SqlDbType.Int);
            param.Value = AuspraegungID;
            paramList.Add(param);

            // Any non-zero LagerPlatzID, negative included, adds @LagerPlatzID and selects the
            // per-location procedure; only 0 reads without a location.
            if (LagerPlatzID != 0)
            {
                param = new SqlParameter("@LagerPlatzID", SqlDbType.Int);
                param.Value = LagerPlatzID;
                paramList.Add(param);
                _dsArtikelLagerplatzbestaendeSeriennummern = _dbManager.ExecuteProcedure(
                    "abaMDEsp_getSeriennummernLagerBestand", paramList);
            }
            else
            {
                _dsArtikelLagerplatzbestaendeSeriennummern = _dbManager.ExecuteProcedure("abaMDEsp_getSeriennummernBestand",
                                                                                          paramList);
            }
            // The same result is cached for ArtikelLagerplatzbestaendeSeriennummern and may be
            // null.
            return _dsArtikelLagerplatzbestaendeSeriennummern;
        }

        /// <summary>
        ///     Setzt den Hauptlagerplatz für einen Artikel
        /// </summary>
        /// <param name="platzID"></param>
        /// <param name="t"></param>
        public void UpdateKHKArtikelLagerplatz(int platzID, SqlCeTransaction t)
        {
            // Sets PlatzID for the current article on the server first; HauptlagerplatzID of this
            // object is not changed.
            string clause;

            clause = "UPDATE KHKArtikel SET PlatzID = " + platzID + " WHERE Artikelnummer = " +
                     Tools.Str2Sql(Artikelnummer) + " AND Mandant = " + Mandant;
            int returnValue = 0;
            try
            {
                returnValue = _dbManager.ExecuteNonQueryPublisher(clause);
                // A return value of -1 is turned into an exception so it takes the same path as a
                // failed call.
                if (returnValue == -1)
                    throw new Exception();
            }
            catch
            {
                // On failure the statement runs locally inside transaction t, unless
                // t.TrackingContext equals the value from GetTransactionErrorNummer, in which case
                // the statement is only written to the log. t must not be null when the server
                // call fails.
                if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
                {
                    _dbManager.ExecuteNonQuery(clause, t);
                    Log.AddLine("--UpdateKHKArtikelLagerplatz - Error");
                }
                else
                {
                    Log.AddLine(clause);
                }
            }
            clause = null;
        }

        /// <summary>
        ///     Öffnet das ListViewForm zur Anzeige des Lagerbestands des Artikels
        /// </summary>
        public DialogResult OpenLagerBestandDialog()
        {
            // Shows the last GetLagerBestand result; without a cache the list is empty and the
            // total 0.
            return OpenLagerBestandDialog(_dsArtikelLagerplatzbestaende);
        }


        /// <summary>
        ///     Öffnet das ListViewForm zur Anzeige des Lagerbestands der Chargen
        /// </summary>
        public DialogResult OpenLagerBestandChargenDialog()
        {
            // No batch is preselected in this overload.
            return OpenLagerBestandChargenDialog(_dsArtikelLagerplatzbestaendeChargen, "");
        }

        /// <summary>
        /// charge preselects the first list row with that batch number; an empty string selects
        /// nothing.
        /// </summary>
        public DialogResult OpenLagerBestandChargenDialog(string charge)
        {
            return OpenLagerBestandChargenDialog(_dsArtikelLagerplatzbestaendeChargen, charge);
        }

        public void ReadArtikel2PaletteByEAN(string EANNummer)
        {
            // ArtikelList is always replaced by the query result; OpenArtikelAuswahlForm handles a
            // null list.
            ArtikelList = new DataTable();

            string sqlQuery;
            // Collects article numbers whose USER_EANUnterVP or USER_EANHandelseinheit, or a
            // variant's EANNummer, equals the code; UNION removes identical rows, and
            // LoadArtikelInForm shows each number only once.
            sqlQuery = " SELECT Mandant,Artikelnummer,USER_PalettenLadungstraeger FROM KHKArtikel " +
                       " WHERE Mandant = " + Mandant + " AND USER_EANUnterVP = " + Tools.Str2Sql(EANNummer) +
                       " OR USER_EANHandelseinheit = " + Tools.Str2Sql(EANNummer) +
                       " UNION " +
                       " SELECT KHKArtikelVarianten.Mandant,KHKArtikelVarianten.Artikelnummer,KHKArtikel.USER_PalettenLadungstraeger FROM KHKArtikelVarianten " +
                       " LEFT JOIN KHKArtikel " +
                       " ON " +
                       " (KHKArtikel.Mandant = KHKArtikelVarianten.Mandant AND KHKArtikel.Artikelnummer = KHKArtikelVarianten.Artikelnummer) " +
                       " WHERE KHKArtikelVarianten.Mandant = " + Mandant + " AND KHKArtikelVarianten.EANNummer = " +
                       Tools.Str2Sql(EANNummer);

            // With MitAbaArtikelEAN the extra codes from abaArtikelEAN are added with an empty
            // third column, so such rows show no LT value.
            if (_dbManager.MitAbaArtikelEAN)
            {
                sqlQuery = sqlQuery +
                           " UNION " +
                           " SELECT Mandant,Artikel as Artikelnummer,'' FROM abaArtikelEAN " +
                           " WHERE Mandant = " + Mandant + " AND EANNummer = " + Tools.Str2Sql(EANNummer);
            }

            // Sorting puts the selection list in article number order.
            sqlQuery = sqlQuery + " ORDER BY Artikelnummer";
            ArtikelList = _dbManager.GetDataTable(sqlQuery, "KHKArtikel");
        }

        /// <summary>
        /// Same query without ORDER BY; ArtikelList is replaced only when a table comes back, so
        /// the previous list survives a null result.
        /// </summary>
        public void ReadKHKArtikel2PaletteByEAN(string EANNummer)
        {
            string sqlQuery;
            sqlQuery = " SELECT Mandant,Artikelnummer,USER_PalettenLadungstraeger FROM KHKArtikel " +
                       " WHERE Mandant = " + Mandant + " AND USER_EANUnterVP = " + Tools.Str2Sql(EANNummer) +
                       " OR USER_EANHandelseinheit = " + Tools.Str2Sql(EANNummer) +
                       " UNION " +
                       " SELECT KHKArtikelVarianten.Mandant,KHKArtikelVarianten.Artikelnummer,KHKArtikel.USER_PalettenLadungstraeger FROM KHKArtikelVarianten " +
                       " LEFT JOIN KHKArtikel " +
                       " ON " +
                       " (KHKArtikel.Mandant = KHKArtikelVarianten.Mandant AND KHKArtikel.Artikelnummer = KHKArtikelVarianten.Artikelnummer) " +
                       " WHERE KHKArtikelVarianten.Mandant = " + Mandant + " AND KHKArtikelVarianten.EANNummer = " +
                       Tools.Str2Sql(EANNummer);

            if (_dbManager.MitAbaArtikelEAN)
            {
                sqlQuery = sqlQuery +
                           " UNION " +
                           " SELECT Mandant,Artikel as Artikelnummer,'' FROM abaArtikelEAN " +
                           " WHERE Mandant = " + Mandant + " AND EANNummer = " + Tools.Str2Sql(EANNummer);
            }

            DataTable dtTemp = _dbManager.GetDataTable(sqlQuery, "KHKArtikel");
            if (dtTemp != null) ArtikelList = dtTemp;
        }

        public DialogResult OpenArtikelAuswahlForm(out string Artikelnummer)
        {
            // Returns OK with an empty number when ArtikelList is null or empty, so callers must
            // test the number and not only the result. The out parameter shadows the Artikelnummer
            // field, which stays unchanged.
            Artikelnummer = string.Empty;
            if (ArtikelList == null)
            {
                return DialogResult.OK;
            }
            if (ArtikelList.Rows.Count == 0)
            {
                return DialogResult.OK;
            }

            string headerArtikelnummer = Strings.String("*", 9).String;
            string headerPalettenEan = "LT";


            frmAuswahl forms = new frmAuswahl();
            forms.Text = Strings.String("*", 8).String;
            forms.lstView.View = View.Details;
            forms.lstView.CheckBoxes = false;
            forms.lstView.FullRowSelect = true;

            forms.lstView.Columns.Add(headerArtikelnummer, -2, HorizontalAlignment.Left);
            Hashtable htAuspraengungOverview = new Hashtable();
            // The LT column is added only when the list has USER_PalettenLadungstraeger, matching
            // the sub-items LoadArtikelInForm adds.
            if (ArtikelList.Columns.Contains("USER_PalettenLadungstraeger"))
            {
                forms.lstView.Columns.Add(headerPalettenEan, -2, HorizontalAlignment.Left);
            }
            Cursor.Current = Cursors.WaitCursor;
            LoadArtikelInForm(forms);
            Cursor.Current = Cursors.Default;
            if (forms.lstView.Items.Count > 0)
                forms.lstView.Items[0].Selected = true;

            forms.ShowDialog();

            int selectedItem = 0;
            if (forms.DialogResult == DialogResult.OK)
            {
                if (forms.lstView.SelectedIndices.Count != 0)
                {
                    selectedItem = forms.lstView.SelectedIndices[0];
                    // The item text is the article number itself, so the choice maps to a number
                    // without going back to ArtikelList.
                    Artikelnummer = forms.lstView.Items[selectedItem].Text;
                }
            }

            return forms.DialogResult;
        }

        #endregion

        #region ChargenFunktionen

        /// <summary>
        ///     Offenen der ListViewFom
        /// </summary>
        /// <param name="Artikelnummer"></param>
        public DialogResult OpenChargenVerfalsdatum(string Artikelnummer)
        {
            // Shows all batches of the given article number ordered by expiry date and returns
            // only the dialog result; no selection is passed back. The first column, Index, has
            // width 0.
            string headerCharge = Strings.String("*", 228).String;
            string headerVerfallsdatum = Strings.String("*", 66).String;
            frmAuswahl forms = new frmAuswahl();
            forms.Text = Strings.String("*", 248).String;
            forms.lstView.View = View.Details;
            forms.lstView.CheckBoxes = false;
            forms.lstView.FullRowSelect = true;

            forms.lstView.Columns.Add("Index", 0, HorizontalAlignment.Left);
            forms.lstView.Columns.Add(headerCharge, -2, HorizontalAlignment.Left);
            forms.lstView.Columns.Add(headerVerfallsdatum, -2, HorizontalAlignment.Left);

            LoadAuswahlFormChargenVerfalsdatum(Artikelnummer, forms);
            forms.ShowDialog();

            return forms.DialogResult;
        }

        private void LoadAuswahlFormChargenVerfalsdatum(string Artikelnummer, frmAuswahl frmChargenVerfalsdatum)
        {
            // Each item's text is replaced by its row position, overwriting the 0 set in
            // GetItem2ChargenVerfalsdatum.
            string query = GetQuery2ChargenVerfalsdatum(Artikelnummer);
            Cursor.Current = Cursors.WaitCursor;
            DataTable dtChargenbestenad = _dbManager.GetDataTable(query, "KHKChargen");
            Cursor.Current = Cursors.Default;

            for (int i = 0; dtChargenbestenad.Rows.Count > i; i++)
            {
                DataRow drChargen = dtChargenbestenad.Rows[i];
                ListViewItem listViewItem = GetItem2ChargenVerfalsdatum(drChargen);
                listViewItem.Text = i.ToString();
                frmChargenVerfalsdatum.lstView.Items.Add(listViewItem);
            }
        }

        private string GetQuery2ChargenVerfalsdatum(string Artikelnummer)
        {
            // Ordering by Verfallsdatum puts the batches that expire first at the top.
            string query =
                "SELECT Artikelnummer,Charge, Verfallsdatum " +
                " FROM KHKChargen" +
                " WHERE Artikelnummer = " + Tools.Str2Sql(Artikelnummer, false) + " AND Mandant = " +
                Mandant + " ORDER BY Verfallsdatum";
            return query;
        }

        /// <summary>
        ///     Initialisiert das ListView-Element der ListViewForm frmChargenVerfalsdatum
        /// </summary>
        /// <returns></returns>
        private ListViewItem GetItem2ChargenVerfalsdatum(DataRow drCharge)
        {
            int i = 0;
            string Charge = string.Empty;
            DateTime Verfallsdatum;
            ListViewItem Item = new ListViewItem();

            Charge = drCharge["Charge"].ToString().Trim();
            // NULL expiry becomes DateTime(0), used as the no-date marker and shown as an empty
            // cell; other dates use Tools.CurrentDateFormat.
            Verfallsdatum = drCharge.IsNull("Verfallsdatum") ? new DateTime(0) : (DateTime) drCharge["Verfallsdatum"];

            Item.Text = i.ToString();
            Item.SubItems.Add(Charge);
            if (Verfallsdatum != new DateTime(0))
            {
                Item.SubItems.Add(Verfallsdatum.ToString(Tools.CurrentDateFormat));
            }
            else
            {
                Item.SubItems.Add("");
            }
            return Item;
        }

        #endregion ChargenFunktionen

        #region Scannereigenschaften EAN

        /// <summary>
        ///     Öffnet das Eingabeformular zur Eingabe der neuen EAN Nummer
        /// </summary>
        public string OpenForm2EanAnlegen()
        {
            // Repeats the dialog until a non-empty text is entered, showing message 407 for empty
            // input; only cancelling returns an empty string. The text is returned as typed, with
            // no check of length or digits.
            string Eingabe = string.Empty;
            frmInput frmArtikelSuche = null;

            Cursor.Current = Cursors.WaitCursor;
            frmArtikelSuche = new frmInput();
            Cursor.Current = Cursors.Default;

            frmArtikelSuche.Text = Strings.String("*", 246).String;
            frmArtikelSuche.lblInfo.Text = Strings.String("*", 246).String;

            Eingabe = String.Empty;
            Boolean invalid = false;
            do
            {
                invalid = false;
                frmArtikelSuche.ShowDialog();
                if (frmArtikelSuche.DialogResult == DialogResult.Cancel)
                {
                    return String.Empty;
                }

                Eingabe = frmArtikelSuche.ReturnValue;
                if (Eingabe == String.Empty)
                {
                    Messages.ZeigeMeldung(407);
                    invalid = true;
                }
            } while (invalid);
            return Eingabe;
        }


        /// <summary>
        ///     Speichert den neue EAN Nummer in der Palmdb
        /// </summary>
        /// <param name="artikel"></param>
        /// <param name="auspraegungID"></param>
        /// <param name="ean"></param>
        /// <returns></returns>
        public int SaveArtikelEanInPublisher(string artikel, int auspraegungID, string ean)
        {
            string query = string.Empty;
            // One statement on the publisher inserts the code only if this article, Mandant,
            // variant and code combination does not exist yet; each placeholder appears twice, {0}
            // article, {1} Mandant, {2} variant, {3} code. The value from ExecuteNonQueryPublisher
            // is returned unchanged.
            query =
                "IF NOT EXISTS(SELECT EANNummer FROM abaArtikelEAN WHERE Artikel={0} AND Mandant={1} AND AuspraegungID={2} AND EANNummer={3})" +
                " INSERT INTO abaArtikelEAN([Artikel],[Mandant],[AuspraegungID],[EANNummer]) VALUES({0},{1},{2},{3})";
            query = String.Format(query,
                                   Tools.Str2Sql(artikel), Mandant.ToString(), auspraegungID.ToString(), Tools.Str2Sql(ean));


            int dsChanged = _dbManager.ExecuteNonQueryPublisher(query);

            return dsChanged;
        }

        /// <summary>
        /// Speichert den neue EAN Nummer in der Palmdb
        /// </summary>
        /// <param name="artikel"></param>
        /// <param name="auspraegungID"></param>
        /// <param name="ean"></param>
        public void SaveArtikelEan(string artikel, int auspraegungID, string ean)
        {
            string query = string.Empty;
            DataTable dt = null;
            // Local form of the same save: the select checks for the combination first, and the
            // insert with a new RowGuid from NEWID() runs only when that select returned a table
            // without rows. A null table from the check skips the insert.
            query =
                "SELECT EANNummer FROM abaArtikelEAN WHERE Artikel=" + Tools.Str2Sql(artikel) + " AND Mandant = " + Mandant + " AND AuspraegungID = " + auspraegungID + " AND EANNummer = " + Tools.Str2Sql(ean);
            dt = _dbManager.GetDataTable(query, "abaArtikelEAN");
            if (dt == null)
            {
                return;
            }

            if (dt.Rows.Count != 0)
            {
                return;
            }


            query =
                " INSERT INTO abaArtikelEAN([Artikel],[Mandant],[AuspraegungID],[EANNummer],[RowGuid]) VALUES(" +
                Tools.Str2Sql(artikel) + "," + Mandant + "," + auspraegungID + "," + Tools.Str2Sql(ean) + ",NEWID())";
            _dbManager.ExecuteNonQuery(query);
        }

        #endregion Scannereigenschaften EAN

        #region PrivateMethods
        /// <summary>
        /// Muss im Pocket PC verwendet werden
        /// </summary>
        /// <param name="artikelnummer"></param>
        /// <param name="auspraegungID"></param>
        /// <param name="variante"></param>
        /// <param name="matchcode"></param>
        /// <param name="bezeichnung1"></param>
        /// <param name="bezeichnung2"></param>
        /// <param name="eANNummer"></param>
        /// <param name="nachweispflicht"></param>
        /// <param name="verkaufsmengeneinheit"></param>
        /// <param name="dezimalstellenVK"></param>
        /// <param name="chargenpflicht"></param>
        /// <param name="dezimalstellenEK"></param>
        /// <param name="basismengeneinheit"></param>
        /// <param name="dezimalstellenBasis"></param>
        /// <param name="lagermengeneinheit"></param>
        /// <param name="einkaufsmengeneinheit"></param>
        /// <param name="dezimalstellenLager"></param>
        /// <param name="hauptlagerplatzID"></param>
        /// <param name="umrechnungsfaktorVK"></param>
        /// <param name="umrechnungsFaktorLME"></param>
        /// <param name="einkaufspreis"></param>
        /// <param name="verkaufspreis"></param>
        /// <param name="user_EANUnterVP"></param>
        /// <param name="user_CUinVKME"></param>
        /// <param name="user_VerbraucherEinheitME"></param>
        /// <param name="user_MengeartVerbrauchereinheit"></param>
        /// <param name="user_UmrechnungVerbrauchereinheit"></param>
        /// <param name="user_HandelseinheitME"></param>
        /// <param name="user_UmrechnungHandelseinheit"></param>
        /// <param name="user_MengeartHandelseinheit"></param>
        /// <param name="user_EANHandelseinheit"></param>
        /// <param name="user_EANPalette"></param>
        /// <param name="user_StckLage"></param>
        /// <param name="user_ColliUmrechnung"></param>
        /// <param name="user_IstScannerMHDAutovergabe"></param>
        /// <param name="user_MHD"></param>
        /// <param name="user_MHDME"></param>
        /// <param name="user_PickplatzID"></param>
        /// <param name="user_VPVKUmrechnung"></param>
        /// <param name="user_MengenvorschlagMDE"></param>
        /// <param name="user_ChargennummerManuelleEingabe"></param>
        /// <param name="user_MHDManuelleEingabe"></param>
        /// <param name="user_PalettenetikettAnzahl"></param>
        /// <param name="user_IstChargeOhneMHD"></param>
        /// <param name="user_ChargennummerRegel">
        ///     Charge Flags als Bitwerte 1 = irgendein Lieferschein-Text, 2 =
        ///     externe Chargennummer, 4 = automatische Chargennummer
        /// </param>
        /// <param name="user_MHDSonderregel"></param>
        /// <param name="chargen"></param>
        /// <param name="lagerfuehrung"></param>
        private void InitArtikel(string artikelnummer, int auspraegungID, string variante, string matchcode,
                                 string bezeichnung1, string bezeichnung2, string eANNummer, short nachweispflicht,
                                 string verkaufsmengeneinheit, short dezimalstellenVK, short chargenpflicht,
                                 short dezimalstellenEK, string basismengeneinheit, short dezimalstellenBasis,
                                 string lagermengeneinheit, string einkaufsmengeneinheit, short dezimalstellenLager,
                                 int hauptlagerplatzID, decimal umrechnungsfaktorVK, decimal umrechnungsFaktorLME,
                                 decimal einkaufspreis, decimal verkaufspreis, string verpackungseinheitVK,
                                 decimal umrechnungsfaktorVPVK, string user_EANUnterVP, decimal user_CUinVKME,
                                 string user_VerbraucherEinheitME, short user_MengeartVerbrauchereinheit,
                                 double user_UmrechnungVerbrauchereinheit, string user_HandelseinheitME,
                                 decimal user_UmrechnungHandelseinheit, short user_MengeartHandelseinheit,
                                 string user_EANHandelseinheit, string user_EANPalette, short user_StckLage,
                                 decimal user_ColliUmrechnung, string user_PalettenLadungstraeger,
                                 int user_IstScannerMHDAutovergabe, int user_MHD, string user_MHDME, int user_PickplatzID,
                                 decimal user_VPVKUmrechnung, decimal user_MengenvorschlagMDE,
                                 short user_ChargennummerManuelleEingabe, short user_MHDManuelleEingabe,
                                 int user_PalettenetikettAnzahl, short lagerfuehrung, decimal user_ToleranzBuchungMin,
                                 decimal user_ToleranzBuchungMax, short user_ExterneChargeNotwendig,
                                 short user_IstChargeOhneMHD, int user_ChargennummerRegel, string user_MHDSonderregel, List<string> chargen)
        {
            // The only place that sets IsInitialize to true; it copies each argument into its
            // field. Flags stored as -1 for true are converted to bool here, and any other value,
            // including 1, gives false.
            Artikelnummer = artikelnummer;
            AuspraegungID = auspraegungID;
            Variante = variante;
            Matchcode = matchcode;
            Bezeichnung1 = bezeichnung1;
            Bezeichnung2 = bezeichnung2;
            EANNummer = eANNummer;
            Nachweispflicht = nachweispflicht;
            Verkaufsmengeneinheit = verkaufsmengeneinheit;
            DezimalstellenVK = dezimalstellenVK;
            Chargenpflicht = chargenpflicht;
            DezimalstellenEK = dezimalstellenEK;
            Basismengeneinheit = basismengeneinheit;
            DezimalstellenBasis = dezimalstellenBasis;
            Lagermengeneinheit = lagermengeneinheit;
            Einkaufsmengeneinheit = einkaufsmengeneinheit;
            DezimalstellenLager = dezimalstellenLager;
            HauptlagerplatzID = hauptlagerplatzID;
            UmrechnungsfaktorVK = umrechnungsfaktorVK;
            UmrechnungsFaktorLME = umrechnungsFaktorLME;
            Einkaufspreis = einkaufspreis;
            Verkaufspreis = verkaufspreis;

            VerpackungseinheitVK = verpackungseinheitVK;
            UmrechnungsfaktorVPVK = umrechnungsfaktorVPVK;

            USER_EANUnterVP = user_EANUnterVP;
            USER_CUinVKME = user_CUinVKME;
            // The consumer unit counts as unset only when all three carry their empty markers:
            // Mengeart -1, empty unit and factor 0; Mengeart -1 with factor 2 still counts as set.
            if (user_MengeartVerbrauchereinheit == -1 && user_VerbraucherEinheitME == string.Empty
                && user_UmrechnungVerbrauchereinheit == 0)
            {
                USER_Verbrauchereinheit.IsInitialize = false;
            }
            else
            {
                USER_Verbrauchereinheit.IsInitialize = true;
            }
            // Assigning members of the struct field changes the stored value directly; a local
            // copy would not reach the field.
            USER_Verbrauchereinheit.USER_MengeartVerbrauchereinheit = user_MengeartVerbrauchereinheit;
            USER_Verbrauchereinheit.USER_UmrechnungVerbrauchereinheit = user_UmrechnungVerbrauchereinheit;
            USER_Verbrauchereinheit.USER_VerbraucherEinheitME = user_VerbraucherEinheitME;
            // Same three-marker test for the trade unit: Mengeart -1, factor 0 and empty unit.
            if (user_MengeartHandelseinheit == -1 && user_UmrechnungHandelseinheit == 0
                && user_HandelseinheitME == string.Empty)
            {
                USER_Handelseinheit.IsInitialize = false;
            }
            else
            {
                USER_Handelseinheit.IsInitialize = true;
            }
            USER_Handelseinheit.USER_MengeartHandelseinheit = user_MengeartHandelseinheit;
            USER_Handelseinheit.USER_UmrechnungHandelseinheit = user_UmrechnungHandelseinheit;
            USER_Handelseinheit.USER_HandelseinheitME = user_HandelseinheitME;
            USER_EANHandelseinheit = user_EANHandelseinheit;
            USER_EANPalette = user_EANPalette;
            USER_StckLage = user_StckLage;
            USER_ColliUmrechnung = user_ColliUmrechnung;

            USER_PalettenLadungstraeger = user_PalettenLadungstraeger;
            // Only -1 means true; since InitArtikelKHK maps NULL to -1, NULL also enables
            // automatic MHD.
            if (user_IstScannerMHDAutovergabe == -1)
            {
                USER_IstScannerMHDAutovergabe = true;
            }
            else
            {
                USER_IstScannerMHDAutovergabe = false;
            }
            USER_MHD = user_MHD;
            USER_MHDME = user_MHDME;
            USER_PickplatzID = user_PickplatzID;
            USER_VPVKUmrechnung = user_VPVKUmrechnung;

            USER_MengenvorschlagMDE = user_MengenvorschlagMDE;
            USER_ChargennummerManuelleEingabe = user_ChargennummerManuelleEingabe;
            USER_MHDManuelleEingabe = user_MHDManuelleEingabe;
            USER_PalettenetikettAnzahl = user_PalettenetikettAnzahl;

            Lagerfuehrung = Tools.KHKBooleanToBool(lagerfuehrung);

            // Only -1 is true; NULL arrives from InitArtikelKHK as 0 and gives false.
            if (user_ExterneChargeNotwendig == -1)
            {
                USER_IstExterneChargeNotwendig = true;
            }
            else
            {
                USER_IstExterneChargeNotwendig = false;
            }
            if (user_IstChargeOhneMHD == -1)
            {
                USER_IstChargeOhneMHD = true;
            }
            else
            {
                USER_IstChargeOhneMHD = false;
            }
            USER_ChargennummerRegel = user_ChargennummerRegel;
            USER_MHDSonderregel = user_MHDSonderregel;
            // The list is taken over by reference; InitArtikelKHK adds at most one batch from the
            // row's Charge column.
            Chargen = chargen;
            IsInitialize = true;

        }

        /// <summary>
        ///     Initialisiert aus der Struktur
        /// </summary>
        /// <param name="artikel"></param>
        private void InitArtikel(Structurs.Artikel artikel)
        {
            // Passes the struct fields in the order of the long InitArtikel signature, so both
            // must change together when a field is added.
            InitArtikel(artikel.Artikelnummer, artikel.AuspraegungID, artikel.Variante, artikel.Matchcode,
                        artikel.Bezeichnung1, artikel.Bezeichnung2, artikel.EANNummer, artikel.Nachweispflicht,
                        artikel.Verkaufsmengeneinheit, artikel.DezimalstellenVK, artikel.Chargenpflicht,
                        artikel.DezimalstellenEK, artikel.Basismengeneinheit, artikel.DezimalstellenBasis,
                        artikel.Lagermengeneinheit, artikel.Einkaufsmengeneinheit, artikel.DezimalstellenLager,
                        artikel.HauptlagerplatzID, artikel.UmrechnungsfaktorVK, artikel.UmrechnungsFaktorLME,
                        artikel.Einkaufspreis, artikel.Verkaufspreis, artikel.VerpackungseinheitVK,
                        artikel.UmrechnungsfaktorVPVK, artikel.User_EANUnterVP, artikel.User_CUinVKME,
                        artikel.User_VerbraucherEinheitME, artikel.User_MengeartVerbrauchereinheit,
                        artikel.User_UmrechnungVerbrauchereinheit, artikel.User_HandelseinheitME,
                        artikel.User_UmrechnungHandelseinheit, artikel.User_MengeartHandelseinheit,
                        artikel.User_EANHandelseinheit, artikel.User_EANPalette, artikel.User_StckLage,
                        artikel.User_ColliUmrechnung, artikel.USER_PalettenLadungstraeger,
                        artikel.USER_IstScannerMHDAutovergabe, artikel.USER_MHD, artikel.USER_MHDME,
                        artikel.USER_PickplatzID, artikel.USER_VPVKUmrechnung, artikel.USER_MengenvorschlagMDE,
                        artikel.USER_ChargennummerManuelleEingabe, artikel.USER_MHDManuelleEingabe,
                        artikel.USER_PalettenetikettAnzahl, artikel.Lagerfuehrung, artikel.USER_ToleranzBuchungMin,
                        artikel.USER_ToleranzBuchungMax, artikel.USER_IstExterneChargeNotwendig,
                        artikel.USER_IstChargeOhneMHD,  artikel.USER_ChargennummerRegel,
                        artikel.USER_MHDSonderregel, artikel.Chargen);
        }

        /// <summary>
        ///     Initialisiert einen neuen Artikel aus der DataTable und der DataRow
        /// </summary>
        /// <param name="dtArtikel"></param>
        /// <param name="drArtikelDatensatz"></param>
        public void InitArtikelKHK(DataTable dtArtikel, DataRow drArtikelDatensatz)
        {
            // Loads only when a row can be determined: the single row of dtArtikel, or
            // drArtikelDatensatz when the table has zero or several rows; otherwise it returns
            // without touching the object. Any mapping error is logged, the object is reset and an
            // exception with message 5094 and the table name is thrown.
            Structurs.Artikel structArtikel = new Structurs.Artikel();

            if (dtArtikel == null) return;
            if (dtArtikel.Rows.Count == 0 && drArtikelDatensatz == null) return;
            if (dtArtikel.Rows.Count > 1 && drArtikelDatensatz == null) return;
            DataRow drArtikel;
            // With exactly one row that row is used and drArtikelDatensatz is ignored.
            if (dtArtikel.Rows.Count == 1)
                drArtikel = dtArtikel.Rows[0];
            else
                drArtikel = drArtikelDatensatz;
            try
            {
                structArtikel.Artikelnummer = drArtikel.IsNull("Artikelnummer") ? "" : (string) drArtikel["Artikelnummer"];
                // AuspraegungID, EANNummer, DezimalstellenEK, Einkaufsmengeneinheit and both
                // prices are fixed to 0 or empty; callers set AuspraegungID afterwards from the
                // variant choice.
                structArtikel.AuspraegungID = 0;
                structArtikel.Variante = drArtikel.IsNull("Variante") ? "" : (string) drArtikel["Variante"];
                structArtikel.Matchcode = drArtikel.IsNull("Matchcode") ? "" : (string) drArtikel["Matchcode"];
                structArtikel.Bezeichnung1 = drArtikel.IsNull("Bezeichnung1") ? "" : (string) drArtikel["Bezeichnung1"];
                structArtikel.Bezeichnung2 = drArtikel.IsNull("Bezeichnung2") ? "" : (string) drArtikel["Bezeichnung2"];
                structArtikel.EANNummer = "";
                // Each cast unboxes the exact stored type, e.g. short for Nachweispflicht; a
                // column of another type throws and ends in the catch below.
                structArtikel.Nachweispflicht = drArtikel.IsNull("Nachweispflicht")
                                                    ? (short) 0
                                                    : (short) drArtikel["Nachweispflicht"];
                structArtikel.Verkaufsmengeneinheit = drArtikel.IsNull("Verkaufsmengeneinheit")
                                                          ? ""
                                                          : (string) drArtikel["Verkaufsmengeneinheit"];
                structArtikel.DezimalstellenVK = drArtikel.IsNull("DezimalstellenVK")
                                                     ? (short) 0
                                                     : (short) drArtikel["DezimalstellenVK"];
                structArtikel.Chargenpflicht = drArtikel.IsNull("Chargenpflicht")
                                                   ? (short) 0
                                                   : (short) drArtikel["Chargenpflicht"];
                structArtikel.DezimalstellenEK = 0;
                structArtikel.Basismengeneinheit = drArtikel.IsNull("Basismengeneinheit")
                                                       ? ""
                                                       : (string) drArtikel["Basismengeneinheit"];
                structArtikel.DezimalstellenBasis = drArtikel.IsNull("DezimalstellenBasis")
                                                        ? (short) 0
                                                        : (short) drArtikel["DezimalstellenBasis"];
                structArtikel.Lagermengeneinheit = drArtikel.IsNull("Lagermengeneinheit")
                                                       ? ""
                                                       : (string) drArtikel["Lagermengeneinheit"];
                structArtikel.Einkaufsmengeneinheit = "";
                structArtikel.DezimalstellenLager = drArtikel.IsNull("DezimalstellenLager")
                                                        ? (short) 0
                                                        : (short) drArtikel["DezimalstellenLager"];
                // PlatzID of the article row becomes HauptlagerplatzID.
                structArtikel.HauptlagerplatzID = drArtikel.IsNull("PlatzID") ? 0 : (int)drArtikel["PlatzID"];
                structArtikel.UmrechnungsfaktorVK = drArtikel.IsNull("UmrechnungsfaktorVK")
                                                        ? (decimal) 0
                                                        : (decimal) drArtikel["UmrechnungsfaktorVK"];
                structArtikel.UmrechnungsFaktorLME = drArtikel.IsNull("UmrechnungsFaktorLME")
                                                         ? (decimal) 0
                                                         : (decimal) drArtikel["UmrechnungsFaktorLME"];
                structArtikel.Einkaufspreis = 0;
                structArtikel.Verkaufspreis = 0;
                structArtikel.VerpackungseinheitVK = drArtikel.IsNull("VerpackungseinheitVK")
                                                         ? ""
                                                         : (string) drArtikel["VerpackungseinheitVK"];
                structArtikel.UmrechnungsfaktorVPVK = drArtikel.IsNull("UmrechnungsfaktorVPVK")
                                                          ? (decimal) 0
                                                          : (decimal)
                                                            drArtikel[
                                                                "UmrechnungsfaktorVPVK"];

                structArtikel.Lagerfuehrung = drArtikel.IsNull("Lagerfuehrung") ? (short) 0 : (short) drArtikel["Lagerfuehrung"];


                // Optional columns are read only when present, so tables without the USER_ columns
                // still load.
                if (drArtikel.Table.Columns.Contains("User_CUinVKME"))
                    structArtikel.User_CUinVKME = drArtikel.IsNull("User_CUinVKME")
                                                      ? (decimal) 0
                                                      : (decimal) drArtikel["User_CUinVKME"];
                if (drArtikel.Table.Columns.Contains("User_VerbraucherEinheitME"))
                    structArtikel.User_VerbraucherEinheitME = drArtikel.IsNull("User_VerbraucherEinheitME")
                                                                  ? ""
                                                                  : (string) drArtikel["User_VerbraucherEinheitME"];
                // NULL becomes -1, the empty marker InitArtikel checks to decide whether the
                // consumer unit is set.
                if (drArtikel.Table.Columns.Contains("User_MengeartVerbrauchereinheit"))
                    structArtikel.User_MengeartVerbrauchereinheit = drArtikel.IsNull("User_MengeartVerbrauchereinheit")
                                                                        ? Int16.Parse("-1")
                                                                        : (short)
                                                                          drArtikel[
                                                                              "User_MengeartVerbrauchereinheit"];
                // The factor is first unboxed as double; if the column holds another type this
                // fails and is logged, and the value is converted through its decimal string
                // instead, e.g. decimal 2.5 is formatted and parsed with the same culture back to
                // 2.5. If that also fails, the field keeps its previous value.
                if (drArtikel.Table.Columns.Contains("User_UmrechnungVerbrauchereinheit"))
                {
                    bool blnResult = true;
                    try
                    {
                        structArtikel.User_UmrechnungVerbrauchereinheit = drArtikel.IsNull("User_UmrechnungVerbrauchereinheit")
                                                                                  ? (Double)0
                                                                                  : (Double)
                                                                                    drArtikel[
                                                                                        "User_UmrechnungVerbrauchereinheit"];
                    }
                    catch (Exception e)
                    {
                        blnResult = false;
                        string fehlerText = "(double) drArtikel[User_UmrechnungVerbrauchereinheit])";
                        fehlerText += "\n" + e.Message;
                        Log.Save(fehlerText);
                    }
                    if (!blnResult)
                    {
                        try
                        {
                            structArtikel.User_UmrechnungVerbrauchereinheit = drArtikel.IsNull("User_UmrechnungVerbrauchereinheit")
                                                                                      ? Double.Parse((new decimal(0)).ToString())
                                                                                      : Double.Parse(((decimal)
                                                                                                      drArtikel[
                                                                                                          "User_UmrechnungVerbrauchereinheit"]).ToString());
                        }
                        catch (Exception e)
                        {
                            blnResult = false;
                            string fehlerText = "(decimal) drArtikel[User_UmrechnungVerbrauchereinheit])";
                            fehlerText += "\n" + e.Message;
                            Log.Save(fehlerText);
                        }
                    }
                }
                // DataColumnCollection.Contains and the row indexer match names
                // case-insensitively, so the USER_ and User_ spellings find the same column.
                if (drArtikel.Table.Columns.Contains("USER_HandelseinheitME"))
                    structArtikel.User_HandelseinheitME = drArtikel.IsNull("User_HandelseinheitME")
                                                              ? ""
                                                              : (string) drArtikel["User_HandelseinheitME"];
                if (drArtikel.Table.Columns.Contains("USER_UmrechnungHandelseinheit"))
                    structArtikel.User_UmrechnungHandelseinheit = drArtikel.IsNull("User_UmrechnungHandelseinheit")
                                                                      ? (decimal) 0
                                                                      : (decimal) drArtikel["User_UmrechnungHandelseinheit"];
                if (drArtikel.Table.Columns.Contains("USER_MengeartHandelseinheit"))
                    structArtikel.User_MengeartHandelseinheit = drArtikel.IsNull("User_MengeartHandelseinheit")
                                                                    ? Int16.Parse("-1")
                                                                    : (short) drArtikel["User_MengeartHandelseinheit"];
                if (drArtikel.Table.Columns.Contains("USER_EANHandelseinheit"))
                    structArtikel.User_EANHandelseinheit = drArtikel.IsNull("User_EANHandelseinheit")
                                                               ? ""
                                                               : (string) drArtikel["User_EANHandelseinheit"];
                if (drArtikel.Table.Columns.Contains("USER_EANPalette"))
                    structArtikel.User_EANPalette = drArtikel.IsNull("User_EANPalette")
                                                        ? ""
                                                        : (string) drArtikel["User_EANPalette"];
                if (drArtikel.Table.Columns.Contains("USER_EANUnterVP"))
                    structArtikel.User_EANUnterVP = drArtikel.IsNull("USER_EANUnterVP")
                                                        ? ""
                                                        : (string) drArtikel["USER_EANUnterVP"];
                if (drArtikel.Table.Columns.Contains("USER_VPVKUmrechnung"))
                    structArtikel.USER_VPVKUmrechnung = drArtikel.IsNull("USER_VPVKUmrechnung")
                                                            ? (decimal) 0
                                                            : (decimal) drArtikel["USER_VPVKUmrechnung"];
                if (drArtikel.Table.Columns.Contains("USER_StckLage"))
                    structArtikel.User_StckLage = drArtikel.IsNull("User_StckLage")
                                                      ? (short) 0
                                                      : (short) drArtikel["User_StckLage"];
                if (drArtikel.Table.Columns.Contains("USER_ColliUmrechnung"))
                    structArtikel.User_ColliUmrechnung = drArtikel.IsNull("User_ColliUmrechnung")
                                                             ? (decimal) 0
                                                             : (decimal) drArtikel["User_ColliUmrechnung"];
                if (drArtikel.Table.Columns.Contains("USER_PalettenLadungstraeger"))
                    structArtikel.USER_PalettenLadungstraeger = drArtikel.IsNull("USER_PalettenLadungstraeger")
                                                                    ? ""
                                                                    : (string)
                                                                      drArtikel[
                                                                          "USER_PalettenLadungstraeger"];
                // NULL becomes -1, which InitArtikel turns into true.
                if (drArtikel.Table.Columns.Contains("USER_IstScannerMHDAutovergabe"))
                    structArtikel.USER_IstScannerMHDAutovergabe = drArtikel.IsNull("USER_IstScannerMHDAutovergabe")
                                                                      ? Int16.Parse("-1")
                                                                      : (short)
                                                                        drArtikel[
                                                                            "USER_IstScannerMHDAutovergabe"];
                // NULL gives 0, so AutovergabeMHD returns no date for such an article.
                if (drArtikel.Table.Columns.Contains("USER_MHD"))
                    structArtikel.USER_MHD = drArtikel.IsNull("USER_MHD") ? (int) Int16.Parse("0") : (int) drArtikel["USER_MHD"];
                if (drArtikel.Table.Columns.Contains("USER_MHDME"))
                    structArtikel.USER_MHDME = drArtikel.IsNull("USER_MHDME") ? "" : (string) drArtikel["USER_MHDME"];
                if (drArtikel.Table.Columns.Contains("USER_PickplatzID"))
                    structArtikel.USER_PickplatzID = drArtikel.IsNull("USER_PickplatzID")
                                                         ? (int) Int16.Parse("0")
                                                         : (int) drArtikel["USER_PickplatzID"];
                if (drArtikel.Table.Columns.Contains("USER_MengenvorschlagMDE"))
                    structArtikel.USER_MengenvorschlagMDE = drArtikel.IsNull("USER_MengenvorschlagMDE")
                                                                ? (decimal) 0
                                                                : (decimal) drArtikel["USER_MengenvorschlagMDE"];
                if (drArtikel.Table.Columns.Contains("USER_ChargennummerManuelleEingabe"))
                    structArtikel.USER_ChargennummerManuelleEingabe = drArtikel.IsNull("USER_ChargennummerManuelleEingabe")
                                                                          ? (short) 0
                                                                          : (short)
                                                                            drArtikel[
                                                                                "USER_ChargennummerManuelleEingabe"];
                if (drArtikel.Table.Columns.Contains("USER_MHDManuelleEingabe"))
                    structArtikel.USER_MHDManuelleEingabe = drArtikel.IsNull("USER_MHDManuelleEingabe")
                                                                ? (short) 0
                                                                : (short) drArtikel["USER_MHDManuelleEingabe"];
                if (drArtikel.Table.Columns.Contains("USER_PalettenetikettAnzahl"))
                    structArtikel.USER_PalettenetikettAnzahl = drArtikel.IsNull("USER_PalettenetikettAnzahl")
                                                                   ? (int) Int16.Parse("0")
                                                                   : (int) drArtikel["USER_PalettenetikettAnzahl"];
                if (drArtikel.Table.Columns.Contains("USER_ToleranzBuchungMin"))
                    structArtikel.USER_ToleranzBuchungMin = drArtikel.IsNull("USER_ToleranzBuchungMin")
                                                                ? (decimal) 0
                                                                : (decimal) drArtikel["USER_ToleranzBuchungMin"];
                if (drArtikel.Table.Columns.Contains("USER_ToleranzBuchungMax"))
                    structArtikel.USER_ToleranzBuchungMax = drArtikel.IsNull("USER_ToleranzBuchungMax")
                                                                ? (decimal) 0
                                                                : (decimal) drArtikel["USER_ToleranzBuchungMax"];
                if (drArtikel.Table.Columns.Contains("USER_IstExterneChargeNotwendig"))
                    structArtikel.USER_IstExterneChargeNotwendig = drArtikel.IsNull("USER_IstExterneChargeNotwendig")
                                                                       ? (short) 0
                                                                       : (short)
                                                                         drArtikel["USER_IstExterneChargeNotwendig"];
                if (drArtikel.Table.Columns.Contains("USER_IstChargeOhneMHD"))
                    structArtikel.USER_IstChargeOhneMHD = drArtikel.IsNull("USER_IstChargeOhneMHD")
                                                              ? (short) 0
                                                              : (short) drArtikel["USER_IstChargeOhneMHD"];
                if (drArtikel.Table.Columns.Contains("USER_ChargennummerRegel"))
                    structArtikel.USER_ChargennummerRegel = drArtikel.IsNull("USER_ChargennummerRegel")
                                                                ? 0
                                                                : (int) drArtikel["USER_ChargennummerRegel"];
                if (drArtikel.Table.Columns.Contains("USER_MHDSonderregel"))
                    structArtikel.USER_MHDSonderregel = drArtikel.IsNull("USER_MHDSonderregel") ? "" : (string)drArtikel["USER_MHDSonderregel"];
               
                // Present only in rows from the batch search join; its trimmed value becomes the
                // single entry of Chargen.
                if (drArtikel.Table.Columns.Contains("Charge") && !drArtikel.IsNull("Charge"))
                {
                    if (structArtikel.Chargen == null)
                    {
                        structArtikel.Chargen = new List<string>();
                    }
                    structArtikel.Chargen.Add(drArtikel["Charge"].ToString().Trim());
                }


                // Only after all columns are read are the fields overwritten, so a failed read
                // never leaves a half-copied article.
                InitArtikel(structArtikel);
            }
            catch (Exception ex)
            {
                // The message names the table; details and stack trace go to the log, and Reset
                // runs before the exception is thrown, so callers see IsInitialize false.
                string Meldung = Messages.MeldungString(5094);
                Meldung = Meldung.Replace("{0}", dtArtikel.TableName);
                Meldung = Meldung + " \nFunktion \n'InitArtikel' - '" + ex.Message + "'";

                Meldung = Tools.ChangeKHKSeparotorSymbol(Meldung);
                string strLog = ex.Message;
                if (ex.InnerException != null && ex.InnerException.Message != string.Empty)
                {
                    strLog = strLog + "\n" + ex.InnerException.Message;
                }
                strLog = strLog + "\n" + ex.StackTrace;
                Log.Save(strLog);

                Reset();
                throw new Exception(Meldung);
            }
        }


        /// <summary>
        ///     Legt das MHD anhand der Autovergabeeinstellungen
        ///     aus dem Artikelstamm fest
        /// </summary>
        /// <returns></returns>
        public DateTime AutovergabeMHD()
        {
            // Returns the default DateTime (year 1) when no automatic date applies: no loaded
            // article, no batch requirement, automatic MHD off, no unit or a count of 0. Otherwise
            // it adds USER_MHD units to today's date.
            DateTime MHD = new DateTime();
            if (!IsInitialize) return MHD;
            if (Chargenpflicht == 0) return MHD;
            if (!USER_IstScannerMHDAutovergabe) return MHD;
            if (USER_MHDME == "") return MHD;
            if (USER_MHD == 0) return MHD;

            DateTime Vergabedatum = DateTime.Now;
            // Counting starts at midnight, so unit h with 5 gives 05:00 today and unit n with 90
            // gives 01:30 today.
            Vergabedatum = Vergabedatum.Date;
            double Anzahl;
            try
            {
                Anzahl = USER_MHD;
            }
            catch
            {
                string exceptionText = Messages.MeldungString(5137);
                exceptionText = string.Format(exceptionText, new string[] { Artikelnummer, USER_MHD.ToString() });
                throw new Exception(exceptionText);
            }
            // n adds minutes, h hours, d days, w weeks as days times 7, m months; w with 3 gives
            // today plus 21 days, and AddMonths moves to the last day of a shorter target month.
            // Any other letter throws with message 5138 naming article and unit.
            switch (USER_MHDME)
            {
                case "n":
                    Vergabedatum = Vergabedatum.AddMinutes(Anzahl);
                    break;
                case "h":
                    Vergabedatum = Vergabedatum.AddHours(Anzahl);
                    break;
                case "d":
                    Vergabedatum = Vergabedatum.AddDays(Anzahl);
                    break;
                case "w":
                    Vergabedatum = Vergabedatum.AddDays(Anzahl*7);
                    break;
                case "m":
                    Vergabedatum = Vergabedatum.AddMonths((int) Anzahl);
                    break;
                default:
                    string ExceptionText = Messages.MeldungString(5138);
                    ExceptionText = string.Format(ExceptionText, new string[] {Artikelnummer, USER_MHDME});
                    throw new Exception(ExceptionText);
            }
            return Vergabedatum;
        }


        /// <summary>
        /// Always throws an ErrorCollection holding message 5083 with table name abaMDEArtikel; it
        /// never returns normally.
        /// </summary>
        private void InitArtikelFehlerbehandlung()
        {
            Tools Tools = new Tools(_dbManager, Mandant);
            string meldung;
            ErrorCollection errorColl = new ErrorCollection();


            meldung = Messages.MeldungString(5083);
            errorColl.AddErr(5083, false, meldung, "", "abaMDEArtikel");
            throw errorColl;
        }


        /// <summary>
        /// Copies each user field's value from htArtikel by field name; the first failure stops the
        /// loop and throws message 5072 naming KHKArtikel.
        /// </summary>
        private void LoadUserFelderValues(UserFeldes userFeldes, myHashtable htArtikel)
        {
            UserFeldes.UserField UserFeld;
            for (int i = 0; userFeldes.FieldsList.Count > i; i++)
            {
                UserFeld = (UserFeldes.UserField) userFeldes.FieldsList[i];
                try
                {
                    userFeldes.SetValue(UserFeld.Name, htArtikel.getItem(UserFeld.Name));
                }
                catch
                {
                    string exceptionText = Messages.MeldungString(5072);
                    exceptionText = exceptionText.Replace("{0}", "KHKArtikel");
                    throw new Exception(exceptionText);
                }
            }
        }

        /// <summary>
        /// Base query for the local matchcode search, which appends the WHERE and ORDER BY parts.
        /// </summary>
        private string GetQuery2KHKArtikel()
        {
            StringBuilder sqlQuery = new StringBuilder("SELECT * FROM KHKArtikel");
            return sqlQuery.ToString();
        }

        /// <summary>
        ///     Öffnet das ListViewForm zu Auswahl wenn der Artikelstamm mehrern Informationen anbietet. Ansonsten return null
        /// </summary>
        /// <param name="dtArtikel"></param>
        private DataRow LoadAuswahlForm2ArtikelDataRow(DataTable dtArtikel)
        {
            // Returns null for a null or empty table and the only row without showing a list; with
            // several rows it lists article number and matchcode and returns the chosen row, or
            // null on cancel or without a selection.
            ArrayList arrArtikelnummer = new ArrayList();
            DataRow drArtikel = null;

            if (dtArtikel == null) return null;
            if (dtArtikel.Rows.Count == 0) return null;
            if (dtArtikel.Rows.Count == 1) return dtArtikel.Rows[0];
            Cursor.Current = Cursors.WaitCursor;
            frmAuswahl frmArtikelAuswahl = new frmAuswahl();
            frmArtikelAuswahl.Text = Strings.String("*", 8).String;
            frmArtikelAuswahl.lstView.View = View.Details;
            frmArtikelAuswahl.lstView.CheckBoxes = false;
            frmArtikelAuswahl.lstView.FullRowSelect = true;

            // On a Win32NT platform the list uses the form's font size in bold, elsewhere a fixed
            // 11.25 point bold font.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                frmArtikelAuswahl.lstView.Font = new Font("Microsoft Sans Serif", frmArtikelAuswahl.Font.Size,
                                                           FontStyle.Bold);
            else
                frmArtikelAuswahl.lstView.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Bold);

            ColumnHeader col = new ColumnHeader();
            col.Text = Strings.String("*", 8).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmArtikelAuswahl.lstView.Columns.Add(col);

            col = new ColumnHeader();
            col.Text = Strings.String("*", 77).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmArtikelAuswahl.lstView.Columns.Add(col);

            // Items are added in row order, so the selected index is also the row index in
            // dtArtikel.
            for (int i = 0; i < dtArtikel.Rows.Count; i++)
            {
                ListViewItem lstItem = new ListViewItem();
                lstItem.Text = dtArtikel.Rows[i]["Artikelnummer"].ToString();
                lstItem.SubItems.Add(dtArtikel.Rows[i]["Matchcode"].ToString());
                frmArtikelAuswahl.lstView.Items.Add(lstItem);
            }
            Cursor.Current = Cursors.Default;

            frmArtikelAuswahl.ShowDialog();


            if (frmArtikelAuswahl.DialogResult == DialogResult.OK)
            {
                if (frmArtikelAuswahl.lstView.SelectedIndices.Count != 0)
                {
                    int iSelected = frmArtikelAuswahl.lstView.SelectedIndices[0];
                    drArtikel = dtArtikel.Rows[iSelected];
                }
            }
            return drArtikel;
        }


        /// <summary>
        ///     Liefert die Artikelstamm aus der abaArtikelDB
        /// </summary>
        /// <param name="ArtikelNummer"></param>
        /// <returns></returns>
        private DataTable GetArtikelDataTableByArtikelNummer(string ArtikelNummer)
        {
            // Exact match on the local database within Mandant; callers test the result for null
            // and row count.
            DataTable dt;

            StringBuilder sqlQuery = new StringBuilder("SELECT * FROM KHKArtikel");

            sqlQuery.Append(" WHERE Mandant = " + Mandant);

            sqlQuery.Append(" AND Artikelnummer = " + Tools.Str2Sql(ArtikelNummer));

            dt = _dbManager.GetDataTable(sqlQuery.ToString(), "KHKArtikel");
            return dt;
        }


        /// <summary>
        ///     Liefert die Artikelstamm zur Where-Klausel
        /// </summary>
        /// <param name="Clause"></param>
        /// <returns></returns>
        private DataTable GetArtikelDataTableByClause(string Clause)
        {
            // Clause is inserted after WHERE unchanged, so the caller supplies the Mandant filter
            // and any ORDER BY.
            DataTable dt;

            StringBuilder sqlQuery = new StringBuilder("SELECT * FROM KHKArtikel");
            sqlQuery.Append(" WHERE ");
            sqlQuery.Append(Clause);
            dt = _dbManager.GetDataTable(sqlQuery.ToString(), "KHKArtikel");
            return dt;
        }

        /// <summary>
        /// matchcode must come already prepared by Tools.Str2Sql, including the '%' wildcards added
        /// by the caller.
        /// </summary>
        private DataTable GetArtikelDataTableByMatchcode(string matchcode)
        {
            StringBuilder sqlQuery = new StringBuilder(GetQuery2KHKArtikel());
            sqlQuery.Append(" WHERE Mandant = " + Mandant);
            sqlQuery.Append(" AND Matchcode LIKE " + matchcode);
            sqlQuery.Append(" ORDER BY Matchcode");

            DataTable dt = _dbManager.GetDataTable(sqlQuery.ToString(), "KHKArtikel");

            return dt;
        }
        /// <summary>
        /// Same query sent through GetDataTableFromPublisher; the search dialog uses it when the
        /// configuration is online.
        /// </summary>
        private DataTable GetArtikelDataTableByMatchcode_Publisher(string matchcode)
        {
            StringBuilder sqlQuery = new StringBuilder("SELECT * FROM KHKArtikel");
            sqlQuery.Append(" WHERE Mandant = " + Mandant);
            sqlQuery.Append(" AND Matchcode LIKE " + matchcode);
            sqlQuery.Append(" ORDER BY Matchcode");

            DataTable dt = _dbManager.GetDataTableFromPublisher(sqlQuery.ToString(), "KHKArtikel");

            return dt;
        }

        /// <summary>
        ///     Prüft ob die Datenmenge der benötigen Gerätespeichertiefe entspricht bzw wenn die Tiefe überschritten wird wird
        ///     ein Messege-Errore erzeugt
        /// </summary>
        /// <param name="dtArtikel"></param>
        /// <returns></returns>
        private bool CheckRecordCount2AuswahlForm(DataTable dtArtikel)
        {
            // The limit is Grundlage 1 parsed as an integer, or 500 when that fails. With 600 rows
            // and limit 500, message 5006 is shown and false returned, after which callers clear
            // the rows; a null table counts as 0 rows and passes.
            int rowCount = 0;
            int MaxRowCount = 0;
            bool BeiTreffer = true;

            if (dtArtikel != null)
            {
                rowCount = dtArtikel.Rows.Count;
            }

            try
            {
                MaxRowCount = Int32.Parse(_tools.Grundlage(1).Wert);
            }
            catch
            {
                MaxRowCount = 500;
            }

            if (rowCount > MaxRowCount)
            {
                Messages.ZeigeMeldung(5006);
                BeiTreffer = false;
                return BeiTreffer;
            }
            return BeiTreffer;
        }

        /// <summary>
        /// Reads the first, hidden column of the selected item, which holds the PlatzID;
        /// Int32.Parse throws if that text is not a number.
        /// </summary>
        private void setSelectedLager(frmLagerBestand frmBestand)
        {
            _selectedLager = -1;
            if (frmBestand.DialogResult != DialogResult.OK) return;
            if (frmBestand.lstView.SelectedIndices.Count == 0) return;
            int selektedItem = frmBestand.lstView.SelectedIndices[0];

            _selectedLager = Int32.Parse(frmBestand.lstView.Items[selektedItem].Text);
        }

        /// <summary>
        ///     Offenen der ListViewFom
        /// </summary>
        private DialogResult OpenLagerBestandDialog(DataSet dsLagerBestand)
        {
            // Builds the stock list with a hidden PlatzID column of width 0, fills it from
            // dsLagerBestand, shows the total in Lagermengeneinheit, and after the dialog stores
            // the chosen location in SelectedLager.
            frmLagerBestand frmLBDialog = new frmLagerBestand();
            Tools.ScaleWidth(frmLBDialog, 145);
            Tools.ScaleWidth(frmLBDialog, 70);

            frmLBDialog.lstView.View = View.Details;
            frmLBDialog.lstView.CheckBoxes = false;
            frmLBDialog.lstView.FullRowSelect = true;

            frmLBDialog.lstView.Columns.Add("PlatzID", 0, HorizontalAlignment.Center);

            ColumnHeader col = new ColumnHeader();
            col.Text = Strings.String("*", 281).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmLBDialog.lstView.Columns.Add(col);

            col = new ColumnHeader();
            col.Text = Strings.String("*", 60).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmLBDialog.lstView.Columns.Add(col);

            // The main location is looked up only to show it as ID:Kurzbezeichnung, or the bare ID
            // when the location is not found.
            Lager lagerPlatz = new Lager(_dbManager, _tools, Mandant, string.Empty);

            lagerPlatz.ReadLagerPlatzID(HauptlagerplatzID.ToString());
            string Hauptlagerplatz = string.Empty;
            if (lagerPlatz.IsInitialize)
            {
                Hauptlagerplatz = HauptlagerplatzID.ToString() + ":" + lagerPlatz.Kurzbezeichnung;
            }
            else
            {
                Hauptlagerplatz = HauptlagerplatzID.ToString();
            }
            frmLBDialog.Text = Strings.String("*", 259).String;
            // Header shows Artikelnummer:AuspraegungID, e.g. the variant 3 of an article as its
            // number followed by :3.
            frmLBDialog.lblArtikel.Text = Artikelnummer + ":" + AuspraegungID;
            frmLBDialog.lblMatchcode.Text = Matchcode;
            frmLBDialog.lblBestellNr.Text = Strings.String("*", 251).String;
            frmLBDialog.lblHauptlagerplatz.Text = Hauptlagerplatz;

            Cursor.Current = Cursors.WaitCursor;
            decimal Menge = 0;
            LoadLagerBestandForm(frmLBDialog, dsLagerBestand, out Menge);
            Cursor.Current = Cursors.Default;
            System.Windows.Forms.Application.DoEvents();
            frmLBDialog.lblBesatand.Text = Menge.ToString() + "(" + Lagermengeneinheit + ")";

            frmLBDialog.ShowDialog();
            System.Windows.Forms.Application.DoEvents();
            // Must follow ShowDialog, because it evaluates the dialog result and the selected
            // item.
            setSelectedLager(frmLBDialog);

            return frmLBDialog.DialogResult;
        }


        /// <summary>
        ///     Offenen der ListViewFom für Chargen
        /// </summary>
        private DialogResult OpenLagerBestandChargenDialog(DataSet dsLagerBestandChargen, string charge)
        {
            // Same layout as the stock dialog for batch stock, with a hidden PlatzID column and
            // five visible columns; charge selects a row after loading.
            frmLagerBestand frmLBDialog = new frmLagerBestand();

            frmLBDialog.lstView.View = View.Details;
            frmLBDialog.lstView.CheckBoxes = false;
            frmLBDialog.lstView.FullRowSelect = true;

            // Column order must match the sub-item order built in GetItem2LagerBestandChargen;
            // LagerBestandChargenMarkieren reads the batch from sub-item 2.
            frmLBDialog.lstView.Columns.Add("PlatzID", 0, HorizontalAlignment.Center);

            ColumnHeader col = new ColumnHeader();
            col.Text = Strings.String("*", 281).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmLBDialog.lstView.Columns.Add(col);

            col = new ColumnHeader();
            col.Text = Strings.String("*", 66).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmLBDialog.lstView.Columns.Add(col);

            col = new ColumnHeader();
            col.Text = Strings.String("*", 60).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmLBDialog.lstView.Columns.Add(col);

            col = new ColumnHeader();
            col.Text = Strings.String("*", 228).String;
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmLBDialog.lstView.Columns.Add(col);

            col = new ColumnHeader();
            col.Text = "St.";
            col.TextAlign = HorizontalAlignment.Left;
            col.Width = -2;
            frmLBDialog.lstView.Columns.Add(col);


            Lager lagerPlatz = new Lager(_dbManager, _tools, Mandant, string.Empty);

            lagerPlatz.ReadLagerPlatzID(HauptlagerplatzID.ToString());
            string Hauptlagerplatz = string.Empty;
            if (lagerPlatz.IsInitialize)
            {
                Hauptlagerplatz = HauptlagerplatzID.ToString() + ":" + lagerPlatz.Kurzbezeichnung;
            }
            else
            {
                Hauptlagerplatz = HauptlagerplatzID.ToString();
            }
            frmLBDialog.Text = Strings.String("*", 248).String;
            frmLBDialog.lblArtikel.Text = Artikelnummer + ":" + AuspraegungID;
            frmLBDialog.lblMatchcode.Text = Matchcode;
            frmLBDialog.lblBestellNr.Text = Strings.String("*", 251).String;
            frmLBDialog.lblHauptlagerplatz.Text = Hauptlagerplatz;

            Cursor.Current = Cursors.WaitCursor;
            decimal Menge = 0;
            LoadLagerBestandChargenForm(frmLBDialog, dsLagerBestandChargen, out Menge, charge);
            Cursor.Current = Cursors.Default;
            System.Windows.Forms.Application.DoEvents();
            frmLBDialog.lblBesatand.Text = Menge.ToString() + "(" + Lagermengeneinheit + ")";

            frmLBDialog.ShowDialog();
            System.Windows.Forms.Application.DoEvents();
            setSelectedLager(frmLBDialog);
            return frmLBDialog.DialogResult;
        }

        /// <summary>
        ///     Initialisiert das Formular zur Anzeige des Lagerbestand des Artikels
        /// </summary>
        /// <param name="dsLagerBestand"></param>
        private void LoadLagerBestandForm(frmLagerBestand frmBestand, DataSet dsLagerBestand, out decimal Menge)
        {
            // Expects the three tables from GetLagerBestand in order: stock rows, supplier rows,
            // variant rows. Only the first supplier row and first variant row feed the labels, and
            // Menge sums Bestand over the rows added to the list.
            Menge = 0;
            if (dsLagerBestand == null)
                return;
            if (dsLagerBestand.Tables.Count == 0)
                return;

            System.Data.DataTable dtLagerplatzbestaende = dsLagerBestand.Tables[0];
            System.Data.DataTable dtArtikelLieferant = dsLagerBestand.Tables[1];
            System.Data.DataTable dtVariantenAusprägungen = dsLagerBestand.Tables[2];

            if (dtArtikelLieferant.Rows.Count > 0)
            {
                frmBestand.lblBestellnummer.Text = dtArtikelLieferant.Rows[0].IsNull("Bestellnummer")
                                                       ? ""
                                                       : (string) dtArtikelLieferant.Rows[0]["Bestellnummer"];
            }

            // Label text is Auspraegung1; Auspraegung2 when the first is set, e.g. Rot and XL give
            // Rot; XL, while an empty first value shows only the second.
            if (dtVariantenAusprägungen.Rows.Count > 0)
            {
                string AuspraegungText = string.Empty;
                AuspraegungText = dtVariantenAusprägungen.Rows[0].IsNull("Auspraegung1")
                                      ? ""
                                      : (string) dtVariantenAusprägungen.Rows[0]["Auspraegung1"];
                if (AuspraegungText == string.Empty)
                {
                    AuspraegungText = AuspraegungText + (dtVariantenAusprägungen.Rows[0].IsNull("Auspraegung2")
                                                             ? ""
                                                             : (string) dtVariantenAusprägungen.Rows[0]["Auspraegung2"]);
                }
                else
                {
                    AuspraegungText = AuspraegungText + "; ";
                    AuspraegungText = AuspraegungText + (dtVariantenAusprägungen.Rows[0].IsNull("Auspraegung2")
                                                             ? ""
                                                             : (string) dtVariantenAusprägungen.Rows[0]["Auspraegung2"]);
                }

                frmBestand.lblAuspraegungText.Text = AuspraegungText;
            }

            if (dtLagerplatzbestaende.Rows.Count == 0)
                return;


            decimal Anzahl = 0;
            DataRow drLPbestand;
            ListViewItem listViewItem = null;

            // A row that fails to convert shows the message and stops the loop; rows added before
            // it remain in the list and the total.
            for (int i = 0; dtLagerplatzbestaende.Rows.Count > i; i++)
            {
                drLPbestand = dtLagerplatzbestaende.Rows[i];
                try
                {
                    listViewItem = GetItem2LagerBestand(drLPbestand);
                }
                catch (Exception Ex)
                {
                    MessageBox.Show(Ex.Message);
                    break;
                }
                if (listViewItem != null)
                {
                    frmBestand.lstView.Items.Add(listViewItem);
                    Anzahl = drLPbestand.IsNull("Bestand") ? 0 : (decimal) drLPbestand["Bestand"];
                    Menge = Menge + Anzahl;
                }
            }
        }


        /// <summary>
        ///     Initialisiert das Formular zur Anzeige des Lagerbestand der Chargen
        /// </summary>
        /// <param name="dsLagerplatzbestaendeChargen"></param>
        /// <param name="frmBestand"></param>
        private void LoadLagerBestandChargenForm(frmLagerBestand frmBestand, DataSet dsLagerplatzbestaendeChargen, out decimal Menge, string charge)
        {
            // Preselected batches from SelectedChargen come first, in the order of SelectedChargen
            // and light green, then all other rows; Menge sums Menge over every listed row. With
            // rows A (5) and B (3) and B preselected the list shows B then A with a total of 8.
            Menge = 0;
            if (dsLagerplatzbestaendeChargen == null)
                return;
            if (dsLagerplatzbestaendeChargen.Tables.Count == 0)
                return;

            DataTable dtLagerplatzbestaendeChargen = dsLagerplatzbestaendeChargen.Tables[0];
            DataTable dtArtikelLieferant = dsLagerplatzbestaendeChargen.Tables[1];

            if (dtArtikelLieferant.Rows.Count > 0)
            {
                frmBestand.lblBestellnummer.Text = dtArtikelLieferant.Rows[0].IsNull("Bestellnummer")
                                                       ? ""
                                                       : (string) dtArtikelLieferant.Rows[0]["Bestellnummer"];
            }

            if (dtLagerplatzbestaendeChargen.Rows.Count == 0)
                return;

            DataRow drLPbestand;
            ListViewItem listViewItem = null;


            try
            {
                #region wenn chargen eine Auftrag ausgewählt wird soll die Auswahl markiert werden

                // Outer loop over SelectedChargen, inner loop over the stock rows, so one batch
                // found at several locations appears once per location.
                if (SelectedChargen != null && SelectedChargen.Count > 0)
                {
                    for (int i = 0; i < SelectedChargen.Count; i++)
                    {
                        string ch = SelectedChargen[i].Charge;
                        for (int j = 0; dtLagerplatzbestaendeChargen.Rows.Count > j; j++)
                        {
                            drLPbestand = dtLagerplatzbestaendeChargen.Rows[j];
                            if (ch != drLPbestand["Charge"].ToString().Trim())
                            {
                                continue;
                            }
                            listViewItem = GetItem2LagerBestandChargen(drLPbestand);
                            if (listViewItem != null)
                            {
                                // Set after GetItem2LagerBestandChargen has chosen its color, so
                                // light green replaces any other color for preselected batches.
                                listViewItem.BackColor = Color.LightGreen;
                                frmBestand.lstView.Items.Add(listViewItem);
                                Menge = Menge + (drLPbestand.IsNull("Menge")
                                                     ? (decimal) 0
                                                     : (decimal) drLPbestand["Menge"]);
                            }
                        }
                    }

                    // Second pass adds the rows whose trimmed batch is not in SelectedChargen.
                    for (int j = 0; dtLagerplatzbestaendeChargen.Rows.Count > j; j++)
                    {
                        drLPbestand = dtLagerplatzbestaendeChargen.Rows[j];
                        bool gefunden = false;
                        for (int i = 0; i < SelectedChargen.Count; i++)
                        {
                            if (SelectedChargen[i].Charge == drLPbestand["Charge"].ToString().Trim())
                            {
                                gefunden = true;
                                break;
                            }
                        }
                        if (gefunden)
                        {
                            continue;
                        }
                        listViewItem = GetItem2LagerBestandChargen(drLPbestand);
                        if (listViewItem != null)
                        {
                            frmBestand.lstView.Items.Add(listViewItem);
                            Menge = Menge + (drLPbestand.IsNull("Menge")
                                                     ? (decimal) 0
                                                     : (decimal) drLPbestand["Menge"]);
                        }
                    }
                }
                else
                {
                    for (int i = 0; dtLagerplatzbestaendeChargen.Rows.Count > i; i++)
                    {
                        drLPbestand = dtLagerplatzbestaendeChargen.Rows[i];
                        listViewItem = GetItem2LagerBestandChargen(drLPbestand);
                        if (listViewItem != null)
                        {
                            frmBestand.lstView.Items.Add(listViewItem);
                            Menge = Menge + (drLPbestand.IsNull("Menge") ? (decimal) 0 : (decimal) drLPbestand["Menge"]);
                        }
                    }
                }

                #endregion
            }
            catch (Exception Ex)
            {
                // A conversion error ends the loading with the rows added so far, and the
                // preselection of charge is skipped.
                MessageBox.Show(Ex.Message);
                return;
            }

            #region Chargen markierung nach letzter Buchung

            try
            {
                // Errors while marking are ignored; the list stays usable without a preselected
                // row.
                LagerBestandChargenMarkieren(frmBestand, dsLagerplatzbestaendeChargen, charge);
            }
            catch
            {
            }

            #endregion
        }

        /// <summary>
        /// Im Formular frmLagerbestand wird die Charge markiert die sich hinter charge befindet
        /// </summary>
        /// <param name="frmBestand"></param>
        /// <param name="dsLagerplatzbestaendeChargen"></param>
        /// <param name="charge"></param>
        private void LagerBestandChargenMarkieren(frmLagerBestand frmBestand, DataSet dsLagerplatzbestaendeChargen, string charge)
        {
            // Selects the first list item whose sub-item 2, the trimmed batch, equals charge
            // exactly; nothing happens for an empty charge or when no item matches.
            int iSelected = -1;

            if (charge == "")
                return;

            DataTable dtLagerplatzbestaendeChargen = dsLagerplatzbestaendeChargen.Tables[0];
            DataRow drLPbestand;

            {
                // The match uses the list index, so order batches pre-sorted to the top are
                // handled as well. The first row with this batch number is selected.
                for (int i = 0; frmBestand.lstView.Items.Count > i; i++)
                {
                    if (frmBestand.lstView.Items[i].SubItems[2].Text == charge)
                    {
                        iSelected = i;
                        break;
                    }
                }
            }

            if (iSelected == -1)
                return;

            frmBestand.lstView.Items[iSelected].Selected = true;

            return;

        }

        /// <summary>
        ///     Initialisiert das ListView-Element der ListViewForm frmLagerBestand
        /// </summary>
        private ListViewItem GetItem2LagerBestand(DataRow drLPbestand)
        {
            // Text holds the PlatzID for setSelectedLager, followed by location name and Bestand;
            // a conversion error is rethrown with message 5104 and the method name.
            ListViewItem Item = new ListViewItem();

            string Lagerplatz = "";
            decimal Bestand = 0;
            int LagerplatzID = 0;
            try
            {
                Lagerplatz = drLPbestand.IsNull("Kurzbezeichnung") ? "" : (string) drLPbestand["Kurzbezeichnung"];
                Bestand = drLPbestand.IsNull("Bestand") ? 0 : (decimal) drLPbestand["Bestand"];
                LagerplatzID = drLPbestand.IsNull("PlatzID") ? 0 : (int) drLPbestand["PlatzID"];
                Item.Text = LagerplatzID.ToString();
                Item.SubItems.Add(Lagerplatz);
                Item.SubItems.Add(Bestand.ToString("G0"));

                return Item;
            }
            catch (Exception e)
            {
                string MeldungText = Messages.MeldungString(5104);

                MeldungText = MeldungText + " \nFunktion \n'GetItem2LagerBestand' - '" + e.Message + "'";
                MeldungText = Tools.ChangeKHKSeparotorSymbol(MeldungText);
                throw new Exception(MeldungText);
            }
        }

        /// <summary>
        ///     Initialisiert das ListView-Element der ListViewForm frmLagerBestand
        /// </summary>
        private ListViewItem GetItem2LagerBestandChargen(DataRow drLPbestand)
        {
            // Sub-items in order: PlatzID as text, location, batch, quantity, expiry date, release
            // status. The status is F for released or special release, G for blocked and U for
            // anything else, NULL included; it stays empty when the table has no abaFreigabeStatus
            // column.
            ListViewItem Item = new ListViewItem();

            string Lagerplatz = "";
            string charge = string.Empty;
            decimal menge = 0;
            DateTime verfallsdatum;
            int LagerplatzID = 0;
            string freigabestatus = string.Empty;
            Enumerations.FreigabeStatus abaFreigabeStatus = Enumerations.FreigabeStatus.Unbekannt;
            try
            {
                Lagerplatz = drLPbestand.IsNull("Kurzbezeichnung") ? "" : (string)drLPbestand["Kurzbezeichnung"];
                charge = drLPbestand.IsNull("Charge") ? "" : drLPbestand["Charge"].ToString().Trim();
                menge = drLPbestand.IsNull("Menge") ? 0 : (decimal)drLPbestand["Menge"];
                verfallsdatum = drLPbestand.IsNull("Verfallsdatum") ? new DateTime(0) : (DateTime)drLPbestand["Verfallsdatum"];
                LagerplatzID = drLPbestand.IsNull("PlatzID") ? 0 : (int)drLPbestand["PlatzID"];
                if (drLPbestand.Table.Columns.Contains("abaFreigabeStatus"))
                {
                    if (!drLPbestand.IsNull("abaFreigabeStatus"))
                    {
                        abaFreigabeStatus = (Enumerations.FreigabeStatus)drLPbestand["abaFreigabeStatus"];
                    }
                    if (abaFreigabeStatus == Enumerations.FreigabeStatus.Freigegeben
                        || abaFreigabeStatus == Enumerations.FreigabeStatus.Sonderfreigabe)
                    {
                        freigabestatus = "F";
                    }
                    else if (abaFreigabeStatus == Enumerations.FreigabeStatus.Gesperrt)
                    {
                        freigabestatus = "G";
                    }
                    else
                    {
                        freigabestatus = "U";
                    }

                }
                Item.Text = LagerplatzID.ToString();
                Item.SubItems.Add(Lagerplatz);
                Item.SubItems.Add(charge);
                Item.SubItems.Add(menge.ToString("G0"));
                if (verfallsdatum == new DateTime(0))
                {
                    Item.SubItems.Add("");
                }
                else
                {
                    Item.SubItems.Add(verfallsdatum.ToString(Tools.CurrentDateFormat));
                }
                Item.SubItems.Add(freigabestatus);
                // The item is new here, so the light green test in GetListViewItemColor2Charge
                // does not match yet; preselected rows get that color afterwards in
                // LoadLagerBestandChargenForm.
                Item.BackColor = GetListViewItemColor2Charge(drLPbestand, Item);
                
                return Item;
            }
            catch (Exception e)
            {
                // Conversion errors are rethrown with message 5136; LoadLagerBestandChargenForm
                // shows them and stops loading.
                string MeldungText = Messages.MeldungString(5136);

                MeldungText = MeldungText + " \nFunktion \n'GetItem2LagerBestandChargen' - '" + e.Message + "'";
                MeldungText = Tools.ChangeKHKSeparotorSymbol(MeldungText);
                throw new Exception(MeldungText);
            }
        }

        /// <summary>
        /// laut Artikel verbrauchen Chargen die innerhalb der Restlaufzeit verfallen (NICHT UM EINE STUFE BESSER WERDEN LASSEN) => VIOLETT
        /// abgelaufen Chargen dürfen nicht verbracht werden (violett)
        /// </summary>
        /// <param name="drLPbestand"></param>
        /// <param name="Item"></param>
        /// <returns></returns>
        public Color GetListViewItemColor2Charge(DataRow drLPbestand, ListViewItem Item)
        {
            // Combines a release color and a remaining-time color. Priority: red for blocked, then
            // light green if the item already has it, then violet for a short or past remaining
            // time, then light blue for an unknown release status, otherwise white.
            Enumerations.FreigabeStatus abaFreigabeStatus = Enumerations.FreigabeStatus.Unbekannt;
            Color color = Color.White;
            Color colorFS = Color.White;
            Color colorRL = Color.White;
            Color LightGreenColor = Color.LightGreen;

            // Without the release column both release colors stay white.
            if (drLPbestand.Table.Columns.Contains("abaFreigabeStatus"))
            {
                if (!drLPbestand.IsNull("abaFreigabeStatus"))
                {
                    abaFreigabeStatus = (Enumerations.FreigabeStatus)drLPbestand["abaFreigabeStatus"];
                }
                if (abaFreigabeStatus == Enumerations.FreigabeStatus.Freigegeben
                    || abaFreigabeStatus == Enumerations.FreigabeStatus.Sonderfreigabe)
                {

                }
                else
                {
                    if (abaFreigabeStatus == Enumerations.FreigabeStatus.Gesperrt)
                    {
                        colorFS = Color.Red;
                    }
                    else
                    {
                        colorFS = Color.LightBlue;
                    }
                }
            }

            // Rows without USER_AuslieferterminHersteller skip the remaining-time check and return
            // only the release color, without the light green rule.
            if (!drLPbestand.Table.Columns.Contains("USER_AuslieferterminHersteller"))
            {
                return colorFS;
            }

            // Checked only with a loaded ArtikelRestlaufzeit whose MinRestlaufzeit is not 0; the
            // mode chooses which date column serves as the end date, and a NULL date skips the
            // check.
            if (ArtikelRestlaufzeit != null
                && ArtikelRestlaufzeit.IsInitialize
                && ArtikelRestlaufzeit.MinRestlaufzeit != 0)
            {
                DateTime Verfallsdatum = new DateTime(0);
                switch (ArtikelRestlaufzeit.ChargeRestlaufzeitModusArtikelKunden)
                {
                    case Enumerations.ChargeRestlaufzeitModes.AuslieferterminHersteller:
                        if (!drLPbestand.IsNull("USER_AuslieferterminHersteller"))
                        {
                            Verfallsdatum = (DateTime)drLPbestand["USER_AuslieferterminHersteller"];
                        }
                        break;
                    case Enumerations.ChargeRestlaufzeitModes.AuslieferterminZentrallager:
                        if (!drLPbestand.IsNull("USER_AuslieferterminZentrallager"))
                        {
                            Verfallsdatum = (DateTime)drLPbestand["USER_AuslieferterminZentrallager"];
                        }
                        break;
                    case Enumerations.ChargeRestlaufzeitModes.AuslieferterminVerkaufsstelle:
                        if (!drLPbestand.IsNull("USER_AuslieferterminVerkaufsstelle"))
                        {
                            Verfallsdatum = (DateTime)drLPbestand["USER_AuslieferterminVerkaufsstelle"];
                        }
                        break;
                    case Enumerations.ChargeRestlaufzeitModes.Verfalsdatum:
                        if (!drLPbestand.IsNull("Verfallsdatum"))
                        {
                            Verfallsdatum = (DateTime)drLPbestand["Verfallsdatum"];
                        }
                        break;
                    default:
                        break;
                }
                // TimeSpan.Days counts whole days: with MinRestlaufzeit 30 an end date 20 days
                // ahead gives 20 and violet, 40 days ahead stays white, and a past date gives a
                // negative count and violet.
                if (Verfallsdatum != new DateTime(0))
                {
                    TimeSpan restlaufzeit = Verfallsdatum - DateTime.Today;

                    if (restlaufzeit.Days < 0)
                    {
                        colorRL = Color.Violet;
                    }
                    else if (restlaufzeit.Days <= ArtikelRestlaufzeit.MinRestlaufzeit)
                    {
                        colorRL = Color.Violet;
                    }

                }
            }

            if (colorFS == Color.Red)
            {
                color = colorFS;
            }
            else if (Item.BackColor == LightGreenColor)
            {
                color = LightGreenColor;
            }
            else if (colorRL == Color.Violet)
            {
                color = colorRL;
            }
            else if (colorFS == Color.LightBlue)
            {
                color = colorFS;
            }
            return color;
        }

        /// <summary>
        ///     Initialisiert das ListView-Element der ListViewForm frmArtikelAuswahl
        ///     und lädt es in die LVForm
        /// </summary>
        /// <param name="frmArtikelAuswahl"></param>
        private void LoadArtikelInForm(frmAuswahl frmArtikelAuswahl)
        {
            // Shows each article number once: the Hashtable remembers numbers already added, so a
            // number found through several EAN sources keeps only its first row and that row's LT
            // value.
            ListViewItem Item = new ListViewItem();
            string Artikel = string.Empty;
            string PalettenLadungstraeger;

            Hashtable htArtikel = new Hashtable();

            for (int i = 0; ArtikelList.Rows.Count > i; i++)
            {
                DataRow dr = ArtikelList.Rows[i];
                Item = new ListViewItem();
                Artikel = (string) dr["Artikelnummer"];
                PalettenLadungstraeger = "";

                if (!htArtikel.Contains(Artikel))
                {
                    Item.Text = Artikel;
                    frmArtikelAuswahl.lstView.Items.Add(Item);
                    htArtikel.Add(Artikel, Artikel);

                    if (ArtikelList.Columns.Contains("USER_PalettenLadungstraeger"))
                    {
                        // The sub-item is added only when the column exists, matching the extra
                        // column set up in OpenArtikelAuswahlForm.
                        PalettenLadungstraeger = dr.IsNull("USER_PalettenLadungstraeger")
                                                     ? string.Empty
                                                     : (string) dr["USER_PalettenLadungstraeger"];
                        Item.SubItems.Add(PalettenLadungstraeger);
                    }
                }
            }
        }

        #endregion

        #region subclasses

        /// <summary>
        ///     Strucktur die alle benötigten Verbrauchereinheitinfos beinhaltet
        /// </summary>
        public struct Verbrauchereinheit
        {
            /// <summary>
            ///     Ist die Verbrauchereinheit initialisiert ?
            /// </summary>
            public bool IsInitialize;

            /// <summary>
            ///     Veebrauchereinheit Mengeinheit
            /// </summary>
            public string USER_VerbraucherEinheitME;

            /// <summary>
            ///     = 0 VPVK
            ///     = 1 VK
            /// </summary>
            public short USER_MengeartVerbrauchereinheit;

            /// <summary>
            ///     Verbrauchereinheit Faktor
            /// </summary>
            public Double USER_UmrechnungVerbrauchereinheit;

            /// <summary>
            ///     Setzt den Inhalt der Strucktur auf ihren Ursprungszustand
            /// </summary>
            public void Reset()
            {
                // Mengeart becomes 0 here, not the -1 marker InitArtikel tests, so after this
                // Reset the unit counts as unset through IsInitialize alone.
                IsInitialize = false;
                USER_MengeartVerbrauchereinheit = 0;
                USER_UmrechnungVerbrauchereinheit = 0;
                USER_VerbraucherEinheitME = string.Empty;
            }
        }


        /// <summary>
        ///     Strucktur die alle benötigten Handelslheitinfos beinhaltet
        /// </summary>
        public struct Handelseinheit
        {
            /// <summary>
            ///     Ist die Handelseinheit initialisiert ?
            /// </summary>
            public bool IsInitialize;

            /// <summary>
            ///     Handelseinheit Mengeinheit
            /// </summary>
            public string USER_HandelseinheitME;

            /// <summary>
            ///     Handelseinhbeit Faktor
            /// </summary>
            public decimal USER_UmrechnungHandelseinheit;

            /// <summary>
            ///     = 0 VPVK
            ///     = 1 VK
            /// </summary>
            public short USER_MengeartHandelseinheit;

            /// <summary>
            ///     Setzt den Inhalt der Strucktur auf ihren Ursprungszustand
            /// </summary>
            public void Reset()
            {
                // As for the consumer unit, Mengeart becomes 0 and only IsInitialize marks the
                // trade unit as unset.
                IsInitialize = false;
                USER_HandelseinheitME = string.Empty;
                USER_MengeartHandelseinheit = 0;
                USER_UmrechnungHandelseinheit = 0;
            }
        }

        #endregion
    }
}
