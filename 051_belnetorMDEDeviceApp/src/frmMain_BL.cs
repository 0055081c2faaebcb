/*
 * Turns one scan from the position input field into document positions of the current document in
 * _session.aktuellerBeleg. In palette mode the input is read as an NVE, or a data set passed in is
 * used, to load a Palette or PaletteApplikator; otherwise an article is searched. The result is
 * checked by checkResultToPosition, turned into one position or a list of positions, and each
 * position then runs through bearbeitenPosition's long fixed chain of initialisation, checks,
 * control changes and saving. The methods share the form fields _aktuelleBelegPosition,
 * _aktuelleBelegPositionSoll and _istBearbeitenPosition. A check rejects a position by deleting it
 * from the document and setting _aktuelleBelegPosition to null, which later steps and the callers
 * read as failure.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Text;



namespace belnetor.MDE.Device.App
{
    public partial class frmMain : Form
    {
        #region neue Funktionen

         /// <summary>
         /// Returns true when positions were created and processed. Cancel2Replication is set to
         /// true when palette mode gets neither an NVE nor a data set, or when creating the
         /// position fails. istArtikelVorhanden comes from checkResultToPosition.
         /// </summary>
         private bool initBelegPosition(string sEingabe, ref bool Cancel2Replication, out bool istArtikelVorhanden, DataSet dsArtikel)
        {
            istArtikelVorhanden = false;
            // Fresh, uninitialised objects for each scan; their IsInitialize flags later show
            // which source was loaded, so state from a previous scan never carries over.
            NVEParser nveParser = new NVEParser();
            Artikel artikel = new Artikel(_dbManager, _tools, _mandantId, true);
            Palette palette = new Palette(_mandant, _dbManager, _tools,_session);
            PaletteApplikator paletteApp = new PaletteApplikator(_dbManager, _tools, _mandantId);

            Cursor.Current = Cursors.WaitCursor;

            lblPosStatustext.Text = "";            

            // The input is parsed once; IsNVE, sNVE and sPalettenID are read here and again in
            // erzeugeBelegPosition.
            nveParser.ParseNVE(sEingabe);
           
            #region Artikel
            if (IsPalettenMode())
            {                                                
                // The palette path runs when the input parses as an NVE or a data set was handed
                // in; the data set's DataSetName then chooses which object gets filled.
                if (nveParser.IsNVE || dsArtikel != null)
                {                                      
                    if (dsArtikel == null)
                    {
                        try
                        {
                            // The panel is disabled only around the database read; the catch block
                            // enables it again so a failed read does not leave it locked.
                            disablePanelBelegPosition();
                            palette.ReadPaletteFromDB2(long.Parse(nveParser.sNVE), 0);
                            enablePanelBelegPosition();
                            artikel = palette.MasterPosition.Artikel;
                        }
                        catch (System.Exception ex)
                        {
                            enablePanelBelegPosition();
                            // On failure the palette is replaced by a new empty one, so
                            // IsInitialize is false and no partly read data reaches the checks
                            // below.
                            palette = new Palette(_mandant, _dbManager, _tools, _session);
                            MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                    else if (dsArtikel.DataSetName == "Palette")
                    {
                        try
                        {                            
                            palette.InitPalette(dsArtikel);
                            artikel = palette.MasterPosition.Artikel;
                        }
                        catch (System.Exception ex)
                        {
                            palette = new Palette(_mandant, _dbManager, _tools, _session);
                            MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                    else if (dsArtikel.DataSetName == "PaletteApplikator")
                    {
                        try
                        {                            
                            paletteApp.InitPalette(dsArtikel);
                            artikel = paletteApp.PalettePosition.Artikel;
                        }
                        catch (System.Exception ex)
                        {
                            MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }                    
                    // The confirmation sound plays only when one of the two objects was loaded; an
                    // error while playing is swallowed so it cannot stop the scan.
                    if (palette.IsInitialize || paletteApp.IsInitialize)
                    {
                        try
                        {
                            Tools.Sound.Play("\\windows\\Alarm4.wav");
                        }
                        catch
                        { }
                    }
                }
                else
                {
                    // Non-NVE input in palette mode without a data set only sets the flag; the
                    // method still goes on to checkResultToPosition with the empty objects.
                    Cancel2Replication = true;                    
                }
            }
            else
            {
                Cursor.Current = Cursors.Default;

                try
                {
                    // suchenArtikel fills the passed artikel object. The sound plays when the
                    // article was found, or when the search settings allow articles that are not
                    // in the master data.
                    suchenArtikel(artikel, sEingabe);

                    if (artikel.IsInitialize || (!artikel.IsInitialize && _konfigurator.ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig))
                    {
                        try
                        {
                            Tools.Sound.Play("\\windows\\Alarm4.wav");
                        }
                        catch
                        { }
                    }
                }

                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            #endregion

            Cursor.Current = Cursors.Default;

            // Lets pending window messages run, such as the cursor reset and the panel enabling,
            // before the result check may show dialogs.
            Application.DoEvents();
            // When the result check rejects the scan, nothing is created and the method ends with
            // false.
            if (!checkResultToPosition(artikel, palette, paletteApp, nveParser, out istArtikelVorhanden, ref Cancel2Replication))
                return false;
            #region Position

            //-- Position erzeugen aus Ergebniss------------------------------------------------------
            bool createPosSuccess = true;
            if (IsPalettenMode())
            {
                // PalInPalWirkung values 3, 4 and 5 hand the palette to initPositionen; every
                // other value uses the general erzeugeBelegPosition path.
                if (_session.aktuellerBeleg.Belegart.PalInPalWirkung == 3 || _session.aktuellerBeleg.Belegart.PalInPalWirkung == 4)
                    createPosSuccess = initPositionen(palette);
                else if (_session.aktuellerBeleg.Belegart.PalInPalWirkung == 5)
                    createPosSuccess = initPositionen(palette);
                else
                    createPosSuccess = erzeugeBelegPosition(artikel, palette, paletteApp, nveParser, sEingabe);
            }
            else
                createPosSuccess = erzeugeBelegPosition(artikel, palette, paletteApp, nveParser, sEingabe);

            // When no current position remains, for example because a check deleted it, the
            // position tab is shown with null.
            if (_aktuelleBelegPosition == null)
                showTab2BelegPos(null);

            if (createPosSuccess)
                return true;
            else
            {
                // The article input field is cleared so the next scan starts with an empty field.
                Cancel2Replication = true;
                txtPosArtikel.Text = "";
                return false;
            }

            #endregion
        }

        /// <summary>
        /// Builds either a single position or a list of positions from the scan result, picking the
        /// Init method of the current document that fits the source, and passes the result on for
        /// processing. When nothing is built, result keeps its start value and the method returns
        /// true.
        /// </summary>
        private bool erzeugeBelegPosition(Artikel artikel, Palette palette, PaletteApplikator paletteApp, NVEParser parser,string eingabetext)
        {
            Cursor.Current = Cursors.WaitCursor;

            BelegPosition _belegPosition = null;
            List<BelegPosition> _belegPosList = null;

            #region Position

            if (IsPalettenMode())
            {
                // When the document type allows palettes that are not in stock, a position is
                // always built: from the loaded palette as a list, from the applicator as a single
                // one, or else straight from the parsed NVE and palette ID. long.Parse and
                // int.Parse throw when those parser values are not numeric.
                if (_session.aktuellerBeleg.Belegart.NichtVorhandenePalettenZulaessig)
                {//-- nicht vorhanden Palette                
                    if (palette.IsInitialize)
                        _belegPosList = _session.aktuellerBeleg.InitBelegPosition(palette);
                    else if (paletteApp.IsInitialize)
                        _belegPosition = _session.aktuellerBeleg.InitBelegPosition(paletteApp);
                    else
                        _belegPosition = _session.aktuellerBeleg.InitBelegPosition(long.Parse(parser.sNVE), int.Parse(parser.sPalettenID));
                }
                else
                {
                    // Otherwise only loaded objects give positions. If both are loaded, both are
                    // built, but the single applicator position wins at the dispatch below.
                    if (palette.IsInitialize)
                    {
                        disablePanelBelegPosition();
                        _belegPosList = _session.aktuellerBeleg.InitBelegPosition(palette);
                        enablePanelBelegPosition();
                    }
                    if ((paletteApp != null) && (paletteApp.IsInitialize))
                    {
                        _belegPosition = _session.aktuellerBeleg.InitBelegPosition(paletteApp);
                    }
                }              
            }
            else
            {
                // The order of the tests decides the branch. A 30-character input with EAN search
                // active goes to the barcode branch even when special barcodes are allowed,
                // because the first test already matches.
                if (artikel.IsInitialize)//-- Artikel in Systemstamm vorhanden
                {
                    //-- Barcode
                    if (eingabetext.Length > 13 && _konfigurator.IsEANSearch(_konfigurator.Settings.Online))
                    {
                        // A barcode kept from the article search takes priority over the raw
                        // input; parsing happens before InitBelegPositionMitBarcode is called.
                        if (_artikelBarCode.Length > 0)
                            BarCode.Parse(_artikelBarCode);
                        else
                            BarCode.Parse(new StringBuilder(eingabetext));

                        _belegPosition = _session.aktuellerBeleg.InitBelegPositionMitBarcode(artikel);
                    }
                    else if (eingabetext.Length > 27 && _konfigurator.Settings.InArtikelFeldSonderBarcodeErlauben)
                    {
                            _belegPosition = _session.aktuellerBeleg.InitBelegPosition(artikel, eingabetext);
                    }                
                    //Barcode mit Charge aus AppColecto
                    else if (eingabetext.IndexOf("::") > 0)
                    {
                        // IndexOf > 0 needs the separator after at least one character. "4711::L1"
                        // gives 2 parts and charge "L1"; "4711::X::L1" gives 3 parts and charge
                        // "L1"; any other part count leaves the charge empty.
                        string[] _parts = Regex.Split(eingabetext, "::");
                        string _charge = string.Empty;
                        if (_parts.Length == 2)
                            _charge = _parts[1];
                        else if (_parts.Length == 3)
                            _charge = _parts[2];

                        _belegPosition = _session.aktuellerBeleg.InitBelegPositionMitCharge(artikel, _charge);
                    }              
                    //-- Artikel
                    else if (artikel.Seriennummer == string.Empty)
                    {
                        _belegPosition = _session.aktuellerBeleg.InitBelegPosition(artikel);
                    }
                    //-- Serienummer
                    else
                    {
                        // An article carrying a serial number becomes a serial-number position
                        // together with its VorPosID.
                        _belegPosition = _session.aktuellerBeleg.InitBelegPositionMitSeriennummer(artikel, artikel.Seriennummer, artikel.VorPosID);
                    }
                }
                else//-- Artikel nicht in Systemstammvorhanden
                {                
                    // An article that is not in the master data gets a position built from the raw
                    // input text.
                    _belegPosition = _session.aktuellerBeleg.InitBelegPosition(artikel, eingabetext);
                }
            }
        
            Cursor.Current = Cursors.Default;

            bool result = true;
            // A single position takes priority. A list with exactly one entry is treated the same
            // way, skipping the progress bar loop of bearbeitenPositionen.
            if (_belegPosition != null)
            {
                result = bearbeitenPosition(_belegPosition, artikel, palette, paletteApp,eingabetext);
            }
            else if (_belegPosList != null && _belegPosList.Count == 1)
            {
                result = bearbeitenPosition(_belegPosList[0], artikel, palette, paletteApp, eingabetext);
            }
            else if (_belegPosList != null)
            {
                result = bearbeitenPositionen(ref _belegPosList, artikel, palette, paletteApp, eingabetext);
            }
            #endregion

            return result;
        }

        /// <summary>
        /// Processes the positions of a palette one by one under a progress bar and drops every
        /// position that fails processing or the quantity check. The list is passed by ref so the
        /// caller keeps the pruned list. A null or empty list returns false.
        /// </summary>
        private bool bearbeitenPositionen(ref List<BelegPosition> belPosList, Artikel artikel, Palette palette, PaletteApplikator paletteApp, string eingabetext)
        {
            if (belPosList == null || belPosList.Count == 0)
                return false;

            bool posinit = false;
            int x = 0;
            
            // One step more than the number of positions; every element moves the bar exactly
            // once, whether it is kept or removed.
            Tools.Metr.Init("Bitte warten!", belPosList.Count + 1);
            Application.DoEvents();

            disablePanelBelegPosition();

            int startPoint = 0;
            // x only advances when a position is kept. After a RemoveAt the next element shifts
            // into index x and is handled in the next pass, so the loop ends once every remaining
            // element sits below x.
            while (belPosList.Count > x)
            {
                _istPositionAutoInitCancel = true;
                // Remembers the index of the element being handled, because x is already
                // incremented before the quantity check may remove it.
                startPoint = x;
                _aktuelleBelegPosition = belPosList[x];

                posinit = bearbeitenPosition(belPosList[x], artikel, palette, paletteApp, eingabetext);

                if (!posinit)
                {
                    belPosList.RemoveAt(x);
                    _aktuelleBelegPosition = null;                    
                    Tools.Metr.MoveBar();
                }
                else
                {
                    // Example: 3 positions, element 0 is processed and x becomes 1; the quantity
                    // check then fails, index 0 is removed and x is set back to 0, so the former
                    // element 1 is handled next.
                    x++;
                    showTab2BelegPos(_aktuelleBelegPosition);

                    //-- Validate Event von Menge auslösen
                    if (txtPosMenge.Enabled)
                    {
                        // The quantity field's Validating handler is called directly with a fresh
                        // CancelEventArgs; its Cancel value is not read here.
                        CancelEventArgs e = new CancelEventArgs();
                        txtPosMenge_Validating(txtPosMenge, e);                        
                    }
                    else
                    {
                        // When the quantity field is disabled the quantity is checked here
                        // instead. A failing position is removed from the list and also deleted
                        // from the document.
                        if (!ChekMenge2Position(_aktuelleBelegPosition.Menge))
                        {
                            belPosList.RemoveAt(startPoint);
                            x = startPoint;
                            _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                            _aktuelleBelegPosition = null;
                            Tools.Metr.MoveBar();
                            continue;                            
                        }
                    }                                        
                    //-- Position Anlegen Event                    
                    btnPosNeu_Click(null, null);

                    Tools.Metr.MoveBar();
                }
            }

            enablePanelBelegPosition();

            Tools.Metr.Close();
            Application.DoEvents();

            // The result depends on what is left in the list, not on the last pass. Example: 3
            // positions and only the last fails, so posinit is false after the loop but 2 remain
            // and the method returns true.
            if (belPosList.Count > 0)
                posinit = true;
            return posinit;
        }

        /// <summary>
        /// Makes belpos the current position and runs it through a fixed chain of steps. Most steps
        /// get _aktuelleBelegPosition, so when one step deletes the position and sets it to null,
        /// the following steps receive null. The return value shows whether a current position is
        /// still left at the end. _istBearbeitenPosition stays true while the chain runs.
        /// </summary>
        private bool bearbeitenPosition(BelegPosition belpos, Artikel artikel, Palette palette, PaletteApplikator paletteApp, string eingabetext)
        {
            if (belpos == null)
                return false;

            _istBearbeitenPosition = true;
            //-- Artikelrestlaufzeit
            initPositionArtikelChargeRestlaufzeit(belpos);

            // The palette is passed by ref; in article mode it may be swapped for an empty one,
            // which chekPaletteBestand and the other palette checks below then see.
            converPalettePosition2ArtikelPosition(belpos, ref palette);

            ausfuerenGetNeztPositionVorschlag(belpos);

            //-- Lager/Lagerplatz
            setPositionLager(belpos,artikel, palette, paletteApp);
                        
            // Must come before every step below, because they read the field rather than belpos;
            // the target reference is taken from the new current position.
            _aktuelleBelegPosition = belpos;
            _aktuelleBelegPositionSoll = _aktuelleBelegPosition.ReferenzBelegPositionSoll;

            #region Events
            //-- EAN VALIDATING Event auslösen (BelegAnzeige EAN Felder füllen)
            executeEvents(_aktuelleBelegPosition, "txtPosEAN_Validating", null);

            // The quantity proposal is written before the duplicate check, which may still delete
            // the position.
            mengenVorschlagAusFaBelegPosition(_aktuelleBelegPosition);

            chekDoppelteVE(_aktuelleBelegPosition);

            #endregion

            chekVerbotenelager(_aktuelleBelegPosition);

            //-- Bestand zum Ziellagerplatz anzeigen
            chekBestandAufZielLagerFuerPosition(_aktuelleBelegPosition, Enumerations.Bestandswirkung.Zugang);

            positionTauschen(_aktuelleBelegPosition);

            chekArtikelLagerfuehrung(_aktuelleBelegPosition);      

            chekSperrlager(_aktuelleBelegPosition);

            chekGeschperteLagerfuerPosition(_aktuelleBelegPosition);

            initArtikelResourceList2DirektProduktion(_aktuelleBelegPosition);
            chekArtikel2DirektProduktion();

            // This check gets the raw input text, not the position.
            chekArtikel2Sollbeleg(eingabetext);
            
            checkGesperrteSollPosition(_aktuelleBelegPosition);

            chekArtikel2FABeleg(_aktuelleBelegPosition);  
            
            chekVersandeinheit2Sollbeleg(_aktuelleBelegPosition);

            chekArtikel2FABelegPosition(_aktuelleBelegPosition);

            chekArtikel2FertigungAuftragPosition(_aktuelleBelegPosition);

            chekCharge2SollbelegPosition(_aktuelleBelegPosition);

            chekChargeMenge2Sollbeleg(_aktuelleBelegPosition, true);

            chekSeriennummer(_aktuelleBelegPosition);

            chekPaletteBestand(palette);

            chekPaletteInPPSResourceListe(palette);

            chekPaletteChargeRestlaufzeit(_aktuelleBelegPosition);

            chekPaletteZuUnverarbeitetenBelegen(_aktuelleBelegPosition);

            checkVeZuFertigungsauftragReservierung(_aktuelleBelegPosition);

            checkVeReservierung(_aktuelleBelegPosition);

            checkMaterialrueckmeldungWennMengeNichAenderbar();           

            //-- Seriennummern, Packmittel nach SollbelegPosition filtern
            if (_aktuelleBelegPosition != null)
                fillBelPosTab2SollBeleg(_aktuelleBelegPosition);

            setBelPosCillis(_aktuelleBelegPosition);

            //-- Artikelstamm Felder-Check
            pruefenFieldInArtikelStammBeiArtikelInit(_aktuelleBelegPosition);

            //-- Tabelle fuellen
            if (_fuellenBelPosTab)
                positionTabFuellen(_aktuelleBelegPosition);

            vorgeschlageneSollPositionEntschperren(_aktuelleBelegPosition);                       

            changeControlsFurPalettenFreigabe();

            changeControlsFuerOnlineKommissionierungMitZielbelegFortsetzen();

            changeControlsFuerOnlineKommissionierung();

            changeControlsFurOnlineProduktion();

            changeControlsFuerOnlineProduktionModusOhneRessourcenliste();

            changeControlsFuerDirektProduktion();

            openPaletteBestandAutomatisch(_aktuelleBelegPosition);

            //-- Vater Artikel-bestand anzeigen
            openVaterPalettebestandAutomatisch(_aktuelleBelegPosition);

            //-- Artikel-bestand anzeigen
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                openArtikelbestandAutomatisch2ArtikelPos(_aktuelleBelegPosition);
            }
            
            //-- Bestandsmeldung Artikel
            artikelLagerBestandVorschlagenInMengeFeld(belpos, artikel);
            
            decimal menge = new decimal(0);

            positionLagerBestandAnfordern(_aktuelleBelegPosition);
            // The stock check is called with a quantity of 0.
            positionLagerBestandPruefen(_aktuelleBelegPosition, new decimal(0), out menge);
            
            showPalettenVorgangsLagerPlatzauskunft(_aktuelleBelegPosition);

            //-- Position Schreiben (Ablage in DB)
            SaveGescanntePositionenWennMengeNichAenderbar(_aktuelleBelegPosition);
            
            PositionReferenzZuordnung();

            // The charge analysis runs only when the quantity cannot be entered in the field.
            if (!txtPosMenge.Enabled)
            {
                setArtikelAnalyse2ChargePosition(_aktuelleBelegPosition);
            }

            if (IsPalettenMode())
            {
                bearbeitenAktiveCharge(_aktuelleBelegPosition);

                bearbeitenChargenWareneinsatz(_aktuelleBelegPosition);

                bearbeitenSeriennummernWareneinsatz(_aktuelleBelegPosition);        
            }

            openColliFormAutomatisch();

            // Cleared once the whole chain has run.
            _istBearbeitenPosition = false;

            if (_aktuelleBelegPosition == null)
                return false;
            return true;
        }

        /// <summary>
        /// Runs only online, for a position with an article number, when the document type names a
        /// Grundlage. Its Wert is a SQL template filled with {0} as the mandant ID and {1} as the
        /// quoted article number. Example: mandant 1 and article "4711" give "1" and
        /// Tools.Str2Sql("4711"). If the query returns rows, a message is shown: the document
        /// type's text, or message 5123 with "{0}" replaced by "70". The method returns true on
        /// every path, so the message is its only effect.
        /// </summary>
        private bool pruefenFieldInArtikelStammBeiArtikelInit(BelegPosition pos)
        {
            if (!_konfigurator.Settings.Online)
                return true;

            if (pos == null)
                return true;
            if (pos.Artikelnummer == string.Empty)
                return true;
            
            if (pos == null)
                return true;
            if (_session == null)
                return true;
            if (_session.aktuellerBeleg == null)
                return true;
            if (_session.aktuellerBeleg.Belegart.PruefenFieldInArtikelStammBeiArtikelInit == 0)
                return true;

            int grundlage = _session.aktuellerBeleg.Belegart.PruefenFieldInArtikelStammBeiArtikelInit;
            Structurs.Grundlage gl1 = _tools.Grundlage(grundlage);
            if (!gl1.Exist)
                return true;

            Structurs.Grundlage gl = _tools.Grundlage(grundlage);
            string sql = gl.Wert;
            if (sql == string.Empty)
                return true;

            bool result = true;
            sql = string.Format(sql, _mandant.MandantID.ToString(), Tools.Str2Sql(pos.Artikelnummer));
            DataTable dataTable = _dbManager.GetDataTableFromPublisher(sql, "tbl");
            if (dataTable == null)
                return true;
            if (dataTable.Rows.Count == 0)
                return true;

            string schlichwort = _session.aktuellerBeleg.Belegart.PruefenFieldInArtikelStammBeiArtikelInitMeldung;
            if (schlichwort == string.Empty)
            {
                schlichwort = Messages.MeldungString(5123);
                schlichwort = schlichwort.Replace("{0}", "70");
            }

            MessageBox.Show(schlichwort,"belnetor MDE");

            return result;
        }

        /// <summary>
        /// The material feedback check runs only online, with a current position, when
        /// MengeAenderbarModus is 0.
        /// </summary>
        private bool checkMaterialrueckmeldungWennMengeNichAenderbar()
        {
            if (_aktuelleBelegPosition == null)
                return true;
            if (!_konfigurator.Settings.Online)
                return true;
            if (_session.aktuellerBeleg.Belegart.MengeAenderbarModus != 0)
                return true;

            bool result = checkMaterialrueckmeldungPruefen(_aktuelleBelegPosition);
            return result;
        }

        /// <summary>
        /// Looks up the newest type-6 feedback for the scanned palette (by NVE and document year)
        /// or for the article with its single charge. When the linked production order is not
        /// marked finished, the document type setting decides: 1 shows a message and deletes the
        /// position, 2 asks and deletes on No, any other non-zero value only shows a message.
        /// Returns false only when the position was deleted.
        /// </summary>
        private bool checkMaterialrueckmeldungPruefen(BelegPosition pos)
        {
            if (!_konfigurator.Settings.Online)
                return true;

            if (pos == null)
                return true;
            if (_session == null)
                return true;
            if (_session.aktuellerBeleg == null)
                return true;
            if (_session.aktuellerBeleg.Belegart.MaterialrueckmeldungPruefen == 0)
                return true;
            // Article positions need exactly one charge; with none or several the check is
            // skipped.
            if (pos.Typ != Enumerations.PositionTyp.Palette)
            {
                if (pos.ChargenListe.Count == 0)
                    return true;
                if (pos.ChargenListe.Count > 1)
                    return true;
            }
            
            string  stmt = string.Empty;
            if (pos.Typ == Enumerations.PositionTyp.Palette)
            {
                // The year comes from the first palette entry of the first reference, or 0 when
                // there is none. The first reference itself must exist for palette positions.
                short btj=0;
                if (pos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Count > 0)
                    btj=pos.BelPosReferenzListe[0].BelPosReferenzPalettenList[0].BelegJahr;                
                
                stmt = "select Top 1 KHKPpsRueckmeldungen.BelID,  KHKPpsFaBelege.IstBeendet " +
                       "from KHKPpsRueckmeldungen inner join abaPpsPaletten on (KHKPpsRueckmeldungen.RueckmeldungID = abaPpsPaletten.RueckmeldungID and KHKPpsRueckmeldungen.Mandant = abaPpsPaletten.Mandant) " +
                       "inner join KHKPpsFaBelege on (KHKPpsFaBelege.BelID = KHKPpsRueckmeldungen.BelID and KHKPpsFaBelege.Mandant = KHKPpsRueckmeldungen.Mandant) " +
                       "where  KHKPpsRueckmeldungen.Typ = 6 and abaPpsPaletten.Versandeinheit = " + pos.NVE.ToString() + " and abaPpsPaletten.Belegjahr = " + btj.ToString() +
                       " order by KHKPpsRueckmeldungen.RueckmeldungID desc";
                
            }
            else
            {
                string charge = pos.ChargenListe[0].Charge;
                stmt = "select Top 1 KHKPpsFaBelege.BelID, IstBeendet, KHKPpsRueckmeldungen.Artikelnummer from KHKPpsFaBelege inner join KHKPpsRueckmeldungen on (KHKPpsFaBelege.BelID = KHKPpsRueckmeldungen.BelID and KHKPpsFaBelege.Mandant = KHKPpsRueckmeldungen.Mandant) " +
                        "inner join KHKPpsRueckmeldungenChargen on (KHKPpsRueckmeldungen.RueckmeldungID = KHKPpsRueckmeldungenChargen.RueckmeldungID and KHKPpsRueckmeldungen.Mandant = KHKPpsRueckmeldungenChargen.Mandant) " +
                        "where KHKPpsRueckmeldungen.Typ = 6 and KHKPpsRueckmeldungen.Artikelnummer = " + Tools.Str2Sql(pos.Artikelnummer) + " and KHKPpsRueckmeldungenChargen.Charge = " + Tools.Str2Sql(charge) +
                        " order by KHKPpsRueckmeldungen.RueckmeldungID desc";
            }

            Cursor.Current = Cursors.WaitCursor;
            DataTable result = _dbManager.GetDataTableFromPublisher(stmt, "KHKPpsFaBelege");
            Cursor.Current = Cursors.Default;
            
            short beendet = 0;
            int belid = 0;

            if (result == null)
                return true;
            if (result.Rows.Count == 0)
                return true;

            // NULL columns are read as 0. An IstBeendet value of -1 ends the check with true; any
            // other value goes on to the reaction below.
            beendet = result.Rows[0].IsNull("IstBeendet") ? (Int16)0 : (short)result.Rows[0]["IstBeendet"];
            belid = result.Rows[0].IsNull("BelID") ? 0 : (int)result.Rows[0]["BelID"];

            if (beendet == -1)
                return true;

            bool löschen = false;
            if (_session.aktuellerBeleg.Belegart.MaterialrueckmeldungPruefen == 1)
            {
                löschen = true;
                Messages.ZeigeMeldung(5305, new string[] { belid.ToString(), pos.Artikelnummer });
            }
            else if (_session.aktuellerBeleg.Belegart.MaterialrueckmeldungPruefen == 2)
            {
                DialogResult dr = Messages.ZeigeMeldung(5306, new string[] { belid.ToString(), pos.Artikelnummer });
                if (dr == DialogResult.No)
                    löschen = true;
            }
            else
            {
                Messages.ZeigeMeldung(5307, new string[] { belid.ToString(), pos.Artikelnummer });
            }

            bool r = true;
            if (löschen)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
                pos = null;
                r = false;
            }
            return r;
        }

        /// <summary>
        /// Online only, when the document type asks for it and the document has a production order
        /// ID. The order position quantity is requested through ref parameters; a non-zero quantity
        /// is rounded to the position's decimal places and, with its base quantity, written to the
        /// position and to its first reference.
        /// </summary>
        private void mengenVorschlagAusFaBelegPosition(BelegPosition pos)
        {
            if (pos == null)
                return;
            if (_session == null)
                return;
            if (_session.aktuellerBeleg == null)
                return;

            if (!_session.aktuellerBeleg.Belegart.MengenvorschlagAusFaBelegPosition)
                return;
            if (_session.aktuellerBeleg.FaBelID == 0)
                return;

            if (!_konfigurator.Settings.Online)
                return;

            int belid = _session.aktuellerBeleg.FaBelID;
            string artnr = pos.Artikelnummer;
            int avid = pos.AuspraegungID;
            decimal menge = 0;
            Cursor.Current = Cursors.WaitCursor;
            _session.aktuellerBeleg.FertigungsauftragPositionAnfordern(ref belid, ref artnr, ref avid, ref menge);
            Cursor.Current = Cursors.Default;
            if (menge != 0)
            {
                // decimal.Round rounds half to even: with 2 decimals 12.3456 becomes 12.35, but
                // 2.345 becomes 2.34.
                menge = decimal.Round(menge, pos.MengeNKS);
                decimal mb = pos.GetBasisMenge(menge);
                pos.Menge = menge;
                pos.MengeBasis = mb;

                BelegPositionReferenz pr = pos.BelPosReferenzListe[0];
                pr.Menge = pos.Menge;
                pr.MengeBasis = pos.MengeBasis;
            }
        }

        /// <summary>
        /// Skipped when several palettes per document are allowed or the position is an article
        /// position. An NVE found twice in the document shows message 5014 and deletes the current
        /// position.
        /// </summary>
        private void chekDoppelteVE(BelegPosition pos)
        {
            if (pos == null)
                return;
            if (_session == null)
                return;
            if (_session.aktuellerBeleg == null)
                return;

            if (_session.aktuellerBeleg.Belegart.MehrfachePalettenInBelegZulaessig)
                return;
            if (pos.Typ == Enumerations.PositionTyp.Artikel)
                return;
            

            if (_session.aktuellerBeleg.IstNVEDoppelt(pos.NVE))
            {
                Messages.ZeigeMeldung(5014, pos.NVE.ToString());
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }

        }
        /// <summary>
        /// For target-based documents only. Computes the document's total base quantity for the
        /// article and variant with the entered quantity in place of the position's current one,
        /// and compares it with the target maximum. Example: total 10 includes this position's 4,
        /// new entry 6 gives 10 - 4 + 6 = 12; with a maximum of 11, mode 1 shows a message and
        /// deletes, mode 2 asks and deletes on No.
        /// </summary>
        private void pruefungSollToleranzPositionMax(BelegPosition pos, decimal istMenge)
        {
            if (pos == null)
                return;
            if (_session == null)
                return;
            if (_session.aktuellerBeleg == null)
                return;

            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
                return;
            if (pos.ReferenzBelegPositionSoll == null)
                return;
            if (_session.aktuellerBeleg.Belegart.ToleranzPruefung == 0)
                return;

            decimal istmenge = pos.GetBasisMenge(istMenge);
            decimal gesistmenge = _session.aktuellerBeleg.GetMengeBasis2Artikel(pos.Artikelnummer, pos.AuspraegungID);
            // A position without a base quantity yet adds the entry to the total; an entry of 0
            // leaves the total unchanged.
            if (pos.MengeBasis == 0 && istmenge != 0)
                gesistmenge = gesistmenge + istmenge;
            else if (pos.MengeBasis != 0 && istmenge != 0)
                gesistmenge = gesistmenge - pos.MengeBasis + istmenge;

            if (gesistmenge <= 0)
                return;

            bool löschen = false;

            string artnr;

            decimal maxmenge = _session.Sollbeleg.GetMengeBasisMax2Artikel(pos.Artikelnummer, pos.AuspraegungID);
            if (maxmenge <= 0)
                return;

            if (gesistmenge <= maxmenge)
                return;
            artnr = pos.Artikelnummer;
            // A variant is shown in the message as "article:variant", for example "4711:3".
            if (pos.AuspraegungID > 0)
                artnr = pos.Artikelnummer + ":" + pos.AuspraegungID.ToString();

            if (_session.aktuellerBeleg.Belegart.ToleranzPruefung == 1)
            {
                löschen = true;
                Messages.ZeigeMeldung(5342, new string[] { artnr, gesistmenge.ToString("G0"), maxmenge.ToString("G0") });
            }
            else if (_session.aktuellerBeleg.Belegart.ToleranzPruefung == 2)
            {
                DialogResult dr = Messages.ZeigeMeldung(5343, new string[] { artnr, gesistmenge.ToString("G0"), maxmenge.ToString("G0") });
                if (dr == DialogResult.No)
                    löschen = true;
            }

            if (löschen)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
                pos = null;
            }
        }
        /// <summary>
        /// Checks every position in the document and stops at the first one below its minimum,
        /// returning false in that case.
        /// </summary>
        private bool pruefungSollToleranzPositionenMin()
        {
            bool result = true;

            for (int i = 0;i < _session.aktuellerBeleg.BelPosList.Count;i++)
            {
                BelegPosition pos = _session.aktuellerBeleg.BelPosList[i];
                result = pruefungSollToleranzPositionMin(pos);
                if (!result)
                    break;
            }
            return result;
        }
        /// <summary>
        /// Returns false when the document's total for the article and variant is below the target
        /// minimum and the tolerance mode rejects it. Example: minimum 5 and total 3; mode 1 shows
        /// a message and returns false, mode 2 asks and returns false on No, any other non-zero
        /// mode returns true.
        /// </summary>
        private bool pruefungSollToleranzPositionMin(BelegPosition pos)
        {
            if (pos == null)
                return true;
            if (_session == null)
                return true;
            if (_session.aktuellerBeleg == null)
                return true;

            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
                return true;
            if (pos.ReferenzBelegPositionSoll == null)
                return true;
            if (_session.aktuellerBeleg.Belegart.ToleranzPruefung == 0)
                return true;

            decimal minmenge = _session.Sollbeleg.GetMengeBasisMin2Artikel(pos.Artikelnummer, pos.AuspraegungID);
            if (minmenge <= 0)
                return true;

            decimal gesistmenge = _session.aktuellerBeleg.GetMengeBasis2Artikel(pos.Artikelnummer, pos.AuspraegungID);
            if (gesistmenge >= minmenge)
                return true;

            bool r = true;

            string artnr;

            artnr = pos.Artikelnummer;
            if (pos.AuspraegungID > 0)
                artnr = pos.Artikelnummer + ":" + pos.AuspraegungID.ToString();

            if (_session.aktuellerBeleg.Belegart.ToleranzPruefung == 1)
            {
                Messages.ZeigeMeldung(5344, new string[] { artnr, gesistmenge.ToString("G0"), minmenge.ToString("G0") });
                r = false;
            }
            else if (_session.aktuellerBeleg.Belegart.ToleranzPruefung == 2)
            {
                DialogResult dr = Messages.ZeigeMeldung(5341, new string[] { artnr, gesistmenge.ToString("G0"), minmenge.ToString("G0") });
                if (dr == DialogResult.No)
                    r = false;
            }
            return r;
        }
        /// <summary>
        /// Opens the reference assignment dialog only for a current position with an unassigned
        /// target reference, a PosType other than 1001 and 1002, and at least one charge when the
        /// article needs charges. After OK it moves to the last position.
        /// </summary>
        private void PositionReferenzZuordnung()
        {
            if (!_session.aktuellerBeleg.Belegart.MitPositionReferenzZuordnung)
                return;
            if (_aktuelleBelegPosition == null)
                return;
            if (_aktuelleBelegPosition.ReferenzBelegPositionSoll == null)
                return;
            if (_aktuelleBelegPosition.IstSollReferenzZuordnet)
                return;
            if (_aktuelleBelegPosition.PosType == 1001)
                return;
            if (_aktuelleBelegPosition.PosType == 1002)
                return;
            if (_aktuelleBelegPosition.Artikel.Chargenpflicht != 0)
            {
                if (_aktuelleBelegPosition.ChargenListe.Count == 0)
                    return;
            }

            PositionReferenzZuordnung fPositionReferenzZuordnung = new PositionReferenzZuordnung(_session, _aktuelleBelegPosition);
            fPositionReferenzZuordnung.Init();
            if (fPositionReferenzZuordnung.DialogResult != DialogResult.OK)
                return;
            positionMoveLast();
        }
        /// <summary>
        /// Online saving at scan time: when the quantity field is disabled the position is saved
        /// whatever the mode, otherwise only when MengeAenderbarModus is 0. The document type can
        /// switch saving off completely.
        /// </summary>
        private void SaveGescanntePositionenWennMengeNichAenderbar(BelegPosition pos)
        {            
            if (!_konfigurator.Settings.Online)
                return;
            if (_aktuelleBelegPosition == null)
                return;
            if (_session.aktuellerBeleg.Belegart.GescanntePositionenIgnorieren)
                return;
            if (!txtPosMenge.Enabled)
            {
                _session.aktuellerBeleg.SaveGescanntePositionen(pos);                    
                return;
            }    
            if (_session.aktuellerBeleg.Belegart.MengeAenderbarModus != 0)
                return;
            _session.aktuellerBeleg.SaveGescanntePositionen(pos);                    
        }
        /// <summary>
        /// Counterpart of the method above that saves only when MengeAenderbarModus is non-zero,
        /// without looking at the quantity field.
        /// </summary>
        private void SaveGescanntePositionenWennMengeAenderbar(BelegPosition pos)
        {            
            if (!_konfigurator.Settings.Online)
                return;
            if (_aktuelleBelegPosition == null)
                return;
            if (_session.aktuellerBeleg.Belegart.GescanntePositionenIgnorieren)
                return;
            if (_session.aktuellerBeleg.Belegart.MengeAenderbarModus == 0)
                return;
            _session.aktuellerBeleg.SaveGescanntePositionen(pos);                    
        }
        /// <summary>
        /// A non-zero RestlaufzeitPruefen setting attaches a shelf-life object to the article. It
        /// is read for the recipient's group and account when an initialised recipient exists,
        /// otherwise with "*" for both.
        /// </summary>
        private void initPositionArtikelChargeRestlaufzeit(BelegPosition belPos)
        {
            if (belPos == null)
                return;
            if (_session.aktuellerBeleg.Belegart.RestlaufzeitPruefen == 0)
                return;
            if (_session.aktuellerBeleg.MdeEmpfaenger != null && _session.aktuellerBeleg.MdeEmpfaenger.IsInitialize)
            {
                belPos.Artikel.ArtikelRestlaufzeit = new ArtikelRestlaufzeit(_dbManager, _mandantId, _session.aktuellerBeleg.Belegart.RestlaufzeitPruefen);
                belPos.Artikel.ArtikelRestlaufzeit.Read(belPos.Artikel.Artikelnummer, _session.aktuellerBeleg.MdeEmpfaenger.Gruppe, _session.aktuellerBeleg.MdeEmpfaenger.Kto);
            }
            else
            {
                belPos.Artikel.ArtikelRestlaufzeit = new ArtikelRestlaufzeit(_dbManager, _mandantId, _session.aktuellerBeleg.Belegart.RestlaufzeitPruefen);
                belPos.Artikel.ArtikelRestlaufzeit.Read(belPos.Artikel.Artikelnummer, "*", "*");                
            }
        }
        /// <summary>
        /// Outside palette mode, when the article search covers NVE numbers in the local database,
        /// removes all palette data from the position. It gets a new empty palette (as does the
        /// caller's variable), NVE 0, article type, and an emptied palette list on its first
        /// reference, so an NVE scan in article mode is handled as a plain article position.
        /// </summary>
        private void converPalettePosition2ArtikelPosition(BelegPosition pos, ref Palette palette)
        {
            if (_IstPalettenmode)
                return;
            if (!_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer)
                return;
            pos.Palette = new Palette(_mandant, _dbManager, _tools,_session);
            palette = new Palette(_mandant, _dbManager, _tools, _session);
            pos.NVE = 0;
            pos.Typ = Enumerations.PositionTyp.Artikel;
            if (pos.BelPosReferenzListe.Count > 0)
            {
                if (pos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Count > 0)
                    pos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Clear();
            }
        }
        #endregion

    }
}
