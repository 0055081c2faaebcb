/*
 * Partial frmMain code that opens stock-information dialogs, copies charges into document
 * positions, resolves target positions into working positions, and turns RFID tag reads into
 * positions. It also sets the document year, plays greeting sounds, pages through positions, and
 * handles picking-start and print flags. Most methods read the current document from
 * _session.aktuellerBeleg and its Belegart settings, and they share the form fields
 * _aktuelleBelegPosition and _aktuelleBelegPositionSoll. Several dialog paths write a chosen
 * storage location into txtPosLagerplatz and then call pruefenLagerPlatz so the form validates it
 * the same way as typed input. Exceptions in the dialog paths are caught and shown in a MessageBox
 * instead of being passed up.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using belnetor.MDE.Device.App.RFID;

namespace belnetor.MDE.Device.App
{
	public partial class frmMain : Form
	{
        //---------------------------------------------------------------------------------------------------------
        //---------------------------------------------------------------------------------------------------------
        private void sendUnterschriften()
        {
            // Signature sending is left entirely to the engine; this form adds no checks of its
            // own.
            _engine.SendUnterschriften();
        }

        //---------------------------------------------------------------------------------------------------------
        //---------------------------------------------------------------------------------------------------------
        private void datenSenden()
        {
            // The engine receives the form's current _mandantId, so the data sent belongs to the
            // client selected on this form.
            _engine.DatenSenden(_mandantId);
        }

        //---------------------------------------------------------------------------------------------------------
        // Setzen
        // das Geschäftsjahr, welches im Handling benuzt wird
        //---------------------------------------------------------------------------------------------------------
        private void aktualisierenGescheftsjahr()
        {
            // Each guard returns quietly, leaving BelegJahr as it was: the engine, database
            // manager and configurator must all exist, the configurator must be initialised, and a
            // Mandant must be set before the year can be fetched.
            if (this._engine == null)
            {
                return;
            }

            if (this._dbManager == null)
            {
                return;
            }

            if (this._konfigurator == null)
            {
                return;
            }

            if (this._konfigurator.IsInitialize == false)
            {
                return;
            }

            if (String.IsNullOrEmpty(this._konfigurator.Settings.Mandant))
            {
                return;
            }

            // The engine gives the current business year as a short; 0 is treated as "no year
            // available", and the stored BelegJahr is then left unchanged.
            short geschaeftsjahr = this._engine.GetAktuelleGeschaeftsjahr();
            if (geschaeftsjahr == 0)
            {
                return;
            }

            // Every path from here on ends with BelegJahr equal to the engine's year, whether it
            // was 0, different or already equal. For example, a stored 0 and an engine year of 2
            // 000-something both lead to the engine value being stored.
            if (this._konfigurator.Settings.BelegJahr == 0)
            {
                this._konfigurator.Settings.BelegJahr = geschaeftsjahr;
                return;
            }

            if (this._konfigurator.Settings.BelegJahr != geschaeftsjahr)
            {
                this._konfigurator.Settings.BelegJahr = geschaeftsjahr;
                return;
            }

            this._konfigurator.Settings.BelegJahr = geschaeftsjahr;
        }
        
        //---------------------------------------------------------------------------------------------------------
        //
        // Sounds abspielen
        //
        // Tageszeiten:
        // 0 - 10 Uhr --> Guten Morgen.        
        // 10 - 17 Uhr --> Willkommen.
        // 17 -  0 Uhr --> Guten Abend.
        //
        //---------------------------------------------------------------------------------------------------------
        
		private void soundWilkommen()
		{
            string soundFile;
			DateTime dateTime = DateTime.Now;
			// DateTime.Hour is a whole hour, so "<= 10" covers everything up to 10:59. At 10:45
			// Hour is 10 and the morning greeting plays. At 11:00 the next branch applies.
			if (dateTime.Hour <= 10)
			{
                // The sound file name is the integer value of the SoundDateien enum member plus
                // ".wav", placed directly in Constanten.InstallDir.
                soundFile = Constanten.InstallDir + @"\" + (int) Const.SoundDateien.MDE_Guten_Morgen + ".wav";
                Tools.Sound.Play(soundFile);
                return;
			} 
            
            // Hours 11 to 16 fall here, so the welcome sound plays from 11:00 up to 16:59.
            if (dateTime.Hour > 10 && dateTime.Hour < 17)
			{
                soundFile = Constanten.InstallDir + @"\" + (int) Const.SoundDateien.MDE_Willkommen + ".wav";
                Tools.Sound.Play(soundFile);
                return;
			}
            
            // Hours 17 to 23 fall here. Together with the two branches above, every hour from 0 to
            // 23 plays exactly one sound.
            if (dateTime.Hour >= 17)
			{
                soundFile = Constanten.InstallDir + @"\" + (int) Const.SoundDateien.MDE_Guten_Abend + ".wav";
                Tools.Sound.Play(soundFile);
                return;
			}
		}
		
        private void soundTschus()
        {
            // The goodbye sound follows the same naming rule as the greetings: the install
            // directory, then the enum's integer value, then ".wav".
            string soundFile = Constanten.InstallDir + @"\" + (int) Const.SoundDateien.MDE_Auf_Wiedersehen + ".wav";
            Tools.Sound.Play(soundFile);
        }



        //---------------------------------------------------------------------------------------------------------
        //---------------------------------------------------------------------------------------------------------
        private void openFormBlatternPos2SollBelPos()
        {
            // Paging through target positions only makes sense for documents whose type is a Soll
            // document; for all other documents nothing happens.
            if (! _session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }

            int blatternResult;
            int? posId = null;
            int? posStId = null;
            BelegPosition blatternArbeituaufgabe;
            // The current target position is captured before the dialog opens. The dialog may
            // change _aktuelleBelegPositionSoll, and the method needs both the old and the new one
            // afterwards.
            blatternArbeituaufgabe = _aktuelleBelegPositionSoll;
            if (_aktuelleBelegPositionSoll != null)
            {
                // The index of the current target position is handed to the dialog, so paging can
                // start there; posId stays null when no target position is selected.
                posId = _aktuelleBelegPositionSoll.Index;
                posStId = _aktuelleBelegPositionSoll.MdeBelPosStID;
            }

            // The paging dialog opens at this form's Location and receives the current document.
            // Its result code comes back through blatternResult.
            _session.Sollbeleg.OpenBelegPositionFormBlattern(this._session.aktuellerBeleg, this.Location, out blatternResult, posId);

            // The position tab is redrawn with null only when no working position is active after
            // paging, so it reflects the empty state.
            if (_aktuelleBelegPosition == null)
            {
                showTab2BelegPos(null);
            }

            // Both the position held before paging and the one current now are passed on, so a
            // position proposed earlier can be released when the selection moved.
            this.vorgeschlageneSollPositionEntschperren(blatternArbeituaufgabe, _aktuelleBelegPositionSoll);
        }

        //---------------------------------------------------------------------------------------------------------
        // blättern für Belege der Art = Produktion
        //---------------------------------------------------------------------------------------------------------
        private void openFormBlatternPos2DirektProduktion()
        {
            // Paging through direct-production positions needs three things: production mode 2, a
            // document that is not a Soll document, and an existing Direktproduktion session
            // object; otherwise the method returns at once.
            if (this._session.aktuellerBeleg.Belegart.OnlineProduktionModus != 2)
            {
                return;
            }

            if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }

            if (_session.Direktproduktion == null)
            {
                return;
            }

            int blatternResult;
            // Unlike the Soll variant, this dialog receives no form location and no starting
            // position.
            this._session.Direktproduktion.OpenBelegPositionFormBlattern(this._session.aktuellerBeleg, out blatternResult);
            if (_aktuelleBelegPosition == null)
            {
                showTab2BelegPos(null);
            }
        }
                
        #region Subfunktionen

        /// <summary>
        /// Copies every charge and its quantity from the linked target position into the first
        /// reference entry of the position. This happens only when the article is initialised and
        /// the reference entry has no charges yet.
        /// </summary>
        private void addChargeAusSollposition(BelegPosition pos)
        {
            // von SOLL auf MDE-Pos
            // Charge + Menge wird angelegt
            //

            if (pos == null)
            {
                return;
            }

            if (pos.Artikel == null)
            {
                return;
            }

            if (! pos.Artikel.IsInitialize)
            {
                return;
            }

            // Charges are added only while the first reference entry holds none, so calling this
            // twice does not duplicate them. The list must contain at least one reference entry.
            if (pos.BelPosReferenzListe[0].BelPosReferenzChListe.Count > 0)
            {
                return;
            }
            
            if (pos.ReferenzBelegPositionSoll == null)
            {
                return;
            }

            if (pos.ReferenzBelegPositionSoll.ChargenListe.Count == 0)
            {
                return;
            }
            
            // Übernahme der Chargen aus der Soll-Position
            List<Structurs.PositionCharge> altechargenliste = pos.ReferenzBelegPositionSoll.ChargenListe; 
            // Each charge of the target position becomes one reference charge, in list order. For
            // example, target charges A (5) and B (3) give two entries with quantities 5 and 3.
            for (int i=0; i< altechargenliste.Count ; i++){
                string Charge = altechargenliste[i].Charge;
                decimal Menge = altechargenliste[i].Menge;
                // The expiry date is left at DateTime's default value and the release status is
                // set to Freigegeben for each copied charge, whatever the target position held.
                // The last flag marks the entry as taken over from the target charges.
                pos.BelPosReferenzListe[0].AddBelPosRefCh(
                    0,
                    0,
                    Charge,
                    Menge,
                    new DateTime(),
                    Enumerations.FreigabeStatus.Freigegeben,
                    0, // neues Flag AbaFreigabeStatusChange
                    true); // neues Flag SollchargenUebernahme
            }            
        }

        #endregion


        #region Subfunktionen


        /// <summary>
        /// Adds one charge to the position from the article's storage-location charge stock. The
        /// stock must hold exactly one row, that row must carry a non-empty charge with an accepted
        /// release status, and for Soll documents the charge may also have to appear among the
        /// target charges.
        /// </summary>
        private void addChargeZuArtikelPositionAusLagerbestand(BelegPosition pos)
        {
            // aus dem Lagerplatzbestand
            // Charge + Menge wird angelegt
            //

            if (pos == null)
            {
                return;
            }

            if (pos.Artikel == null)
            {
                return;
            }

            if (! pos.Artikel.IsInitialize)
            {
                return;
            }

            // An existing charge on the first reference entry stops the method, so no charge is
            // ever added on top of one that is already there.
            if (pos.BelPosReferenzListe[0].BelPosReferenzChListe.Count > 0)
            {
                return;
            }
            
            if (pos.Artikel.ArtikelLagerplatzbestaendeChargen == null)
            {
                return;
            }

            // Zero rows give nothing to copy. More than one row could mean several charges, and
            // the code does not pick one, so only a single-row stock leads to an entry.
            if (pos.Artikel.ArtikelLagerplatzbestaendeChargen.Rows.Count == 0 
                || pos.Artikel.ArtikelLagerplatzbestaendeChargen.Rows.Count > 1)
            {
                // wenn mehr als eine Bestandszeile dann auch mehr als eine Charge 
                //   --> nichts tuen.
                return;
            }

            DataRow dataRow = pos.Artikel.ArtikelLagerplatzbestaendeChargen.Rows[0];
            // A null Charge column becomes an empty string. Otherwise the value is trimmed, so "
            // X1 " and "X1" count as the same charge in the comparisons below.
            string charge = dataRow.IsNull("Charge")?string.Empty:dataRow["Charge"].ToString().Trim();
            // A missing expiry date becomes DateTime's default value rather than null.
            DateTime chargeVerfallsdatum = dataRow.IsNull("Verfallsdatum")?new DateTime():(DateTime) dataRow["Verfallsdatum"];
            Enumerations.FreigabeStatus abaFreigabeStatus = Enumerations.FreigabeStatus.Freigegeben;
            // The release status is read only when the stock table has an abaFreigabeStatus
            // column; without that column the charge counts as Freigegeben.
            if (dataRow.Table.Columns.Contains("abaFreigabeStatus"))
            {
                // A null status is read as Ungeprueft. The status, whether read or defaulted, must
                // pass Tools.ValidateFreigabeStatus for the document type's allowed-status mode,
                // or no charge is added.
                abaFreigabeStatus = dataRow.IsNull("abaFreigabeStatus") ? Enumerations.FreigabeStatus.Ungeprueft : (Enumerations.FreigabeStatus) dataRow["abaFreigabeStatus"];
                if (! Tools.ValidateFreigabeStatus(abaFreigabeStatus, _session.aktuellerBeleg.Belegart.FreigabeStatusZulaessigModus))
                {
                    return;
                }
            }

            // This check comes after the status check, so a row with an empty charge is rejected
            // even when its status is valid.
            if (charge == string.Empty)
            {
                return;
            }

            // For Soll documents whose charge mode is not keine_Eingabe_vorhanden, and whose
            // linked target position lists charges, the stock charge must match one of them
            // exactly, with case and spelling compared as plain strings. If the target position
            // lists no charges, any charge is accepted.
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                if (_session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden)
                {
                    if (pos.ReferenzBelegPositionSoll != null)
                    {
                        if (pos.ReferenzBelegPositionSoll.ChargenListe.Count > 0)
                        {
                            bool gefunden = false;
                            List<Structurs.PositionCharge> altechargenliste = pos.ReferenzBelegPositionSoll.ChargenListe; 
                            // This is a linear search that stops at the first target charge equal
                            // to the trimmed stock charge.
                            for (int i=0; i< altechargenliste.Count ; i++)
                            {
                                if (altechargenliste[i].Charge == charge)
                                {
                                    gefunden = true;
                                    break;
                                }
                            }

                            if (! gefunden)
                            {
                                return;
                            }
                        }
                    }
                }
            }

            // The added charge takes the full base quantity of the position (MengeBasis), not the
            // stock quantity of the row.
            pos.BelPosReferenzListe[0].AddBelPosRefCh(
                0,
                0,
                charge,
                pos.MengeBasis,
                chargeVerfallsdatum,
                abaFreigabeStatus, 
                0, // neues Flag AbaFreigabeStatusChange
                true); // neues Flag SollchargenUebernahme
        }

        #endregion

        #region Subfunktionen

        /// <summary>
        /// Loads the position's article if needed, then chooses between the charge stock dialog and
        /// the plain stock dialog based on Chargenpflicht. It returns the dialog's result, or None
        /// on missing input or on an exception.
        /// </summary>
        private DialogResult showBestandDialog(BelegPosition pos)
        {
            DialogResult dialogResult = DialogResult.None;

            try
            {
                if (pos == null)
                {
                    return DialogResult.None;
                }

                // An empty article number returns None before any article is created or read.
                if (pos.Artikelnummer == "")
                {
                    return DialogResult.None;
                }
               

                // A position without an article gets a new one, which is read by article number
                // while the wait cursor shows. The position's Auspraegung ID is then copied onto
                // it.
                if (pos.Artikel == null)
                {
                    pos.Artikel = new Artikel(_dbManager, _tools, _mandantId, false);
                    
                    Cursor.Current = Cursors.WaitCursor;
                    pos.Artikel.ReadArtikelKHKByArtikelNummer(pos.Artikelnummer);
                    Cursor.Current = Cursors.Default;
         
                    pos.Artikel.AuspraegungID = pos.AuspraegungID;
                }
                else
                {
                    // An existing but uninitialised article is read again in the same way, so
                    // later steps can rely on its Chargenpflicht.
                    if (! pos.Artikel.IsInitialize)
                    {
                      
                        Cursor.Current = Cursors.WaitCursor;
                        pos.Artikel.ReadArtikelKHKByArtikelNummer(pos.Artikelnummer);
                        Cursor.Current = Cursors.Default;

                        pos.Artikel.AuspraegungID = pos.AuspraegungID;
                    }
                }

                // The Chargenpflicht values 3 and 1 send the position to the charge stock dialog.
                // Any other value uses the plain article stock dialog.
                if (pos.Artikel.Chargenpflicht == 3 || pos.Artikel.Chargenpflicht == 1)
                {
                    dialogResult = showArtikelChargeBestandDialog(pos);
                }
                else
                {
                    dialogResult = showArtikelBestandDialog(pos);
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one from the article read, is shown with its message
                // only, and dialogResult keeps the value it had, which is None unless a dialog
                // already returned.
                MessageBox.Show(ex.Message);
            }

            return dialogResult;
        }


        /// <summary>
        /// Shows article stock according to the document type's IstLagerBestandAnzeigeDialog key:
        /// pallet stock, parent-pallet stock, or the article's storage-location stock dialog. Mixed
        /// pallets in pallet mode and articles without stock keeping get no dialog.
        /// </summary>
        private DialogResult showArtikelBestandDialog(BelegPosition pos)
        {
            DialogResult dialogResult = DialogResult.None;

            if (pos == null)
            {
                return dialogResult;
            }

            if (pos.Artikel == null)
            {
                return dialogResult;
            }

            if (pos.Artikelnummer == "")
            {
                return dialogResult;
            }

            // In pallet mode, a position on a mixed pallet returns None, so no single-article
            // stock is shown for it.
            if (IsPalettenMode())
            {
                if (pos.Palette != null)
                {
                    if (pos.Palette.IstMischpalette())
                    {
                        return dialogResult;
                    }
                }
            }

            try
            {
                bool init = false;
                if (! pos.Artikel.IsInitialize)
                {
                    init = true;
                }

                if (init)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    pos.Artikel.ReadArtikelKHKByArtikelNummer(pos.Artikelnummer);
                    Cursor.Current = Cursors.Default;
                }

                // The position's Auspraegung ID is copied to the article only when the article has
                // none yet and the position has one, so an existing article value is never
                // overwritten.
                if (pos.AuspraegungID != 0 && pos.Artikel.AuspraegungID == 0)
                {
                    pos.Artikel.AuspraegungID = pos.AuspraegungID;
                }

                // For an initialised article without stock keeping, message 5233 is shown with the
                // article number and no dialog opens.
                if (pos.Artikel.IsInitialize)
                {
                    if (! pos.Artikel.Lagerfuehrung)
                    {
                        Messages.ZeigeMeldung(5233, pos.Artikel.Artikelnummer);
                        return dialogResult;
                    }
                }

                // Palette-based keys, with or without release status, open the pallet stock
                // dialog; the parent-pallet keys open the parent-pallet dialog. Any key not listed
                // in the three branches leaves the result at None.
                if (this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandPalette
                    ||
                    this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandPaletteMitFreigabestatus)
                {
                    dialogResult = showPaletteBestandDialog(pos);
                }
                else if (this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandVaterpalette
                    ||
                         this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandVaterpaletteMitFreigabestatus)
                {
                    dialogResult = showVaterPaletteBestandDialog(pos);
                }
                else if (this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandArtikelJestMitSeriennummer
                    ||
                         this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandArtikelJestMitFreigabestatus
                    ||
                         this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.Lagerpltazbestand)
                {
                      // An initialised article reads stock from its own data using location 0.
                      // Otherwise the position's Mandant, article number and Auspraegung ID are
                      // passed explicitly.
                      if (pos.Artikel.IsInitialize)
                      {
                           Cursor.Current = Cursors.WaitCursor;
                           pos.Artikel.GetLagerBestand(0);
                          Cursor.Current = Cursors.Default;
                      }
                      else
                      {
                           Cursor.Current = Cursors.WaitCursor;
                           pos.Artikel.GetLagerBestand(0, pos.Mandant, pos.Artikelnummer, pos.AuspraegungID);
                           Cursor.Current = Cursors.Default;
                      }

                     // DoEvents lets the form finish redrawing, for example the cursor change,
                     // before the modal stock dialog opens.
                     Application.DoEvents();
                    dialogResult = pos.Artikel.OpenLagerBestandDialog();
                    // The loaded storage-location stock is cleared right after the dialog closes,
                    // so it is not kept on the article.
                    pos.Artikel.ClearLagerplatzbestaende();

                    // When the configuration allows taking the location from stock information and
                    // a location was chosen (not -1), it is written to the location field and
                    // validated.
                    if (_dbManager.Konfiguration.Settings.LagerAusBestandauskunftUbernemen)
                    {
                        if (pos.Artikel.SelectedLager != -1)
                        {
                            this.txtPosLagerplatz.Text = pos.Artikel.SelectedLager.ToString();
                            this.pruefenLagerPlatz();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("showArtikelBestandDialog\n" + ex.Message, "belnetor MDE");
            }

            // This clears the quantity validation cancel flag only on paths that reach the end of
            // the method; the early returns above skip it.
            this._menge_validating_Cancel = false;
            return dialogResult;
        }

        /// <summary>
        /// Shows charge stock for a charge-managed article. The pallet keys open the pallet charge
        /// dialog with oldest expiry, the parent-pallet keys open the parent-pallet dialog, and the
        /// two "ArtikelJest" keys open the article's charge dialog.
        /// </summary>
        private DialogResult showArtikelChargeBestandDialog(BelegPosition pos)
        {
            DialogResult dialogResult = DialogResult.None;

            if (pos == null)
            {
                return dialogResult;
            }

            if (pos.Artikelnummer == "")
            {
                return dialogResult;
            }

            // Creates the article if it is missing and marks it for reading when it is new or
            // uninitialised; the read itself happens inside the try so its errors are caught.
            bool init = false;
            if (pos.Artikel == null)
            {
                pos.Artikel = new Artikel(_dbManager, _tools, _mandantId, false);
                init = true;
            }
            else
            {
                if (! pos.Artikel.IsInitialize)
                {
                    init = true;
                }
            }

            try
            {
                if (init)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    pos.Artikel.ReadArtikelKHKByArtikelNummer(pos.Artikelnummer);
                    Cursor.Current = Cursors.Default;
                }

                if (pos.Artikel.IsInitialize)
                {
                    if (pos.AuspraegungID != 0 && pos.Artikel.AuspraegungID == 0)
                    {
                        pos.Artikel.AuspraegungID = pos.AuspraegungID;
                    }
                }

                // An article with Chargenpflicht Nein returns None, because there are no charges
                // to show.
                if (pos.Artikel.Chargenpflicht == Enumerations.ChargenPflicht.Nein)
                {
                    return dialogResult;
                }

                // Only five display keys are handled here; the plain Lagerpltazbestand key and any
                // other key open no dialog and return None.
                if (this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandPalette
                    ||
                    this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandPaletteMitFreigabestatus)
                {
                    dialogResult = showPaletteChargeBestandDialog(pos);
                }
                else if (this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandVaterpalette
                    ||
                    this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandVaterpaletteMitFreigabestatus)
                {
                    dialogResult = showVaterPaletteBestandDialog(pos);
                }
                else if (this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandArtikelJestMitSeriennummer
                    ||
                    this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.LagerBestandAnzeigeKey.LagerpltazbestandArtikelJestMitFreigabestatus)
                        {
                           dialogResult = showChargeBestandDialog(pos.Artikel);
                        }
            }
            catch (Exception ex)
            {
                MessageBox.Show("showArtikelChargeBestandDialog\n" + ex.Message, "belnetor MDE");
            }

            return dialogResult;
        }

        /// <summary>
        /// Opens the pallet stock dialog that sorts charges by oldest expiry date, passing the
        /// document's quantity type and the current document.
        /// </summary>
        private DialogResult showPaletteChargeBestandDialog(BelegPosition pos)
        {
            DialogResult dialogResult = DialogResult.None;
            Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
            // Charges already selected on the current target position's article are preset on the
            // pallet, so the dialog can start from that selection.
            if (_aktuelleBelegPositionSoll != null)
            {
                if (_aktuelleBelegPositionSoll.Artikel != null)
                {
                    palette.SelectedChargen = _aktuelleBelegPositionSoll.Artikel.SelectedChargen;
                }
            }

            dialogResult = palette.OpenPalettenBestandMitAltestesVerfalsdatumForm(this.Location, pos.Artikelnummer, pos.AuspraegungID, this._session.aktuellerBeleg.Belegart.MengeArt, this._session.aktuellerBeleg);

            // A chosen location (not -1) is always written to the field and validated here,
            // without the LagerAusBestandauskunftUbernemen setting that the article dialogs check.
            if (palette.SelectedDialogBestandLager != -1)
            {
                this.txtPosLagerplatz.Text = palette.SelectedDialogBestandLager.ToString();
                this.pruefenLagerPlatz();
            }

            return dialogResult;
        }

        /// <summary>
        /// Opens pallet stock for the position's article number and Auspraegung ID with the
        /// document's quantity type; a new Palette object is built for each call.
        /// </summary>
        private DialogResult showPaletteBestandDialog(BelegPosition pos)
        {
            DialogResult dialogResult = DialogResult.None;
            Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
            dialogResult = palette.OpenPalettenBestand(pos.Artikelnummer, pos.AuspraegungID, this._session.aktuellerBeleg.Belegart.MengeArt);
            return dialogResult;
        }
        
        /// <summary>
        /// Same pattern as the pallet dialog, but for parent-pallet stock.
        /// </summary>
        private DialogResult showVaterPaletteBestandDialog(BelegPosition pos)
        {
            DialogResult dialogResult = DialogResult.None;
            Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
            dialogResult = palette.OpenVaterPalettenBestand(pos.Artikelnummer, pos.AuspraegungID, this._session.aktuellerBeleg.Belegart.MengeArt);
            return dialogResult;
        }
        
        /// <summary>
        /// Loads the article's charge stock for location 0 and opens the charge dialog; an
        /// uninitialised or missing article returns None.
        /// </summary>
        private DialogResult showChargeBestandDialog(Artikel artikel)
        {
            DialogResult dialogResult = DialogResult.None;

            if (artikel == null)
            {
                return dialogResult;
            }

            if (! artikel.IsInitialize)
            {
                return dialogResult;
            }

            Cursor.Current = Cursors.WaitCursor;
            DataSet ds = artikel.GetLagerBestandChargen(0);
            Cursor.Current = Cursors.Default;

            // A null stock result shows message 5098, but the dialog still opens afterwards.
            if (ds == null)
            {
                Messages.ZeigeMeldung(5098, "");
            }

            dialogResult = artikel.OpenLagerBestandChargenDialog();

            // As in the plain stock dialog, the chosen location is copied to the field only when
            // the configuration allows it and a location (not -1) was selected.
            if (_dbManager.Konfiguration.Settings.LagerAusBestandauskunftUbernemen)
            {
                if (artikel.SelectedLager != -1)
                {
                    this.txtPosLagerplatz.Text = artikel.SelectedLager.ToString();
                    this.pruefenLagerPlatz();
                }
            }

            return dialogResult;
        }

        /// <summary>
        /// Loads charge stock for location 0 on an initialised article without opening a dialog; a
        /// null result shows message 5208.
        /// </summary>
        private void getArtikelLagerBestandChargen(Artikel artikel)
        {
            if (artikel == null)
            {
                return;
            }

            if (! artikel.IsInitialize)
            {
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            DataSet ds = artikel.GetLagerBestandChargen(0);
            Cursor.Current = Cursors.Default;

            if (ds == null)
            {
                Messages.ZeigeMeldung(5208);
            }
        }

        /// <summary>
        /// Like the variant above, but it loads charges for the current location
        /// _aktuelleLagerplatzId and does nothing while that id is 0.
        /// </summary>
        private void getArtikelLagerBestandChargen2(Artikel artikel)
        {
            if (artikel == null)
            {
                return;
            }

            if (! artikel.IsInitialize)
            {
                return;
            }

            if (_aktuelleLagerplatzId == 0)
            {
                return;
            }

            DataSet ds = null;
            Cursor.Current = Cursors.WaitCursor;
            ds = artikel.GetLagerBestandChargen(_aktuelleLagerplatzId);
            Cursor.Current = Cursors.Default;

            if (ds == null)
            {
                Messages.ZeigeMeldung(5208);
            }
        }

        /// <summary>
        /// Loads serial-number stock for the current location; it is skipped for a missing or
        /// uninitialised article or location id 0, and a null result shows message 5098.
        /// </summary>
        private void getArtikelLagerBestandSeriennummer2(Artikel artikel)
        {
            if (artikel == null)
            {
                return;
            }

            if (! artikel.IsInitialize)
            {
                return;
            }

            if (_aktuelleLagerplatzId == 0)
            {
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            DataSet ds = artikel.GetLagerBestandSeriennummer(_aktuelleLagerplatzId);
            Cursor.Current = Cursors.Default;

            if (ds == null)
            {
                Messages.ZeigeMeldung(5098, "");
            }
        }
        #endregion

        /// <summary>
        /// Resolves the current target position into a working position during online production.
        /// It reads the target article if needed, creates the position through
        /// erzeugeBelegPosition, copies the remaining target quantity, parent position and
        /// bill-of-material type, and records both positions as resource positions.
        /// </summary>
        private void positionAufloesenSollBeleg()
        {
            if (_session == null)
            {
                return;
            }

            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            // Only documents whose production mode is ArbeitsauftragsPositionAufloesen and which
            // are Soll documents qualify. The target position must exist and have sub-positions.
            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != Enumerations.OnlineModus.ArbeitsauftragsPositionAufloesen)
            {
                return;
            }

            if (! _session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }

            if (_aktuelleBelegPositionSoll == null)
            {
                return;
            }

            if (_aktuelleBelegPositionSoll.BelPosSubPosListe.Count == 0)
            {
                return;
            }

            // The paletten mode is saved and switched off so that erzeugeBelegPosition creates a
            // plain article position. It is restored further down, and on the early return when
            // the article cannot be read.
            bool isPalettenMode = this.IsPalettenMode();
            if (this.IsPalettenMode())
            {
                _konfigurator.Settings.PalettenMode = false;
            }

            // The resolve button stays disabled while this runs, so repeated taps cannot start it
            // twice. Each return after this point enables it again.
            this.btnPosAufloesenOnlineProduktion.Enabled = false;
            
            NVEParser nveParser = new NVEParser();
            Artikel artikel = new Artikel(_dbManager, _tools, _mandantId, true);
            Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
            PaletteApplikator paletteApplikator = new PaletteApplikator(_dbManager, _tools, _mandantId);
            
            // A new position is created only when no working position is active; otherwise the
            // steps below apply to the existing one.
            if (this._aktuelleBelegPosition == null)
            {
                if (_aktuelleBelegPositionSoll.Artikel == null)
                {
                    _aktuelleBelegPositionSoll.Artikel = new Artikel(_dbManager, _tools, _mandantId, false);
                }

                if (_aktuelleBelegPositionSoll.Artikel.IsInitialize == false)
                {
                    // Online, the article is searched by article number only, and the status label
                    // shows message 5171 while that runs. The first row found initialises the
                    // article; a null DataSet shows message 5139.
                    if (_konfigurator.Settings.Online)
                    {
                        string statusText = lblPosStatustext.Text;
                        Cursor.Current = Cursors.WaitCursor;

                        string searchMessage = Messages.MeldungString(5171);
                        lblPosStatustext.Text = searchMessage;
                        // DoEvents lets the status label repaint before the search blocks the UI
                        // thread.
                        Application.DoEvents();

                        Cursor.Current = Cursors.WaitCursor;
                        belnetor.MDE.Device.App.Konfigurator.ArtikelSucheBereich artikelSucheBereich = new Konfigurator.ArtikelSucheBereich();
                        artikelSucheBereich.Artikelnummer = true;
                        DataSet ds = _aktuelleBelegPositionSoll.Artikel.GetKHKArtikel(artikelSucheBereich, _aktuelleBelegPositionSoll.Artikelnummer);
                        Cursor.Current = Cursors.Default;

                        if (ds != null)
                        {
                            if (ds.Tables.Count != 0)
                            {
                                if (ds.Tables[0].Rows.Count > 0)
                                {
                                    _aktuelleBelegPositionSoll.Artikel.InitArtikelKHK(ds.Tables[0], ds.Tables[0].Rows[0]);
                                    _aktuelleBelegPositionSoll.Artikel.AuspraegungID = _aktuelleBelegPositionSoll.AuspraegungID;
                                }
                            }
                        }
                        else
                        {
                            Messages.ZeigeMeldung(5139, _aktuelleBelegPositionSoll.Artikelnummer, "");
                        }

                        // The status text from before the search is restored, whether or not an
                        // article was found.
                        lblPosStatustext.Text = statusText;
                    }
                    else
                    {
                        // Offline, the article is read by article number from local data and gets
                        // the target position's Auspraegung ID.
                        Cursor.Current = Cursors.WaitCursor;
                        _aktuelleBelegPositionSoll.Artikel.ReadArtikelKHKByArtikelNummer(_aktuelleBelegPositionSoll.Artikelnummer);
                        _aktuelleBelegPositionSoll.Artikel.AuspraegungID = _aktuelleBelegPositionSoll.AuspraegungID;
                        Cursor.Current = Cursors.Default;
                    }
                }

                // When the article is still uninitialised, message 5066 shows "article
                // number:Auspraegung ID", pallet mode is restored and the button is enabled again
                // before returning.
                if (! _aktuelleBelegPositionSoll.Artikel.IsInitialize)
                {
                    Messages.ZeigeMeldung(5066, _aktuelleBelegPositionSoll.Artikelnummer + ":" + _aktuelleBelegPositionSoll.AuspraegungID.ToString());
                    _konfigurator.Settings.PalettenMode = isPalettenMode;
                    this.btnPosAufloesenOnlineProduktion.Enabled = true;
                    return;
                }
                else
                {
                    // IstPositionAufloesen is true only for the duration of erzeugeBelegPosition,
                    // so that call can tell a resolve apart from normal entry.
                    _session.aktuellerBeleg.IstPositionAufloesen = true;
                    this.erzeugeBelegPosition(_aktuelleBelegPositionSoll.Artikel, palette, paletteApplikator, nveParser, _aktuelleBelegPositionSoll.Artikel.Artikelnummer); 
                    _session.aktuellerBeleg.IstPositionAufloesen = false;
                }
            }

            // The remaining quantity label is parsed into RestSollMenge; the label "12" gives 12,
            // and text that cannot be parsed gives 0. An empty or null label leaves RestSollMenge
            // unchanged.
            if (this._aktuelleBelegPosition != null && this.lblPosRestMengePos.Text != null && this.lblPosRestMengePos.Text != string.Empty)
            {
                // RestSollMenge von der Auflösung
                try
                {
                    _aktuelleBelegPosition.RestSollMenge = decimal.Parse(this.lblPosRestMengePos.Text);
                }
                catch
                {
                    _aktuelleBelegPosition.RestSollMenge = 0;
                }

            }

            // Pallet mode is restored only after the position has been created, as the comment
            // above explains.
            _konfigurator.Settings.PalettenMode = isPalettenMode;
                         
            // A resource position chosen for production becomes the parent of the new working
            // position.
            if (this._aktuelleBelegPosition != null && _session.aktuellerBeleg.ResourcePosition != null)
            {
                // ParentPosition setzen, die für die Produktion festgelegt wurde
                this._aktuelleBelegPosition.ParentPosition = _session.aktuellerBeleg.ResourcePosition;
            }

            // The working position takes the bill-of-material type of its linked target position.
            if (this._aktuelleBelegPosition != null && this._aktuelleBelegPosition.ReferenzBelegPositionSoll != null)
            {
                this._aktuelleBelegPosition.StuecklistenTyp = this._aktuelleBelegPosition.ReferenzBelegPositionSoll.StuecklistenTyp;
            }
            
            // The target position is recorded as resource position even when no working position
            // came out of the steps above.
            _session.Sollbeleg.SetResourcePosition(_aktuelleBelegPositionSoll);
            if (_aktuelleBelegPosition == null)
            {
                this.btnPosAufloesenOnlineProduktion.Enabled = true;
                return;
            }

            // Only when a working position exists is it recorded as the document's resource
            // position and shown on the position tab.
            _session.aktuellerBeleg.SetResourcePosition(_aktuelleBelegPosition);
            showTab2BelegPos(null);
            this.btnPosAufloesenOnlineProduktion.Enabled = true;
        }

        /// <summary>
        /// Makes the given panel visible and hides every other Panel among the form's direct child
        /// controls; controls that are not panels are left alone, and null hides all panels.
        /// </summary>
        private void showPanel(Panel panel)
        {
            foreach (Control control in Controls)
            {
                if (control is Panel)
                {
                    if (control == panel)
                    {
                        control.Visible = true;
                    }
                    else
                    {
                        control.Visible = false;
                    }
                }
            }
        }

        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        private void initArtikelPositionen2rfidTags()
        {
            if (this._session == null)
            {
                return;
            }

            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            
            // A new NordicRFID reader replaces any earlier one in _nordicRFID and starts a scan;
            // the SGTIN list read below comes from this reader.
            _nordicRFID = new NordicRFID(_engine);
            _nordicRFID.ScanStart(true);

            string errorString = String.Empty;
            List<Artikel> artikelList = new List<Artikel>();

            Cursor.Current = Cursors.WaitCursor;
           
            Application.DoEvents();

            // Articles are looked up only when SGTINs were read. Any error text from the lookup
            // stops the method after a warning box, before any position is created.
            if (_nordicRFID.Sgtins.Count > 0)
            {
                artikelList = _nordicRFID.InitArtikelList(_nordicRFID.Sgtins, out errorString);
            }

            Cursor.Current = Cursors.Default;

            if (errorString != String.Empty)
            {
                Cursor.Current = Cursors.Default;

                MessageBox.Show(errorString, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                return;
            }

            // A failure while reading the tag list shows message 5235 and ends the method.
            List<NordicRFID.Tag> tags = null;

            try
            {
                tags = _nordicRFID.Tags;
            }
            catch (Exception)
            {
                Messages.ZeigeMeldung(5235);
                return;
            }
            
            // Tracks the EANs already handled, so each EAN produces at most one position no matter
            // how many tags carry it.
            List<string> alleEans = new List<string>();

            // artikelList is read with the same index i as tags, so the two lists are expected to
            // line up entry for entry.
            for (int i = 0; i < tags.Count; i++)
            {
                if (! alleEans.Contains(tags[i].Eannummer))
                {
                    Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
                    // Creates a position for the article of the first tag with this EAN. If that
                    // fails, the EAN is still marked as handled and no later tag with it is tried.
                    bool isOk = this.erzeugeBelegPosition(artikelList[i], palette, null, new NVEParser(), artikelList[i].Artikelnummer);
                    if (isOk)
                    {
                        //
                        // alle Tags dieser EAN als Seriennummer an diese Position übergeben.
                        //
                        
                        List<NordicRFID.Tag> tagsBy_Ean = _nordicRFID.GetTagsListByEAN(tags[i].Eannummer);
                        // Every tag with this EAN is added as a serial number, with its tag hex,
                        // to the first reference entry of the newly created position.
                        BelegPositionReferenz belPosRef = this._aktuelleBelegPosition.BelPosReferenzListe[0];
                        for (int k = 0; k < tagsBy_Ean.Count; k++)
                        {
                            belPosRef.NewBelPosRefSN(0, tagsBy_Ean[k].Seriennummer, tagsBy_Ean[k].TagHex, new DateTime(0), 0);
                        }

                        // The quantity is the number of tags with this EAN. For example, five tags
                        // with EAN A and two with EAN B give two positions with quantities 5 and
                        // 2.
                        decimal menge = tagsBy_Ean.Count;
                        SetMenge2Position(ref menge, this._aktuelleBelegPosition);
                        showTab2BelegPos(this._aktuelleBelegPosition);
                        Application.DoEvents();

                        // Proof requirements are set after the serial numbers and the quantity are
                        // in place.
                        this._aktuelleBelegPosition.SetNachweispflicht();
                    }

                    alleEans.Add(tags[i].Eannummer);
                }
            }

            // The tab ends up showing the last position created, or the current one if none was
            // created.
            showTab2BelegPos(this._aktuelleBelegPosition);
            Application.DoEvents();
        }

        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************

        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        private void setPositionPauseBegin()
        {
            // Stamps the current time as the pause start of a position; without a session,
            // document or any positions, nothing is stamped.
            if (this._session == null)
            {
                return;
            }

            if (this._session.aktuellerBeleg == null)
            {
                return;
            }

            if (this._session.aktuellerBeleg.BelPosList.Count == 0)
            {
                return;
            }

            try
            {
                BelegPosition pos = null;
                // The active working position is used first. Without one, the last position in the
                // document's list gets the pause start.
                if (this._aktuelleBelegPosition != null)
                {
                    pos = this._aktuelleBelegPosition;
                }
                else
                {
                    int ix = this._session.aktuellerBeleg.BelPosList.Count - 1;
                    pos = this._session.aktuellerBeleg.BelPosList[ix];
                }

                if (pos == null)
                {
                    return;
                }

                pos.MdeErfassungPauseBeginn = DateTime.Now;
            }
            catch (Exception ex)
            {
                // Errors while stamping are shown as a warning with the method name and do not
                // reach the caller.
                MessageBox.Show("setPositionPauseBegin\n" + ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            }
        }
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************

        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        #region KOMMISSIONIERUNG

        private void initPositionKommissionierungStart()
        {
            // A picking-start position is created only when the document type has an online
            // picking mode other than Keine.
            if (this._session == null)
            {
                return;
            }

            if (this._session.aktuellerBeleg == null)
            {
                return;
            }

            if (this._session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == Enumerations.OnlineModus.Keine)
            {
                return;
            }

            // The new position is typed Kommisionierungbeginn and gets an empty, uninitialised
            // article plus the client's document year.
            BelegPosition position = this._session.aktuellerBeleg.InitBelegPosition();
            position.PosType = Enumerations.POSType.Kommisionierungbeginn;
            position.Artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
            position.BelegJahr = this._mandant.BelegIahr;
            // Marked so it is not kept, and initialised with an all-empty reference entry, so it
            // carries no article, quantity or charge data.
            position.IstPositionNichtBeibehalten = true;
            position.InitBelegPositionReferenz(0, 0, 0, 0, 0, string.Empty, string.Empty, 0, string.Empty, string.Empty, 0, true);
        }

        /// <summary>
        /// Decides whether the target document is printed. Non-Soll documents are set to Nein. Soll
        /// documents are set to Ja only when both a continue mode other than Keiner and an online
        /// picking mode other than Keine are configured; otherwise their flag stays as it was.
        /// </summary>
        private void setZielBelegDrucken()
        {
            if (this._session == null)
            {
                return;
            }

            if (this._session.aktuellerBeleg == null)
            {
                return;
            }

            // The Nein assignment comes before the mode checks, so a non-Soll document is set to
            // Nein even when one of the early returns below applies.
            if (! this._session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                this._session.aktuellerBeleg.ZielbelegDrucken = Enumerations.ZielbelegDrucken.Nein;
            }

            if (this._session.aktuellerBeleg.Belegart.ZielbelegFortsetzenModus == (int) Const.ZielbelegfortsetzenMomosKonst.Keiner)
            {
                return;
            }

            if (this._session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == Enumerations.OnlineModus.Keine)
            {
                return;
            }

            if (!this._session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }

            // This is reached only by Soll documents with both modes configured.
            this._session.aktuellerBeleg.ZielbelegDrucken = Enumerations.ZielbelegDrucken.Ja;
        }
        #endregion --- KOMMISSIONIERUNG
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
        // *******************************************************************************
    }
}
