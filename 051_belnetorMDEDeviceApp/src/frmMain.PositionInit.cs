/*
 * Handles the position-entry side of the main form: turning a scanned input into a document
 * position, creating positions automatically, and checking and storing a position quantity.
 * InitPosition is the scan path. In palette mode it tries to resolve the input to a pallet code by
 * charge, pallet ID or a custom online search before initBelegPosition runs, and it may create a
 * new pallet and retry. initPalettenZuLager and the positionAutoInit helpers build positions
 * without a scan, then run the same quantity validation and the "new position" button handler.
 * They share form state through _session.aktuellerBeleg, _aktuelleBelegPosition,
 * _aktuelleBelegPositionSoll and a few flags.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlServerCe;
using belnetor.MDE.Interface;
using belnetor.MDE.Shared;
using belnetor.Waage.Core;


namespace belnetor.MDE.Device.App
{
    #region ***frmMain***
    public partial class frmMain : System.Windows.Forms.Form
    {
        #region ***Methoden***

        //------AN-21101-----
        private void initPalettenZuLager()
        {
            // Runs only while host sync is on, a document is open, its document type assigns
            // articles to a storage place by pallet, and a storage place is selected.
            if (!_autoSync) return; // keine Daten vom Host
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;
            if (_session.aktuellerBeleg.Belegart.ArtikelZuLagerplatzModus != (int)Konfigurator.EinstellungArtikelZuLagerplatzModus.Palette)
                return;
            if (_aktuelleLagerplatzId == 0) return;

            // The helper builds one candidate position per pallet found for the current storage
            // place; a null list means there is nothing to add.
            ArtikelZuLagerplatz artikelZuLagerplatz = new ArtikelZuLagerplatz(_mandant.MandantID, _session, _dbManager, _tools, _aktuelleLagerplatzId);
            List<BelegPosition> belPosList = artikelZuLagerplatz.ErzeugeBelegPositionen();
            if (belPosList == null) return;

            // pos is the index of the next list entry to process, and i remembers the index being
            // processed. The loop ends when pos reaches the list count. Failed entries are removed
            // in place rather than skipped, so pos does not advance for them. Example: for [p1,
            // p2, p3] where p2 fails, p2 is removed, pos stays at 1 and p3 is processed next.
            int i = 0;
            bool ret = false;
            int pos = 0;
            while (belPosList.Count > pos)
            {
                // Both flags are set on every pass. The auto-confirm flag is cleared after the
                // loop. _istPositionAutoInitCancel makes
                // positionAutoInitZuVorgeschlageneSollPosition return early while these positions
                // are created.
                _session.aktuellerBeleg.IstPositionMengeAutoBestaetigen = true;
                _istPositionAutoInitCancel = true;
                i = pos;

                _aktuelleBelegPosition = belPosList[pos];
                PaletteApplikator paletteApplikator = new PaletteApplikator(_dbManager, _tools, _mandantId);
                // The pallet's NVE is passed as text. A false result drops the entry from the list
                // without advancing pos.
                ret = bearbeitenPosition(belPosList[pos], _aktuelleBelegPosition.Artikel,
                     _aktuelleBelegPosition.Palette, paletteApplikator, _aktuelleBelegPosition.NVE.ToString());
                if (!ret)
                {
                    belPosList.RemoveAt(pos);
                    _aktuelleBelegPosition = null;

                }
                else
                {
                    pos = pos + 1;
                    // On success pos is advanced first, so the quantity-check branch below must
                    // use i to remove the entry it just processed.
                    showTab2BelegPos(_aktuelleBelegPosition);

                    // AN-21138
                    if (txtPosMenge.Enabled)
                    {
                        CancelEventArgs args = new CancelEventArgs();
                        txtPosMenge_Validating(txtPosMenge, args);
                    }
                    else if (!ChekMenge2Position(_aktuelleBelegPosition.Menge))
                    {
                        // A rejected quantity removes the entry from the list, resets pos back to
                        // the same index, and deletes the position already added to the document.
                        // The continue skips btnPosNeu_Click for it.
                        belPosList.RemoveAt(i);
                        pos = i;
                        _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);

                        // fortschrittsbar aktuallisieren
                        _aktuelleBelegPosition = null;
                        Tools.Metr.MoveBar();
                        continue;
                    }

                    // Confirms the accepted position the same way the user's "new position" button
                    // would.
                    btnPosNeu_Click(null, null);
                }
            }
            _session.aktuellerBeleg.IstPositionMengeAutoBestaetigen = false;
        }

        /// <summary>
        /// Switches the configurator into palette mode when the input looks like a pallet code or a
        /// known pallet ID. It does nothing if palette mode is already on, if the input is null or
        /// empty, or if it contains "::" at any index after the first character.
        /// </summary>
        private void AutoSwitchMode(string eingabe)
        {
            //Palettenlager auswählen
            if (IsPalettenMode()) return;
            if (eingabe == null || eingabe == "") return;
            if (eingabe.IndexOf("::") > 0) return;
            // IndexOf with start 0 and count 2 only finds "00" at index 0. So this matches inputs
            // of 20 or more characters that start with "00".
            if (eingabe.Length > 19 && eingabe.IndexOf("00", 0, 2) != -1)
            {
                _konfigurator.Settings.PalettenMode = true;
                return;
            }
            // A numeric input that fits in a long enables palette mode only if the online custom
            // pallet search returns at least one row for it. It needs online mode and the
            // custom-search setting.
            if ((_dbManager.Konfiguration.Settings.Online) && (_konfigurator.PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche == true) &&
                Tools.IsNumber(eingabe) && istLongZahl(eingabe))
            {
                Cursor.Current = Cursors.WaitCursor;
                Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
                long palID = long.Parse(eingabe);
                System.Data.DataSet dsPalDefinition = palette.GetDataSet2Palette(0, palID);
                if (dsPalDefinition != null)
                {
                    if (dsPalDefinition.Tables[0].Rows.Count > 0)
                        _konfigurator.Settings.PalettenMode = true;
                }
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Only OverflowException is caught, so a value too large for a long returns false. Any
        /// other parse exception reaches the caller. The callers here test Tools.IsNumber first.
        /// </summary>
        private static bool istLongZahl(string eingabe)
        {
            try
            {
                long.Parse(eingabe);
                return true;
            }
            catch (OverflowException)
            {
                return false;
            }
        }

        /// <summary>
        /// Same as istLongZahl but for the int range. For example, "3000000000" fails here but
        /// passes istLongZahl.
        /// </summary>
        private static bool istIntZahl(string eingabe)
        {
            try
            {
                int.Parse(eingabe);
                return true;
            }
            catch (OverflowException)
            {
                return false;
            }
        }

        /// <summary>
        /// Sucht den angegebenen Artikel und fügt eine neue Belegposition hinzu.
        /// </summary>
        /// <param name="sEingabe">Eingabe.</param>
        /// <returns>Ein Wert, der angibt, ob der angegebenen Artikel hinzugefügt wurde.</returns>
        private bool InitPosition(string sEingabe)
        {
            // ret is the result. fehler is set by initBelegPosition and stops the generic
            // wrong-input message and the new-pallet retry. istSplitArtikelgefunden is passed by
            // ref to initBelegPosition.
            bool ret = false;
            bool fehler = false;
            bool istSplitArtikelgefunden = false;
            // Copies _artikelBarCode before any lookup changes it. erzeugeNeuePalette later
            // receives this copy.
            StringBuilder artikelBarCode = new StringBuilder();

            try
            {
                //benutze zeitweilig variable _artikelBarCode um Aenderung nachvollzualegen
                if (_artikelBarCode != null)
                    artikelBarCode.Append(_artikelBarCode);

                // Without a session the article box is cleared and the UI is pumped so the cleared
                // text shows before returning.
                if (_session == null)
                {
                    txtPosArtikel.Text = "";
                    Application.DoEvents();
                    return false;
                }


                //Artikelnummer Leerzeichen ist false
                if (sEingabe == "")
                {
                    return false;
                }

                //Darf man Position scannen
                if (!checkMaxAnzahlpositionen())
                {
                    txtPosArtikel.Text = "";
                    Application.DoEvents();
                    return false;
                }

                // Stays null unless the custom pallet search runs. It is passed to
                // initBelegPosition as the pallet definition.
                System.Data.DataSet dsPalDefinition = null;
                if (IsPalettenMode())
                {
                    // Each fallback below runs only while the input still is not a valid NVE, so
                    // the first successful lookup wins.
                    NVEParser nveParser = new NVEParser(sEingabe);
                    string aktOriginalEingabe = sEingabe;

                    // Charge lookup: a non-empty result gets "00" prepended and replaces sEingabe
                    // before re-parsing.
                    if (nveParser.IsNVE == false && _konfigurator.PaletteSucheEinstellungen.PaletteSucheByCharge == true)
                    {
                        Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
                        string sCharge = palette.GetNveByCharge(sEingabe);
                        if (sCharge.Length > 0)
                        {
                            sCharge = "00" + sCharge;
                            sEingabe = sCharge;
                            nveParser.ParseNVE(sEingabe);
                        }
                    }

                    // Pallet-ID lookup uses the input as originally typed, not the possibly
                    // replaced sEingabe. A returned number with at least 18 decimal digits is
                    // prefixed with "00" and re-parsed.
                    if (nveParser.IsNVE == false && _konfigurator.PaletteSucheEinstellungen.PaletteSucheByPalID && Tools.IsNumber(aktOriginalEingabe) && istIntZahl(aktOriginalEingabe))
                    {
                        Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
                        int iPalletenId = int.Parse(aktOriginalEingabe);

                        Cursor.Current = Cursors.WaitCursor;
                        long nve = palette.GetNveByPalID(iPalletenId);
                        Cursor.Current = Cursors.Default;
                        if (nve.ToString().Length >= 18)
                        {
                            sEingabe = "00" + nve;
                            nveParser.ParseNVE(sEingabe);
                        }
                    }

                    // Custom search: only online, only for inputs that fit in a long. The returned
                    // DataSet is kept for initBelegPosition.
                    if (nveParser.IsNVE == false && (_dbManager.Konfiguration.Settings.Online) && (_konfigurator.PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche == true) && Tools.IsNumber(sEingabe) && istLongZahl(sEingabe))
                    {
                        Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
                        long palID = long.Parse(sEingabe);
                        dsPalDefinition = palette.GetDataSet2Palette(0, palID);
                    }


                    if (nveParser.IsNVE == false && _konfigurator.PaletteSucheEinstellungen.PaletteSucheByCharge)
                    {
                        new Palette(_mandant, _dbManager, _tools, _session);
                    }



                    // Nothing resolved to a pallet. Unless the document type offers the
                    // best-before list for article input, the input is reported as wrong and
                    // rejected here.
                    if (nveParser.IsNVE == false && dsPalDefinition == null)
                    {
                        if (_session.aktuellerBeleg.Belegart.MitMHDListeBeiArtikelEingabe == false)
                        {
                            //falsche eingabe message

                            belegPositionFalscheEingabe(sEingabe);
                            Application.DoEvents();

                            return false;
                        }
                    }
                }

                bool istMhdListeBeiArtikelEingabe = false;
                // When the best-before list handles the input, the scan counts as done. sEingabe
                // is emptied so the later wrong-input message, which needs a non-empty input, is
                // not shown.
                if (IsPalettenMode() && _session.aktuellerBeleg.Belegart.MitMHDListeBeiArtikelEingabe)
                {
                    istMhdListeBeiArtikelEingabe = showMHDListeBeiArtikelEingabe(sEingabe);

                    if (istMhdListeBeiArtikelEingabe)
                    {
                        txtPosArtikel.Text = "";
                        txtPosArtikel.Focus();
                        istSplitArtikelgefunden = true;
                        sEingabe = "";
                        ret = true;
                    }
                }


                if (!istMhdListeBeiArtikelEingabe)
                    ret = initBelegPosition(sEingabe, ref istSplitArtikelgefunden, out fehler, dsPalDefinition);

                // In palette mode, if no position could be built and no error was flagged, a new
                // pallet is created from the saved barcode. Then position creation is retried
                // without the pallet definition.
                if (ret == false && ret == false && IsPalettenMode() && _session.aktuellerBeleg.Belegart.IstNeuePaletteAnlegenZulaessig && !fehler)
                {
                    erzeugeNeuePalette(artikelBarCode);

                    ret = initBelegPosition(sEingabe, ref istSplitArtikelgefunden, out fehler, null);

                }

                // Artikel gefunden und Belegart auto bestätigen
                if (_session.aktuellerBeleg.Belegart.IstPositionAutoBestaetigen == true && IsPalettenMode() &&
                    _aktuelleBelegPosition != null && _aktuelleBelegPosition.Menge > 0)
                {
                    if (txtPosMenge.Enabled)
                    {
                        CancelEventArgs args = new CancelEventArgs();
                        txtPosMenge_Validating(txtPosMenge, args);
                    }

                    btnPosNeu_Click(null, null);
                }
                else if (_session.aktuellerBeleg.Belegart.IstPositionAutoBestaetigen == true && IsPalettenMode() == false &&
                _aktuelleBelegPosition != null && _aktuelleBelegPosition.Menge > 0)
                {
                    if (txtPosMenge.Enabled)
                    {
                        CancelEventArgs args = new CancelEventArgs();
                        txtPosMenge_Validating(txtPosMenge, args);
                    }

                    btnPosNeu_Click(null, null);
                }

                // initBelegPosition sets fehler when it has already reported its own error, so the
                // generic message is only shown when nothing was reported.
                if (ret == false && !fehler)
                {
                    if (sEingabe != "")
                    belegPositionFalscheEingabe(sEingabe);
                }

                // For target-quantity documents whose type allows creating EANs, an unknown input
                // may be stored as a new EAN for the suggested target position's article.
                if (ret == false && _session.aktuellerBeleg.Belegart.IstEanAnlegen && _session.aktuellerBeleg.Belegart.IstSollBeleg && _aktuelleBelegPositionSoll != null && istEanInDbExist(sEingabe) == false)
                {
                    // Ean anlegen
                    speichernNeueArtikelEan(sEingabe, _aktuelleBelegPositionSoll);
                }

            }
            catch (Exception ex)
            {
                // Any exception is shown to the user, clears the position tab view and is logged.
                // The method then returns whatever ret held.
                MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                showTab2BelegPos(null);
                Log.Save(ex.Message + "\n " + ex.StackTrace);
            }

            return ret;
        }


        /// <summary>
        /// Legt bei automatischer Positionsanlage eine Position zum Artikel des gescannten FA-Belegs an
        /// und übernimmt die Chargen-Palettenvorlage aus dem Benutzerfeld USER_ChargePalVorlage.
        /// </summary>
        /// <param name="faBelID">BelID des FA-Belegs</param>
        /// <param name="artikelnummer">Artikelnummer</param>
        /// <param name="auspraegungID">AuspraegungId</param>
        /// <param name="lager">Lagerplatz</param>
        private void positionAutoInitNachFaBelegScannen(int faBelID, string artikelnummer, int auspraegungID, int lager)
        {
            // Does nothing unless a document is open and its type has automatic position creation
            // on.
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;

            if (_session.aktuellerBeleg.Belegart.IstPositionAutoInit)
            {

                // The storage place is written to the text box and validated before the article is
                // read, so the new position uses it.
                txtPosLagerplatz.Text = lager.ToString();
                pruefenLagerPlatz();

                Cursor.Current = Cursors.WaitCursor;

                Artikel artikel = new Artikel(_dbManager, _tools, _mandantId, true);
                artikel.ReadArtikelKHKByArtikelNummer(artikelnummer);
                artikel.AuspraegungID = auspraegungID;
                Cursor.Current = Cursors.Default;
                // artikelSplit may replace the article, so positionAutoInit uses its article
                // number and variant ID.
                artikelSplit(ref artikel);

                bool ret = positionAutoInit(artikel.Artikelnummer, artikel.AuspraegungID);
                // Stops if auto-init failed or left no current position with an article number.
                if (!ret) return;
                if (_aktuelleBelegPosition == null) return;
                if (string.IsNullOrEmpty(_aktuelleBelegPosition.Artikelnummer)) return;

                // The query reads USER_ChargePalVorlage from the production order header only when
                // that column exists on KHKPpsFaBelege. Otherwise it returns one row with a null
                // value in that column, so the column name used below is always present.
                string sql = "IF EXISTS (SELECT dbo.sysobjects.name AS Name, dbo.syscolumns.name AS ColumnName " +
                              " FROM dbo.syscolumns INNER JOIN dbo.sysobjects ON dbo.syscolumns.id = dbo.sysobjects.id" +
                              " WHERE (dbo.sysobjects.id = object_id('KHKPpsFaBelege')) AND (dbo.syscolumns.name = 'USER_ChargePalVorlage')) " +
                            "exec('select USER_ChargePalVorlage from KHKPpsFaBelege where BelID = " + faBelID.ToString() + " and Mandant = " + _mandant.MandantID.ToString() + "') " +
                            "else exec('select null as USER_ChargePalVorlage')";

                System.Data.DataTable dtUserField = _dbManager.GetDataTableFromPublisher(sql, "KHKPpsFaBelege");
                if (dtUserField == null) return;
                if (dtUserField.Rows.Count == 0) return;
                // A DB null becomes an empty string, and an empty template means nothing is added.
                string user_ChargePalVorlage = dtUserField.Rows[0].IsNull("USER_ChargePalVorlage") ? "" : (string)dtUserField.Rows[0]["USER_ChargePalVorlage"];
                if (user_ChargePalVorlage == string.Empty) return;
                // Adds the template as a released charge reference on the first reference list of
                // the new position.
                _aktuelleBelegPosition.BelPosReferenzListe[0].AddBelPosRefCh(0, 0, user_ChargePalVorlage, 0, new DateTime(), Enumerations.FreigabeStatus.Freigegeben, 0, true);

            }

        }

        /// <summary>
        /// Creates a position for the currently suggested target position when the caller has none
        /// yet. The result goes back through the ref parameter.
        /// </summary>
        private void positionAutoInitZuVorgeschlageneSollPosition(ref BelegPosition aktuelleBelegPosition)
        {
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;

            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == false) return;
            if (_session.aktuellerBeleg.Belegart.IstPositionAutoInit == false) return;

            //Darf man Position scannen
            if (checkMaxAnzahlpositionen() == false) return;

            // Skipped while the pallet-to-storage loop is building positions, when no target
            // position is suggested, or when the caller already holds a position.
            if (_istPositionAutoInitCancel) return;
            if (_aktuelleBelegPositionSoll == null) return;
            if (aktuelleBelegPosition != null) return;

            bool ret = positionAutoInit(_aktuelleBelegPositionSoll.Artikelnummer, _aktuelleBelegPositionSoll.AuspraegungID);
            if (!ret) return;

            // positionAutoInit leaves its result in _aktuelleBelegPosition, so that field is
            // copied to the ref parameter and focus moves to the quantity box.
            if (_aktuelleBelegPosition != null)
            {
                aktuelleBelegPosition = _aktuelleBelegPosition;
                txtPosMenge.Focus();
            }
        }

        /// <summary>
        /// Reads the article by number and sets the variant. The document builds a position for it,
        /// which then goes through bearbeitenPosition with a fresh Palette and an empty NVE.
        /// Returns false if the article is not found, the document returns no position, or
        /// processing fails.
        /// </summary>
        private bool positionAutoInit(string artikelnummer, int auspraegungID)
        {
            Artikel artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, true);
            Cursor.Current = Cursors.WaitCursor;
            artikel.ReadArtikelKHKByArtikelNummer(artikelnummer);
            Cursor.Current = Cursors.Default;
            if (artikel.IsInitialize == false) return false;
            artikel.AuspraegungID = auspraegungID;


            BelegPosition pos = _session.aktuellerBeleg.InitBelegPosition(artikel);
            if (pos == null) return false;

            Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
            PaletteApplikator paletteApplikator = new PaletteApplikator(_dbManager, _tools, _mandant.MandantID);
            bool ret = bearbeitenPosition(pos, artikel, palette, paletteApplikator, "");

            if (!ret) return false;


            return true;
        }


        /// <summary>
        /// Saves the scanned code as an additional EAN for the position's article after the user
        /// confirms. It only runs outside palette mode.
        /// </summary>
        private void speichernNeueArtikelEan(string ean, BelegPosition pos)
        {
            BarCodeParser barcodeParser = new BarCodeParser(_tools);
            barcodeParser.ParseBarCode(new StringBuilder(ean));
            // Inputs starting with "7001" are never stored as EANs.
            if (ean.Length >= 4 && ean.IndexOf("7001", 0, 4) == 0)
            {
                return;
            }
            // The parsed GTIN is preferred, then the parsed content, and otherwise the raw input
            // is kept.
            if (barcodeParser.Gtin != string.Empty)
                ean = barcodeParser.Gtin;
            else if (barcodeParser.Content != string.Empty)
                ean = barcodeParser.Content;

            if (IsPalettenMode() == false)
            {
                // Online mode writes to the publisher database only if EAN numbers are part of the
                // publisher article search. Offline mode writes locally only if they are part of
                // the local search.
                if ((_konfigurator.Settings.Online == true) && (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer == true))
                {
                    DialogResult dialogRes = Messages.ZeigeMeldung(Messages.MessagesEnum.ean_anlegen_ja_nein2, new string[] { ean, pos.Artikelnummer, pos.AuspraegungID.ToString() });
                    if (dialogRes == DialogResult.Yes)
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        int ret = pos.Artikel.SaveArtikelEanInPublisher(pos.Artikelnummer, pos.AuspraegungID, ean);
                        Cursor.Current = Cursors.Default;
                        // A result of -1 means the publisher write failed. If the user answers Yes
                        // to the error message, host sync is turned off for this form.
                        if (ret == -1)
                            if (Messages.ZeigeMeldung(Messages.MessagesEnum.fehler_schreiben_publisher, "") == DialogResult.Yes)
                                _autoSync = false;
                    }

                }
                else if ((_konfigurator.Settings.Online == false) && (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer == true))
                {
                    DialogResult dialogRes = Messages.ZeigeMeldung(Messages.MessagesEnum.ean_anlegen_ja_nein2, new string[] { ean, pos.Artikelnummer, pos.AuspraegungID.ToString() });
                    if (dialogRes == DialogResult.Yes)
                    {
                        pos.Artikel.SaveArtikelEan(pos.Artikelnummer, pos.AuspraegungID, ean);
                    }
                }
            }
        }


        /// <summary>
        /// Reports whether the code is already known as an EAN. It mirrors speichernNeueArtikelEan:
        /// "7001" inputs return false, online mode asks the publisher, and offline mode asks the
        /// local variants table.
        /// </summary>
        private bool istEanInDbExist(string ean)
        {
            bool ret = false;
            if (ean.Length >= 4 && ean.IndexOf("7001", 0, 4) == 0)
            {
                return ret;
            }
            if (_konfigurator.Settings.Online)
            {
                Artikel artikel = new Artikel(_dbManager, _tools, _mandantId, false);
                string temp = string.Empty;
                string temp2 = string.Empty;

                // A search area with only the EAN flag set limits the publisher article search to
                // EAN numbers.
                Konfigurator.ArtikelSucheBereich bereich = new Konfigurator.ArtikelSucheBereich();
                bereich.EANNummer = true;

                // The status label shows a search message during the lookup and is then cleared
                // with an empty string. DoEvents lets each text appear at once.
                temp = Messages.MeldungString(Messages.MessagesEnum.suche_artikel);
                lblPosStatustext.Text = temp;

                Application.DoEvents();

                Cursor.Current = Cursors.WaitCursor;
                artikel.Reset();
                System.Data.DataSet ds = artikel.GetKHKArtikel(bereich, ean);
                Cursor.Current = Cursors.Default;

                // A match means the first table has at least one row. A null DataSet or no rows
                // leaves ret false.
                if (ds != null)
                {
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        ret = true;
                    }
                }

                lblPosStatustext.Text = temp2;
                Application.DoEvents();
            }
            else // lokale Adapter
            {
                Cursor.Current = Cursors.WaitCursor;
                ArtikelVarianten artikelVarianten = new ArtikelVarianten(_dbManager, _tools, _mandantId);
                artikelVarianten.ReadArtikelVariantenByEAN(ean);
                Cursor.Current = Cursors.Default;
                if (artikelVarianten.dtMdeArtikelVarianten != null)
                {
                    if (artikelVarianten.dtMdeArtikelVarianten.Rows.Count > 0)
                    {
                        ret = true;
                    }
                }
            }

            return ret;
        }


        /// <summary>
        /// Prüft den Lagerplatz der aktuellen Position abhängig von der aktuellen Belegart
        /// (nicht bei Sammelbelegen und Lagerbewegungen).
        /// </summary>
        private void validatingLagerPlatz()
        {
            // The checks below run in order and the first matching document type wins. Purchase,
            // order scheduling, sales, picking and production documents validate the storage place
            // unless the document is a collective document. Stock movements never do, and any
            // other type always does.
            if (_aktuelleBelegPosition == null) return;

            if (_session.aktuellerBeleg.Belegart.IstEKBeleg)
            {
                if (!IsSammelBeleg())
                    txtPosLagerplatz_Validating(null, null);
            }
            else if (_session.aktuellerBeleg.Belegart.IstBestelldispo)
            {
                if (!IsSammelBeleg())
                    txtPosLagerplatz_Validating(null, null);
            }
            else if (_session.aktuellerBeleg.Belegart.IstVKBeleg)
            {
                if (!IsSammelBeleg())
                    txtPosLagerplatz_Validating(null, null);
            }
            else if (_session.aktuellerBeleg.Belegart.IstKommissionierung)
            {
                if (!IsSammelBeleg())
                    txtPosLagerplatz_Validating(null, null);
            }
            else if (_session.aktuellerBeleg.Belegart.IstPPS)
            {
                if (!IsSammelBeleg())
                    txtPosLagerplatz_Validating(null, null);
            }
            else if (_session.aktuellerBeleg.Belegart.IstLagerbewegung)
            {
                return;
            }
            else
                txtPosLagerplatz_Validating(null, null);
        }




        /// <summary>
        /// prüft ob alle funktionen wie btnPosAbbrechen.Focused; BelPosMenuBlattern.Checked; _menge_validating_Cancel
        /// nicht false sind, dann gibt false zurück
        /// </summary>
        /// <returns></returns>
        private bool IstCancelFuerValidating()
        {
            // Returns true when validation should be skipped: the cancel button has focus, the
            // browse menu item is checked, or the one-shot flag _menge_validating_Cancel is set.
            // That flag is cleared when it is read, so it suppresses only one validation.
            bool ret = false;
            if (btnPosAbbrechen.Focused) ret = true;
            if (BelPosMenuBlattern.Checked == true) ret = true;
            if (_menge_validating_Cancel == true)
            {
                _menge_validating_Cancel = false;
                ret = true;
            }
            return ret;
        }



        /// <summary>
        /// gibt warning falsche menge, beleg max, wenn eingang menge größer, ausgang größer, belegart null mentgen erlaubt
        /// </summary>
        /// <param name="inputMenge"></param>
        /// <returns></returns>
        private bool ChekMenge2Position(decimal inputMenge)
        {
            // ret starts true, and each failed rule sets it to false while showing its own
            // message. Later rules still run, except for batch stock-list types, which return true
            // early.
            bool ret = true;
            // Quantities above 10,000,000 need an explicit Yes. For example, 12,000,000 passes
            // only if the user confirms.
            if (inputMenge > 10000000)
            {
                if (Messages.ZeigeMeldung(Messages.MessagesEnum.Sicherheitsabfrage_10_mio) != DialogResult.Yes)
                {
                    ret = false;
                }
            }
            // A MaxMenge of -1 means the document type sets no upper limit.
            if (_session.aktuellerBeleg.Belegart.MaxMenge != -1)
            {
                if (inputMenge > _session.aktuellerBeleg.Belegart.MaxMenge)
                {
                    Messages.ZeigeMeldung(Messages.MessagesEnum.maximum_belegart_ueberschritten);
                    ret = false;
                }
            }

            // The three batch stock-list types always return true, even if the checks above showed
            // a message or failed.
            if (_aktuelleBelegPosition.PosType == Enumerations.Stuecklistentyp.EingangBatch)
            {
                ret = true;
                return ret;
            }

            if (_aktuelleBelegPosition.PosType == Enumerations.Stuecklistentyp.EingangBatchEinlagerung)
            {
                ret = true;
                return ret;
            }
            if (_aktuelleBelegPosition.PosType == Enumerations.Stuecklistentyp.EingangBatchAuslagerung)
            {
                ret = true;
                return ret;
            }


            // Zero or negative quantities are rejected only for confirmed positions on document
            // types that do not allow zero quantities.
            if (inputMenge <= 0 && !_session.aktuellerBeleg.Belegart.IstNullMengenErlaubt && _aktuelleBelegPosition.IstMengeBestaetigt == true)
            {
                Messages.ZeigeMeldung(Messages.MessagesEnum.Mengenbestaetigung_keine_Null_erlaubt);
                ret = false;
            }

            // With pallet-quantity mode on a mixed pallet (more than one pallet position), only
            // the pallet's own trade-unit quantity is accepted.
            if (IsPalettenMode() && _aktuelleBelegPosition != null && _aktuelleBelegPosition.Palette != null &&
                _session.Belegart.MengeAenderbarModus == (int)Konfigurator.EinstellungMengeAenderbarModus.PalettenMenge &&
                _aktuelleBelegPosition.Palette.PalettePosList.Count > 1 &&
                inputMenge != _aktuelleBelegPosition.Palette.GetMengeHandelseinheit())
            {
                Messages.ZeigeMeldung(Messages.MessagesEnum.mischpalette_nur_palletenmenge_vetxabel);
                ret = false;
            }
            // The limits below compare quantities in the base unit.
            decimal mengeBasis = _aktuelleBelegPosition.GetBasisMenge(inputMenge);


            // Upper and lower limit modes apply only to initialised, non-mixed pallets. The
            // allowed base quantity is the pallet's base quantity minus what was already scanned
            // for this document, and the already scanned part is only queried online. Example:
            // pallet 100, already scanned 40, allowed 60. An input converting to 70 breaks the
            // upper limit.
            if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.Palette != null && _aktuelleBelegPosition.Palette.IsInitialize && _aktuelleBelegPosition.Palette.IstMischpalette() == false)
            {
                if (_session.Belegart.MengeAenderbarModus == (int)Konfigurator.EinstellungMengeAenderbarModus.mitmengenbegrenzungnachoben )
                {
                    decimal mengeBasisGesamtScanned = 0;
                    if (_dbManager.Konfiguration.Settings.Online)
                    {
                        mengeBasisGesamtScanned = _aktuelleBelegPosition.Palette.GetMengeBasisGescannt(_session.aktuellerBeleg.MdeBelID, _session.aktuellerBeleg.Belegart.Kennzeichen, _session.aktuellerBeleg.Belegart.Bestandswirkung, Tools.BoolToKHKbool(_session.aktuellerBeleg.Belegart.IstLagerUmbuchung)); ;
                    } 
                    decimal mengeBasisErlaubt = _aktuelleBelegPosition.Palette.GetMengeBasis();
                    mengeBasisErlaubt = mengeBasisErlaubt - mengeBasisGesamtScanned;
                    if (mengeBasis > mengeBasisErlaubt)
                    {
                        Messages.ZeigeMeldung(Messages.MessagesEnum.max_menge_mit_obergrenze);
                        ret = false;
                    }

                }
                // Lower-limit mode uses the same allowed value but rejects base quantities below
                // it.
                if (_session.Belegart.MengeAenderbarModus == (int)Konfigurator.EinstellungMengeAenderbarModus.mitmengenbegrenzungnachunten )
                {
                    decimal mengeBasisGesamtScanned = 0;
                    if (_dbManager.Konfiguration.Settings.Online)
                    {
                        mengeBasisGesamtScanned = _aktuelleBelegPosition.Palette.GetMengeBasisGescannt (_session.aktuellerBeleg.MdeBelID, _session.aktuellerBeleg.Belegart.Kennzeichen, _session.aktuellerBeleg.Belegart.Bestandswirkung, Tools.BoolToKHKbool(_session.aktuellerBeleg.Belegart.IstLagerUmbuchung)); ;
                    }
                    decimal mengeBasisErlaubt = _aktuelleBelegPosition.Palette.GetMengeBasis();
                    mengeBasisErlaubt = mengeBasisErlaubt - mengeBasisGesamtScanned;
                    if (mengeBasis < mengeBasisErlaubt)
                    {
                        Messages.ZeigeMeldung(Messages.MessagesEnum.max_menge_mit_untergrenze);
                        ret = false;
                    }
                }
            }

            if (_session.aktuellerBeleg.Belegart.IstInventur && _aktuelleBelegPosition != null)
            {
                // In stock-taking, an input close to the storage place ID may be that ID scanned
                // by mistake. With ID 1050 and MaxAbweichung 5, any input from 1045 to 1055 asks
                // for confirmation.
                if (_konfigurator.Settings.MengeGegenPlatzID != 0)
                {
                    if (((_aktuelleBelegPosition.LagerplatzID + _konfigurator.Settings.MaxAbweichung) >= inputMenge) &&
                         ((_aktuelleBelegPosition.LagerplatzID - _konfigurator.Settings.MaxAbweichung) <= inputMenge))
                    {
                        if (Messages.ZeigeMeldung(Messages.MessagesEnum.wollen_sie_platzid_als_menge_nehmen, inputMenge.ToString()) != DialogResult.Yes)
                        {
                            ret = false;
                        }
                    }
                }
                // Inventur: Provozierte Mengeneingabe : AN-21375
                if (_dbManager.Konfiguration.Settings.InventurMengeMaxProzentuelleAbweichung > 0)
                {
                    if (_aktuelleBelegPosition.Typ == Enumerations.PositionTyp.Palette)
                    {
                        if (_aktuelleBelegPosition.Palette != null && _aktuelleBelegPosition.Palette.IsInitialize == true)
                        {
                            // For pallet positions, the input may exceed the pallet's trade-unit
                            // quantity only by the configured percentage without asking. Example:
                            // target 200 at 10 % gives a limit of 220, so 230 asks for
                            // confirmation. If the calculation throws, the limit becomes 0 and the
                            // check is skipped.
                            int abweichung = _dbManager.Konfiguration.Settings.InventurMengeMaxProzentuelleAbweichung;
                            decimal mengeSoll = _aktuelleBelegPosition.Palette.GetMengeHandelseinheit();
                            decimal sollMaxMenge = 0;
                            try
                            {
                                sollMaxMenge = (mengeSoll * abweichung) / 100;
                                sollMaxMenge = sollMaxMenge + mengeSoll;
                            }
                            catch
                            {
                                sollMaxMenge = 0;
                            }

                            if ((inputMenge > sollMaxMenge) && (sollMaxMenge > 0))
                            {
                                DialogResult DialogRes = Messages.ZeigeMeldung(Messages.MessagesEnum.wollen_sie_menge_als_menge_nehmen_abweichung, new string[] { inputMenge.ToString(), abweichung.ToString() });
                                if (DialogRes != DialogResult.Yes)
                                {
                                    ret = false;
                                }
                            }
                        }
                    }
                }
            }



            return ret;
        }


        /// <summary>
        /// AN-17194
        /// Es wird geprüft ob automatisch Artikelanalysen zugewiesen werden können.
        /// </summary>
        /// <param name="pos">BelegPosition</param>
        private void setArtikelAnalyse2ChargePosition(BelegPosition pos)
        {
            // Runs only online and only when the document type assigns article analyses to
            // existing charges. The analysis manager is created on the position when it is first
            // needed and stays there.
            if (_dbManager.Konfiguration.Settings.Online == false) return; //AN-23166
            // 1 = Artikelanalysen werden bisherigen Chargen zugeordnet
            if (_session.aktuellerBeleg.Belegart.ChargenAnalysenModus != (int)Konfigurator.EinstellungChargenAnalysenModus.BisherigeChargen)
                return;

            if (pos.belegPositionReferenzChAnalysenManager == null)
                pos.belegPositionReferenzChAnalysenManager = new BelegPositionReferenzChAnalysenManager(_dbManager, _session, pos, _tools, _mandantId);

            pos.belegPositionReferenzChAnalysenManager.SetArtikelAnalysen2ChargePosition(pos);
        }


        private void setArtikelAnalyse2NeuChargePosition(BelegPosition pos)
        {
            // Counterpart for the mode that assigns article analyses to a new charge. It uses the
            // same lazily created manager on the position.
            if (_dbManager.Konfiguration.Settings.Online == false) return; //AN-23166
            // 2 = Artikelanalysen werden neuer Charge zugeordnet
            if (_session.aktuellerBeleg.Belegart.ChargenAnalysenModus != (int)Konfigurator.EinstellungChargenAnalysenModus.NeueCharge)
                return;

            if (pos.belegPositionReferenzChAnalysenManager == null)
                pos.belegPositionReferenzChAnalysenManager = new BelegPositionReferenzChAnalysenManager(_dbManager, _session, pos, _tools, _mandantId);

            pos.belegPositionReferenzChAnalysenManager.SetArtikelAnalysen2NeuCharge(pos);
        }




        /// <summary>
        /// wenn positiontyp Palette dann kein Einsatz möglich und Menge2Display z.B Summen Verpackung 12 (Palette)
        /// Menge auf Position setzen über Belegart (gibt meldung beim Setzen als wie z.B keine menge geändert).
        /// worden geändert:
        /// BelegPositionStuecklisteListe
        /// BelegPositionServiceListe
        /// MengeBasis und Menge
        /// ReferenzPaletten
        /// Charge Serien Wareneinsatz
        /// GRAI
        /// </summary>
        /// <param name="menge"></param>
        private void SetMenge2Position(ref decimal menge, BelegPosition belPos)
        {
            // Writes the entered quantity to the position and updates everything that depends on
            // it. The change flags are taken before Menge is overwritten, because they compare the
            // new value with the old one.
            bool istMengeGeaendert = false;
            bool GraiIstGeaendert = false;

            if (belPos == null)
            {
                return;
            }

            try
            {
                //wenn positiontyp Palette dann kein Einsatz möglich und Menge2Display z.B Summen Verpackung 12 (Palette 
                if (belPos.Typ == Enumerations.PositionTyp.Palette)
                {
                    // A pallet position that has no quantity yet but has a display quantity first
                    // gets its quantity from the pallet's master position. If there is no usable
                    // non-mixed pallet, it uses the applicator's pallet position.
                    if (belPos.Menge == 0 && belPos.Menge2Display != 0)
                    {
                        if (belPos.Palette != null && belPos.Palette.IsInitialize == true && !belPos.Palette.IstMischpalette())
                        {
                            _session.aktuellerBeleg.SetMenge(belPos, belPos.Palette.MasterPosition);

                        }
                        else if (belPos.PaletteApp != null && belPos.PaletteApp.IsInitialize == true)
                        {
                            _session.aktuellerBeleg.SetMenge(belPos, belPos.PaletteApp.PalettePosition);
                        }
                    }
                }
                //istMengeGeaendert=> Aendern prüfen
                istMengeGeaendert = belPos.IstMengeGeandert(menge);
                // The GRAI change check runs only for document types with GRAI enabled.
                if (_session.aktuellerBeleg.Belegart.MitGRAI == true)
                {
                    GraiIstGeaendert = belPos.IstMengeGraiGeandert(menge);
                }

                //AN-21163 //AN-228
                belPos.Menge = decimal.Round(menge, (int)belPos.MengeNKS);

                #region AN-16843
                // Purchase and order-scheduling target documents recalculate the base quantity
                // separately. The condition checks the target reference of _aktuelleBelegPosition,
                // not of belPos.
                if ((_session.aktuellerBeleg.Belegart.IstEKBeleg == true || _session.aktuellerBeleg.Belegart.IstBestelldispo == true) &&
                    _session.aktuellerBeleg.Belegart.IstSollBeleg && _aktuelleBelegPosition.ReferenzBelegPositionSoll != null)
                {
                    RecalcMengeBasis2EKPosition(belPos);
                }
                else if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                {
                    // For other target documents with a target reference, the base quantity is
                    // Menge times the target's conversion factor, rounded to the target's base
                    // decimals. Example: 3 × 12 gives 36. Substitute articles use the same
                    // formula.
                    if (belPos.ReferenzBelegPositionSoll != null && belPos.ReferenzBelegPositionSoll.IstErsatzartikel == false)
                    {
                        belPos.MengeBasis = belPos.Menge * belPos.ReferenzBelegPositionSoll.MengeUmrechnung;
                        belPos.MengeBasis = decimal.Round(belPos.MengeBasis, (int)belPos.ReferenzBelegPositionSoll.MengeBasisNKS);
                    }
                    else if (belPos.ReferenzBelegPositionSoll != null && belPos.ReferenzBelegPositionSoll.IstErsatzartikel == true)
                    {
                        //MengeBasis kommt automatisch ohne MehrfachMengenInProzentModus 
                        belPos.MengeBasis = belPos.Menge * belPos.ReferenzBelegPositionSoll.MengeUmrechnung;
                        belPos.MengeBasis = decimal.Round(belPos.MengeBasis, (int)belPos.ReferenzBelegPositionSoll.MengeBasisNKS);
                    }
                    else
                    {
                        belPos.MengeBasis = belPos.GetBasisMenge(belPos.Menge);
                    }
                }
                else if (belPos.Typ == Enumerations.PositionTyp.Artikel)
                {
                    belPos.MengeBasis = belPos.GetBasisMenge(belPos.Menge);
                }
                else if (belPos.Palette != null && belPos.Palette.IsInitialize == true && !belPos.Palette.IstMischpalette())
                {
                    belPos.MengeBasis = _session.aktuellerBeleg.GetPaletteMengeBasis2Position(belPos.Menge, belPos, belPos.Palette.MasterPosition);
                }
                else
                {
                    belPos.MengeBasis = belPos.GetBasisMenge(belPos.Menge);
                }

                #endregion

                #region Produktion
                // In online production mode only scanned components (StuecklistenTyp 0) update
                // their pallet or article references. Resource and production lists update the
                // production resource list instead. Without production mode, references are
                // updated by position type alone.
                if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus > 0)
                {
                    // Bei gescannte Komponenten
                    if (belPos.StuecklistenTyp == 0)
                    {
                        if (belPos.Typ == Enumerations.PositionTyp.Palette)
                        {
                            SetMenge2PositionReferenzPalette(belPos);
                        }
                        else if (belPos.Typ == Enumerations.PositionTyp.MishPaletteMitEinzelnePosition)
                        {
                            SetMenge2PositionReferenzPalette(belPos);
                        }
                        else if (belPos.Typ == Enumerations.PositionTyp.Artikel)
                        {
                            SetMenge2PositionReferenzArtikel(belPos);
                        }
                    }
                    else if (belPos.StuecklistenTyp == Enumerations.Stuecklistentyp.Ressorcenliste)
                    {
                        SetMenge2PpsRessourcenliste(belPos);
                    }
                    else if (belPos.StuecklistenTyp == Enumerations.Stuecklistentyp.Fertigungsliste) //AN-20214
                    {
                        SetMenge2PpsRessourcenliste(belPos);
                    }
                }
                else
                {
                    if (belPos.Typ == Enumerations.PositionTyp.Palette)
                    {
                        SetMenge2PositionReferenzPalette(belPos);
                    }
                    else if (belPos.Typ == Enumerations.PositionTyp.MishPaletteMitEinzelnePosition)
                    {
                        SetMenge2PositionReferenzPalette(belPos);
                    }
                    else if (belPos.Typ == Enumerations.PositionTyp.Artikel)
                    {
                        SetMenge2PositionReferenzArtikel(belPos);
                    }
                }
                #endregion

                #region Waageetikettierung
                // When online labelling is on, the labelling position is updated if there is no
                // first sub-position or if that sub-position's quantity differs from the new one.
                if (_session.aktuellerBeleg.Belegart.OnlineEtikettierung != (int)Konfigurator.EinstellungEtikettierung.KeinErstellen)
                {
                    BelegPosition posLot = null;


                    if (belPos.BelPosSubPosListe.Count > 0)
                    {
                        posLot = belPos.BelPosSubPosListe[0];
                    }
                    if (posLot == null)
                    {
                        setMenge2OnlineEttiketierungPosition(belPos);
                    }
                    else
                    {
                        if (posLot != null && posLot.Menge != belPos.Menge)
                        {
                            setMenge2OnlineEttiketierungPosition(belPos);
                        }
                    }
                }
                #endregion

                //AN-21159
                chekCharge2SollbelegPosition(belPos);
                //AN-21253
                chekChargeMenge2Sollbeleg(_aktuelleBelegPosition, true);

                // aktive Charge auf Position setzen
                if (istMengeGeaendert && IsPalettenMode() == false)
                {
                    bearbeitenAktiveCharge(belPos);
                    bearbeitenChargenWareneinsatz(belPos);
                    bearbeitenSeriennummernWareneinsatz(belPos);

                }
                // Grai setzen
                if (GraiIstGeaendert)
                {
                    // A changed GRAI quantity opens the GRAI entry for this position.
                    Grai grai = new Grai(_tools, null, belPos);
                    grai.OpenForm2IstPosition();
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged together with position details. No message is shown, and
                // the fields already changed keep their new values.
                string info = getInfo2Log(belPos);
                Log.Save("SetMenge2Position(ref Decimal menge, BelegPosition belPos)\n " + ex.Message + "\n " + ex.StackTrace + "\n " + info);
            }
        }


        #endregion

    }
    #endregion
}
