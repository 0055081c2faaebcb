/*
 * Starts a new document (Beleg) in the session and takes it through a long chain of checks and
 * dialogs before it is either opened for entering positions or saved at once. erzeuge_Beleg is the
 * driver. Its gates read the document type (Belegart) and shared state such as
 * _session.aktuellerBeleg, _session.Sollbeleg, _konfigurator.Settings.Online and _autoSync. Most
 * gates that fail clear or remove the current document and return to the main screen.
 * getPPSFaBelegKopf checks a production order. initLadungstraeger2Kommisionirung asks for a load
 * carrier. The two initPositionOnlineKommisionirung helpers complete a position with a carrier or
 * a target location, and on cancel they delete it and return null.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Xml.Serialization;
using Microsoft.Win32;
using Ionic.Zlib;
using belnetor.MDE.Shared;
using System.Web.Services.Protocols;
using System.ServiceModel;
using Newtonsoft.Json;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Summary description for frmMain.
    /// </summary>
    public partial class frmMain : Form
    {
        #region private void erzeuge_Beleg()
        /// <summary>
        /// Gates run in a fixed order, and each one can end the flow. Later gates read values set
        /// by earlier ones, such as FaBelID, the recipient and the Sollbeleg, so reordering them
        /// changes which checks see which data. In multi-document mode the method calls itself
        /// again after a successful save, to start the next document.
        /// </summary>
        private void erzeuge_Beleg()
        {
            // Resets the auto-init cancel flag for the new document, then lets pending window
            // messages run before the slow work begins.
            _istPositionAutoInitCancel = false;
            Application.DoEvents();

            _fuellenBelPosTab = true;
            chekFailBelege();

            entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege();

            // Holds the previous document's recipient and last storage location. NeuerBeleg below
            // replaces aktuellerBeleg, so these must be read before that call.
            string sEmpfaenger         = string.Empty;
            int    iLetzteLagerPlatzID = 0;
            string sLetzteLagerKennung = string.Empty;
            string sLetzteLagerPlatzBezeichnung = string.Empty;

            if (_session.aktuellerBeleg != null)
            {
                // These values are carried over only when the previous document's type has a
                // non-zero MultiBelegModus. Example: a previous document with recipient "K1" and
                // LetzteLagerPlatzID 12 gives the new document "K1" and 12.
                if (_session.aktuellerBeleg.Belegart.MultiBelegModus != (short)0)
                {
                    sEmpfaenger         = _session.aktuellerBeleg.Empfaenger;
                    iLetzteLagerPlatzID = _session.aktuellerBeleg.LetzteLagerPlatzID;
                    sLetzteLagerKennung = _session.aktuellerBeleg.LetzteLagerKennung;
                    sLetzteLagerPlatzBezeichnung = _session.aktuellerBeleg.LetzteLagerPlatzBezeichnung;
                }
            }

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            _session.NeuerBeleg(0, string.Empty, _mdeGeraet); 

            _aktuelleBelegPositionSoll = null;

            // The stored values are restored only when a recipient was captured. An empty
            // recipient leaves the new document with its own defaults.
            if (!string.IsNullOrEmpty(sEmpfaenger))
            {
                _session.aktuellerBeleg.Empfaenger         = sEmpfaenger;
                _session.aktuellerBeleg.LetzteLagerPlatzID = iLetzteLagerPlatzID;
                _session.aktuellerBeleg.LetzteLagerKennung = sLetzteLagerKennung;
                _session.aktuellerBeleg.LetzteLagerPlatzBezeichnung = sLetzteLagerPlatzBezeichnung;
            }

            // If NeuerBeleg produced no current document, nothing further can be set up.
            if (_session.aktuellerBeleg == null)
            {
                Cursor.Current = Cursors.Default;
                zeige_Hauptbildschirm();
                return;
            }

            // Activity logging uses the configurator and the IP and port given by the new
            // document's type.
            ActivityLog.SetKonfigurator(_konfigurator);
            ActivityLog.SetIP(_session.aktuellerBeleg.Belegart.ActivityLogIpUndPort);

            if (_session.aktuellerBeleg != null)
            {
                Messages.SetAktuelleBelegart(_session.aktuellerBeleg.Belegart.Kennzeichen);
            }

            // Pallet-release types switch the configurator to online. The online checks further
            // down (target document lock, parked documents, ScanModus 1) then see this value.
            if (_session.aktuellerBeleg.Belegart.IstPalettenFreigabe)
            {
                _konfigurator.Settings.Online = true;
            }

            // Time-capture types only open the PPS time capture form. The document is then
            // discarded, so none of the later steps run for them.
            if (_session.aktuellerBeleg.Belegart.ZeitErfassungModus != (short)0)
            {
                PPSZeitErfassung fertigungsauftragPositionZeitErmittlung = new PPSZeitErfassung(_mandant, _benutzer, _dbManager, _session);

                Cursor.Current = Cursors.Default;
                fertigungsauftragPositionZeitErmittlung.OpenPPSZeiterfassungForm();

                _session.aktuellerBeleg = null;

                Cursor.Current = Cursors.Default;
                zeige_Hauptbildschirm();
                return;
            }

            // The replication flag is cleared before the controls are switched to document mode.
            _konfigurator.IstDatenWurdeRepliziert = false;
            changeControlsFurBeleg();
            Cursor.Current = Cursors.Default;

            //tragerbelegbezogene einstellungen laden 
            if(!setTRByBelegInit())
            {
                // If the carrier settings fail to load, the main screen is shown and the flow
                // ends here.
                zeige_Hauptbildschirm();
                return;
            }

            setLPFromTransporteinheit();
            setArbeitsplatz2ActiveCharge();

            // Target-document (Soll) types with no Sollbeleg chosen yet are handled here. Offline,
            // with SollbelegSperrModus 1, they are rejected. Otherwise the DB-to-Soll sync flag is
            // set and a selection form opens.
            if (_session.aktuellerBeleg != null && _session.Sollbeleg == null)
            {
                if (_session.aktuellerBeleg.Belegart.IstSollBeleg && !_konfigurator.Settings.Online && _session.aktuellerBeleg.Belegart.SollbelegSperrModus == (short)1)
                {
                    _session.aktuellerBeleg.IstDB2SollBelegSinchrinisieren = false;
                    Messages.ZeigeMeldung(5160);
                    _session.aktuellerBeleg = null;
                    zeige_Hauptbildschirm();
                    return;

                }
                else
                {
                    _session.aktuellerBeleg.IstDB2SollBelegSinchrinisieren = true;
                    // ScanModus 0 and 1 both use the live selection form. Any other ScanModus on a
                    // target type uses the plain selection form. Example: ScanModus 2 opens
                    // loadAuswahlSollBelegForm.
                    if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.ScanModus == (short)0)
                    {
                        loadAuswahlSollBelegLiveForm();
                    }
                    else if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.ScanModus == (short)1)
                    {
                        loadAuswahlSollBelegLiveForm();
                    }
                    else if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                    {
                        loadAuswahlSollBelegForm();
                    }
                }
            }
            else if (_session.aktuellerBeleg != null && _session.Sollbeleg != null)
            {
               // When a Sollbeleg is already present, its values are copied into the current
               // document instead of opening a selection form.
               _session.CopyValues();
            }

            // Re-checked after the selection forms. From here on, a null current document means
            // the flow stops.
            if (_session.aktuellerBeleg == null)
            {
                Cursor.Current = Cursors.Default;
                zeige_Hauptbildschirm();
                return;
            }

            // A target type that still has no Sollbeleg after selection cannot continue, so the
            // document is dropped.
            if (_session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.IstSollBeleg && _session.Sollbeleg == null)
            {
                _session.aktuellerBeleg = null;
                Cursor.Current = Cursors.Default;
                zeige_Hauptbildschirm();
                return;
            }

            //geparkten beleg abfragen
            if (_konfigurator.Settings.Online && !_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                // Parked documents are looked up only when online and only for non-target types.
                // The previous cursor is kept and restored around the query.
                Cursor oCursor = Cursor.Current;
                Cursor.Current = Cursors.WaitCursor;
                bool vorhandeneGeparketeBelege = _session.aktuellerBeleg.IstGeparkteBelegExistiert();
                Cursor.Current = oCursor;

                // If parked documents exist, the selection form opens so the user can pick one.
                if (vorhandeneGeparketeBelege)
                {
                    loadAuswahlBelegeForm();
                }
            }

            if (_session.aktuellerBeleg == null)
            {
                Cursor.Current = Cursors.Default;
                zeige_Hauptbildschirm();
                return;
            }

            // Batch and cremation defaults are applied here. The null check after them ends the
            // flow if the current document is gone.
            setChargeWareneinsatz();

            setKremation();

            if (_session.aktuellerBeleg == null)
            {
                Cursor.Current = Cursors.Default;
                zeige_Hauptbildschirm();
                return;
            }

            // Types that change master data need _autoSync. Without it the document is dropped and
            // message 5160 is shown.
            if (_session.aktuellerBeleg.Belegart.StammdatenAendern == (short)1 && !_autoSync)
            {
                _session.aktuellerBeleg = null;
                Messages.ZeigeMeldung(5160);
                zeige_Hauptbildschirm();
                return;
            }

            // Lets the UI repaint before the recipient step.
            Application.DoEvents();

            // When a recipient is needed and SetEmpfaenger fails, the document is discarded.
            if (mitEmpfaenger())
            {
                if (!_session.aktuellerBeleg.SetEmpfaenger())
                {
                    _session.aktuellerBeleg = null;
                    Cursor.Current = Cursors.Default;
                    zeige_Hauptbildschirm();
                    return;
                }
            }

            #region  MemoDialog vom Belegart

            // The memo dialog opens only when MitDialogBelegMemo equals 1.
            if (_session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.MitDialogBelegMemo == 1)
            {
                _session.aktuellerBeleg.OpenMemoDialog();
            }
            #endregion

            #region Empfänger

            // A non-empty recipient code loads the full recipient record into MdeEmpfaenger.
            if(_session.aktuellerBeleg != null && _session.aktuellerBeleg.Empfaenger != string.Empty)
            {
                _session.aktuellerBeleg.MdeEmpfaenger = new Empfaenger(_dbManager, _mandantId);
                _session.aktuellerBeleg.MdeEmpfaenger.Read(_session.aktuellerBeleg.Empfaenger);
            }
            #endregion

            #region PPS FaBel & Position

            // With query mode -1, the production order ID is asked for only on PPS, non-target
            // types that have a recipient. A failed query discards the document.
            if (_session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.IstPPS && !_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.FertigungsauftragIDAbfrageModus == -1 && !_session.aktuellerBeleg.Belegart.IstOhneEmpfaenger)
            {
                if (!_session.aktuellerBeleg.SetFertigungsauftragID())
                {
                    _session.aktuellerBeleg = null;
                    Cursor.Current = Cursors.Default;
                    zeige_Hauptbildschirm();
                    return;
                }
            }

            // With query mode 1, the production order ID is asked for on any non-target type,
            // whether PPS or not.
            if (_session.aktuellerBeleg != null && !_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.FertigungsauftragIDAbfrageModus == (short)1)
            {
                if (!_session.aktuellerBeleg.SetFertigungsauftragID())
                {
                    _session.aktuellerBeleg = null;
                    Cursor.Current = Cursors.Default;
                    zeige_Hauptbildschirm();
                    return;
                }
            }
            
            #region LiveFAPrüfen(PPSFertigmeldung)

            // The live production order check runs only when an order ID is set. It needs
            // _autoSync, and without it message 5160 is shown.
            if (_session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.IstFertigungsauftragIDPruefen && _session.aktuellerBeleg.FaBelID != 0)
            {
                if (!_autoSync)
                {
                    Messages.ZeigeMeldung(5160);
                    _session.aktuellerBeleg = null;
                    zeige_Hauptbildschirm();
                    return;
                }

                int faBelID = _session.aktuellerBeleg.FaBelID;
                string matchcode = string.Empty;
                string artikelnummer = string.Empty;
                int auspraegungID = 0;
                decimal sollmenge = 0;
                decimal istmenge = 0;
                // Keeps the entered order ID, because the lookup may overwrite faBelID with 0 when
                // the order is not found. Example: 4711 is entered, the lookup returns 0, and
                // message 5227 shows 4711.
                int faBelIDLB = faBelID;
                int platzId = 0;

                bool getPPSFaBelegKopf_ = getPPSFaBelegKopf(ref faBelID, ref matchcode, ref artikelnummer, ref auspraegungID, ref sollmenge, ref istmenge,ref platzId);

                // A false result means no sync or no data table. In both cases the document is
                // dropped.
                if (!getPPSFaBelegKopf_)
                {
                    Messages.ZeigeMeldung(5160);
                    _session.aktuellerBeleg = null;
                    zeige_Hauptbildschirm();
                    return;
                }
                else
                {
                    if (getPPSFaBelegKopf_ && faBelID == (int)0)
                    {
                        Messages.ZeigeMeldung(5227, faBelIDLB.ToString());
                        _session.aktuellerBeleg = null;
                        zeige_Hauptbildschirm();
                        return;
                    }
                }
            }

            #endregion

            #endregion PPS FaBel & Position

            #region unverabeitete Belege

            // When the type asks for it, open documents for the same production order are checked.
            // On failure the document is removed through the session, not just set to null.
            if (_session.aktuellerBeleg != null &&_session.aktuellerBeleg.Belegart.FAZuUnverarbeitetenBelegenPruefen != (short)0)
            {
                bool chekFAZuUnverarbeitetenBelegen_ = chekFAZuUnverarbeitetenBelegen(_session.aktuellerBeleg);

                if (!chekFAZuUnverarbeitetenBelegen_)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    _session.EntferneAktuellerBeleg();
                    Cursor.Current = Cursors.Default;
                    zeige_Hauptbildschirm();
                    return;
                }
            }
            #endregion

            #region autom initp fa position
            // Positions are created automatically from the production order on non-target types
            // with IstPositionAutoInit and a set order ID. The same header lookup as above runs
            // first.
            if (_session.aktuellerBeleg != null && !_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.FaBelID != 0 && _session.aktuellerBeleg.Belegart.IstPositionAutoInit)
            {
                int faBelID = _session.aktuellerBeleg.FaBelID;
                string matchcode = string.Empty;
                string artikelnummer = string.Empty;
                int auspraegungID = 0;
                decimal sollmenge = 0;
                decimal istmenge = 0;
                int faBelIDLB = faBelID;
                int platzId = 0;

                bool getPPSFaBelegKopf_ = getPPSFaBelegKopf(ref faBelID, ref matchcode, ref artikelnummer, ref auspraegungID, ref sollmenge, ref istmenge,ref platzId);

                if (!getPPSFaBelegKopf_)
                {
                    Messages.ZeigeMeldung(5160);
                    _session.aktuellerBeleg = null;
                    zeige_Hauptbildschirm();
                    return;
                }
                else
                {
                    if (getPPSFaBelegKopf_ && faBelID == (int)0)
                    {
                        Messages.ZeigeMeldung(5227, faBelIDLB.ToString());
                        _session.aktuellerBeleg = null;
                        zeige_Hauptbildschirm();
                        return;
                    }
                    // A non-zero default target location on the type replaces the location from
                    // the order. Example: the lookup gives platzId 7 and the default is 15, so 15
                    // is passed on.
                    if (_session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID != 0)
                    {
                        platzId = _session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID;
                    }

                }
                positionAutoInitNachFaBelegScannen(faBelID, artikelnummer, auspraegungID, platzId);
            }
            #endregion

            #region LE2KommiAuftrag

            // Picking types with a carrier query mode ask for a load carrier. Only a cancel of
            // that dialog ends the flow.
            if (_session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.IstKommissionierung && _session.aktuellerBeleg.Belegart.LadungstraegerAbfrageModus != 0)
            {
                bool initLadungstraeger2KommisionirungSucc = initLadungstraeger2Kommisionirung();

                if (!initLadungstraeger2KommisionirungSucc)
                {
                    _session.aktuellerBeleg = null;
                    Cursor.Current = Cursors.Default;
                    zeige_Hauptbildschirm();
                    return;
                }
            }

            #endregion

            // Seriennummern für WE prüfen
            setSeriennummernWareneinsatz();

            //tabBelegPosition with intern data...
            if (_session != null && _session.aktuellerBeleg != null)
            {
                // The position tab is first shown with no position. The block below may then
                // select the last existing one.
                Cursor.Current = Cursors.WaitCursor;
                Application.DoEvents();
                showTab2BelegPos(null);
                Cursor.Current = Cursors.Default;

            }
            else
            { 
                zeige_Hauptbildschirm();
                return;
            }

            // When positions already exist and online picking is off, the last one becomes current
            // and the quantity field is focused. Example: 3 positions selects index 2 and sets the
            // counter to "3/3".
            if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.BelPosList.Count > 0  && _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (short)0)
            {
                int     iiLast        = _session.aktuellerBeleg.BelPosList.Count;
                BelegPosition letztePosition  = _session.aktuellerBeleg.BelPosList[iiLast - 1];
                _aktuelleBelegPosition = letztePosition;

                _aktuelleBelegPositionSoll = letztePosition.ReferenzBelegPositionSoll;
                
                showTab2BelegPos(letztePosition);

                this.txtPosMenge.Focus();
                this.txtPosMenge.SelectAll();
                this.lblPosBelegPosMege.Text = iiLast.ToString() + "/" + iiLast.ToString();
              
            }
            else if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.BelPosList.Count > 0 && _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus != (short)0)
            {
                // With online picking on, the last position is reopened only if its quantity is
                // still 0. It is filled through positionTabFuellen instead of showTab2BelegPos.
                int iiLast                    = _session.aktuellerBeleg.BelPosList.Count;
                BelegPosition letztePosition  = _session.aktuellerBeleg.BelPosList[iiLast - 1];

                if (letztePosition.Menge == 0)
                {
                    _aktuelleBelegPosition     = letztePosition;
                    _aktuelleBelegPositionSoll = _aktuelleBelegPosition.ReferenzBelegPositionSoll;

                    positionTabFuellen(letztePosition);

                    this.txtPosMenge.Focus();
                    this.txtPosMenge.SelectAll();
                    this.lblPosBelegPosMege.Text = iiLast.ToString() + "/" + iiLast.ToString();    
                }
            }

            // The timer interval and the enabled state of the position panel are set before the
            // type-specific branches below.
            setTimerInterval2Position();
            enablePanelBelegPosition();

            // For shipping (VK) with a Sollbeleg, the pallet form takes over. OK saves the
            // document, using the release flag it returns. Cancel removes the document.
            if (_session != null && _session.aktuellerBeleg != null && _session.Sollbeleg != null && _session.aktuellerBeleg.Belegart.IstVersandVK == true)
            { 
                disablePanelBelegPosition();
                Application.DoEvents();
                bool   freigabenachher = false;
                bool   succ            = _session.Sollbeleg.OpenSollPalettenForm(out freigabenachher);

                // The main form is made visible again once the pallet form has closed.
                this.Visible = true;

                if (succ)
                {
                    // Abschluss...
                    speichernBeleg(freigabenachher, false);
                    return;
                }
                else
                {
                    // Abbrechen...
                    Cursor.Current = Cursors.WaitCursor;
                    _session.EntferneAktuellerBeleg();
                    Cursor.Current = Cursors.Default;

                    zeige_Hauptbildschirm();
                    return;
                }
            }
            else if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.IstZaehlerstand)
            {
                // Meter-reading types run their own form, then go back to the main screen without
                // saving here.
                Zaehlerstand iLeseFormular = new Zaehlerstand(_dbManager, _mandant, _tools, _session.aktuellerBeleg);
                iLeseFormular.Init();
                zeige_Hauptbildschirm();
                return;
            }
            else if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.PpsLagerplatzFestlegen == -1)
            {
                // With PpsLagerplatzFestlegen -1, the origin-material form runs. OK saves the
                // document. In multi-document mode it then starts the next one right away through
                // recursion.
                PPSHerkunftMaterial herkunftMaterial = new PPSHerkunftMaterial(_dbManager, _mandant, _tools, _session.aktuellerBeleg);

                herkunftMaterial.Init();

                if (herkunftMaterial.DialogResult == DialogResult.OK)
                {
                    speichernBeleg(false, false);
                    if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.MultiBelegModus != (short)0)
                    {
                        erzeuge_Beleg();
                    }
                }
                zeige_Hauptbildschirm();
                return;
            }
            else if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.PpsLagerplatzFestlegen == 1)
            {
                // Mode 1 runs the target completion form instead. Saving and multi-document
                // recursion work the same way as for mode -1.
                PPSZielFertigmeldung herkunftMaterial = new PPSZielFertigmeldung(_dbManager, _mandant, _tools, _session.aktuellerBeleg);

                herkunftMaterial.Init();

                if (herkunftMaterial.DialogResult == DialogResult.OK)
                {
                    speichernBeleg(false, false);
                    if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.MultiBelegModus != (short)0)
                    {
                        erzeuge_Beleg();
                    }
                }

                zeige_Hauptbildschirm();
                return;

            }
            else if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.BelegkopfAutomatischSchpeichernOhnePositionen != (short)0)
            {
                // Types that save the header with no positions save at once and return.
                speichernBeleg();
                zeige_Hauptbildschirm();
                return;
            }
  
            //Wenn ScanModus 1 und nicht online, dann Error Meldung ausgeben
            //Wenn ScanModus 1 und Status unclear und online, dann Status auf scanning setzen und Werte in der LiveDB updaten

            if (_session.aktuellerBeleg.Belegart.ScanModus == 1 && !_konfigurator.Settings.Online)
            {
                Messages.ZeigeMeldung(5156);
                _session.aktuellerBeleg = null;
                zeige_Hauptbildschirm();
                return;
            }
            else if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.ScanModus == 1 && _session.aktuellerBeleg.SperrStatus == 0 && _konfigurator.Settings.Online)
            {
                // An online ScanModus 1 document with lock status 0 is locked (status 1) under
                // this machine's ID and saved to the live DB. It is then marked as parked with its
                // own machine, document and session IDs.
                _session.aktuellerBeleg.SperrStatus = 1;
                _session.aktuellerBeleg.InBearbeitung = _konfigurator.MachineID;
                _session.aktuellerBeleg.SaveLiveBeleg();
                _session.aktuellerBeleg.IstGeparkteBeleg = true;
                _session.aktuellerBeleg.ParkenMachineID = _session.aktuellerBeleg.MachineID;
                _session.aktuellerBeleg.ParkenMdeBelID = _session.aktuellerBeleg.MdeBelID;
                _session.aktuellerBeleg.ParkenSessionID = _session.aktuellerBeleg.SessionID;

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                // SendSql sends the queued statements. InBearbeitung is cleared locally only after
                // the save has already recorded this machine.
                _dbManager.SendSql();
                System.Windows.Forms.Cursor.Current = Cursors.Default;

                _session.aktuellerBeleg.InBearbeitung = string.Empty;
            }
        }
        #endregion

        #region private bool getPPSFaBelegKopf()
        /// <summary>
        /// Returns false at once, with no message, when _autoSync is off. Otherwise
        /// GetFertigungsauftrag fills the ref parameters. A null table shows message 5140 and
        /// returns false. A non-null table returns true even if faBelID came back as 0, so callers
        /// test faBelID themselves.
        /// </summary>
        private bool getPPSFaBelegKopf(ref int faBelID, ref string matchcode, ref string artikelnummer, ref int auspraegungID,
                                       ref decimal sollmenge, ref decimal istmenge,ref int platzId)
        {
            bool result = true;

            if (!_autoSync)
            {
                return false;
            }

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            DataTable ds = _session.aktuellerBeleg.GetFertigungsauftrag(ref faBelID, ref matchcode, ref artikelnummer,
                                                                 ref auspraegungID, ref sollmenge, ref istmenge,ref platzId);
            Cursor.Current = System.Windows.Forms.Cursors.Default;

            if (ds == null)
            {
                result = false;
                Messages.ZeigeMeldung(5140, new string[] { "Fertigungsauftrag '" + faBelID + "' konnte nicht initialisiert werden!", "" });
            }
            
            return result;
        }
        #endregion

        #region private bool getPPSFaBelegPosition()
        /// <summary>
        /// Returns false without _autoSync, otherwise true. The position request fills the ref
        /// parameters, but its outcome does not change the result.
        /// </summary>
        private bool getPPSFaBelegPosition(ref int faBelID, ref string ressourceNummer, ref int auspraegungID,
                                           ref decimal sollmenge, ref decimal istmenge)
        {
            bool result = true;
        
            if (!_autoSync)
            {
                return false;
            }

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            _session.aktuellerBeleg.FertigungsauftragPositionAnfordern(ref faBelID, ref ressourceNummer, ref auspraegungID,
                                                                      ref sollmenge, ref istmenge);
            Cursor.Current = System.Windows.Forms.Cursors.Default;

            return result;
        }
        #endregion

        #region private bool initLadungstraeger2Kommisionirung()
        /// <summary>
        /// The carrier dialog has three outcomes. A carrier chosen is initialised for this session
        /// and added to the document, giving true. No carrier without a cancel gives true and adds
        /// nothing. Cancel gives false, and erzeuge_Beleg then drops the document.
        /// </summary>
        private bool initLadungstraeger2Kommisionirung()
        {
            DialogResult    dr;
            BelegLadungstraeger belegLadungstraeger;
            string                 lad = "";
            string                 tra = "";

            bool gut = true;

            if (_session.aktuellerBeleg == null)
                return false;

            belegLadungstraeger = new BelegLadungstraeger(_dbManager, _mandant, _tools);
            dr                  = belegLadungstraeger.GetLadungstraegerDialog(out lad, out tra);

            if (dr != DialogResult.Cancel && lad != "")
            {
                belegLadungstraeger.InitBelegLadungstraeger(_session.SessionID, 0, lad, tra, 0, 1);
                _session.aktuellerBeleg.AddLadungstraeger(belegLadungstraeger);
            }
            else if (dr != DialogResult.Cancel && lad == "")
            {
                gut = true;
            }
            else
            {
                gut = false;
            }

            return gut;
        }
        #endregion private bool initLadungstraeger2Kommisionirung()

        #region private BelegPosition initPositionOnlineKommisionirungLadungstraeger()
        /// <summary>
        /// Trägerart wählen und Belegposition und BelegpositionReferenz mit dem entsprechenden Ladungsträger initialisieren   
        /// </summary>
        /// <param name="pos">Posotion beim Online-Bel</param>
        /// <returns>BelPos init. mit Ladungsträger</returns>
        private BelegPosition initPositionOnlineKommisionirungLadungstraeger(BelegPosition pos)
        {
            // A position that already has a carrier, or has an NVE, is returned unchanged with no
            // dialog.
            if (_session.aktuellerBeleg == null)
                return null;

            if (pos.Ladungstraeger != string.Empty)
                return pos;

            if (pos.NVE != 0 && pos.Ladungstraeger == string.Empty)
                return pos;

            // dr stays OK when the type's default carrier is used, so only the dialog branch can
            // lead to deleting the position.
            DialogResult dr = DialogResult.OK;
            string       lt, text;

            // With no default carrier, the user picks one in the dialog. Otherwise the default is
            // used, and its description is read from the active row for this Mandant.
            if (_session.aktuellerBeleg.Belegart.DefaultLadungstraeger == string.Empty)
            { 
                BelegLadungstraeger belegLadungstraeger = new BelegLadungstraeger(_dbManager, _mandant, _tools);
                dr = belegLadungstraeger.GetLadungstraegerDialog(out lt, out text);
            }
            else
            {
                lt   = _session.aktuellerBeleg.Belegart.DefaultLadungstraeger;
                
                string sqlstr = " WHERE Aktiv = -1 AND Mandant = " + _mandant.MandantID.ToString() + " AND Ladungstraeger = " + Tools.Str2Sql(lt);

                text = (string)_mandant.vntLookup("Bezeichnung", "jallaRex", sqlstr, "");

            }


            // Carrier, description and end-of-entry time are written only when a carrier code is
            // present.
            if (lt != string.Empty)
            {
                pos.Ladungstraeger    = lt;
                pos.Bezeichnung1      = text;
                pos.MdeErfassungEnde  = DateTime.Now;
            }

            // Cancel deletes the position from the document by its index, and null is returned to
            // the caller.
            if (dr == DialogResult.Cancel)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                pos = null;
            }

            return pos;
        }
        #endregion private BelegPosition initPositionOnlineKommisionirungLadungstraeger()

        #region private BelegPosition initPositionOnlineKommisionirungZielLager()
        /// <summary>
        /// Returns null for a null position. Only purchase (EK) and inventory types need a target
        /// location. All other positions pass through unchanged.
        /// </summary>
        private BelegPosition initPositionOnlineKommisionirungZielLager(BelegPosition pos)
        {
            if (pos == null)
                return null;

            int lagerPlatzId = 0;

            if (!_session.aktuellerBeleg.Belegart.IstEKBeleg && !_session.aktuellerBeleg.Belegart.IstInventur)
            {
                // Ziellager benötigt nur beim Beleg mit WE-LE  
                return pos;
            }

            // For EK, if the first reference holds exactly one pallet and that pallet has a
            // shipping unit above 0, the dialog is skipped. This reads BelPosReferenzListe[0], so
            // the position must have at least one reference.
            if (_session.aktuellerBeleg.Belegart.IstEKBeleg && pos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Count != 0 && pos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Count == 1)
            {
                BelegPositionReferenzPal belPosRefPal = pos.BelPosReferenzListe[0].BelPosReferenzPalettenList[0];

                if (belPosRefPal.Versandeinheit > 0)
                {
                    return pos;
                }
            }

            long vng = 0;

            // Cancelling the target-location dialog deletes the position and returns null.
            if (GetZielLagerDialog(out lagerPlatzId, out vng) == DialogResult.Cancel)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                pos = null;
                return null;
            }

            // A location of 0 leaves the position's location fields as they were.
            if (lagerPlatzId != 0)
            {
                pos.LagerplatzID = lagerPlatzId;
                pos.ZielLPKennung = lagerPlatzId;
            }
            
            //neue palette hinzufÃ¼gen
            if (vng != 0)
            {
                // When the dialog returns a pallet number, its location and article number are
                // read. On success a new pallet position is added with that location, and
                // locations are then copied into the origin location. The original position, not
                // the new one, is returned.
                int lpId = 0;
                short artNr = 0;
                bool isLpDaten = getPaletteDaten(vng, out lpId, out artNr);
                if (isLpDaten)
                {
                    BelegPosition newPos = _session.aktuellerBeleg.InitBelegPositionPalette(vng, artNr);
                    newPos.ZielLPKennung = lpId;
                    newPos.LagerplatzID = lpId;
                    aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
                }
            }
           
            return pos;
        }
        #endregion private BelegPosition initPositionOnlineKommisionirungZielLager()
    }
}
