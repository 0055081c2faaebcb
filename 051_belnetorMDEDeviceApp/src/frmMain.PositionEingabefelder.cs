/*
 * Event handlers for the position-entry panel of the main form: the storage bin field, the
 * article/EAN field, the quantity field, the bin and article search buttons and the pallet-end
 * button. A typical scan runs from the bin field's Validating handler (parse, look up and reject
 * the bin), through the article field's Validating handler (InitPosition), to Enter in the
 * quantity field, which confirms the quantity and usually calls btnPosNeu_Click to store the
 * position. The handlers share _session.aktuellerBeleg, _aktuelleBelegPosition,
 * _aktuelleLagerplatzId and the _artikelBarCode and _mengeBarCode buffers. A long code starting
 * with "00" that is scanned into the wrong field is moved over and validated as article input.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Web.Services.Protocols;
using System.Windows.Forms;
using static belnetor.MDE.Device.App.Enumerations;
using belnetor.Waage.Core;
using Ionic.Zip;
using NORDIC_MHL;
using CultureInfo = System.Globalization.CultureInfo;

namespace belnetor.MDE.Device.App
{
	public partial class frmMain : System.Windows.Forms.Form
	{

		#region "[ Ereignisse ]"

		// -----------------------------------------------------------------
		// REG3 P -> Ausl√∂sen Aufgeben
		// -----------------------------------------------------------------
		private void btnPosPaletteEnde_Click(System.Object sender, System.EventArgs e)
		{

			// Positionen mit nicht bestätigter Menge werden gelöscht
			bool isdelete = _session.aktuellerBeleg.DeletePositionMitNichtBestatigteMenge();
			// When positions with unconfirmed quantities were deleted, the current position
			// reference is dropped and the position tab is redrawn, so nothing still points at a
			// removed entry.
			if (isdelete == true)
			{
				this._istPositionAutoInitCancel = true;
				_aktuelleBelegPosition = null;
				showTab2BelegPos(null);
			}

			BelegPosition Section = null;

			// The panel stays disabled while the three online-picking steps run. Each step gets
			// the previous step's result, and a null result aborts after re-enabling the panel, so
			// every exit path leaves the panel enabled.
			disablePanelBelegPosition();
			Section = initPositionOnlineKommissionierung();
			if (Section == null)
			{
				enablePanelBelegPosition();
				return;
			}

			Section = initPositionOnlineKommisionirungLadungstraeger(Section);
			if (Section == null)
			{
				enablePanelBelegPosition();
				return;
			}


			Section = initPositionOnlineKommisionirungZielLager(Section);
			if (Section == null)
			{
				enablePanelBelegPosition();
				return;
			}

			// For target documents with a continue mode other than AusKeinemBeleg, the target
			// document is continued and the controls are switched. Exceptions from the control
			// changes are only logged, so sending SQL and the rest of the handler still run.
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.ZielbelegFortsetzenModus != Enumerations.ZielbelegFortsetzenMode.AusKeinemBeleg)
			{
				zielBelegFortsetzen();
				try
				{
					changeControlsFuerOnlineKommissionierungMitZielbelegFortsetzen();
					changeControlsFurOnlineProduktion();
					changeControlsFuerDirektProduktion();
					changeControlsFuerOnlineProduktionModusOhneRessourcenliste();
				}
				catch (Exception exc)
				{
					Log.Save("frmMain.btnPosPalette_Click\n " +
							 exc.Message + "\n " +
							 exc.StackTrace + Log.Method + "\n " +
							 Log.Line);
				}
				if (_dbManager.Konfiguration.Settings.Online)
				{
					// The wait cursor covers the synchronous SendSql call and is reset after it.
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
					_dbManager.SendSql();
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
				}
			}


			_showControllOnlineKommissionierung = Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern;
			// The plain online-picking layout applies only when no target-continue mode is set, so
			// it does not override the controls set in the block above.
			if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus != Enumerations.OnlineKommissionierungMode.AusKeinemBeleg && _session.aktuellerBeleg.Belegart.ZielbelegFortsetzenModus == Enumerations.ZielbelegFortsetzenMode.AusKeinemBeleg)
			{
				changeControlsFuerOnlineKommissionierung();
			}

			enablePanelBelegPosition();

			// A new empty position is started before the save check, so the check below sees the
			// cleared position state.
			btnPosNeu_Click(btnPosNeu, null);

			// Uses non-short-circuit & so every operand is read. The save dialog is offered only
			// when no actual or target position remains open and the save button is visible and
			// enabled.
			if (this._session.aktuellerBeleg.Belegart.IstSollBeleg & this._session.aktuellerBeleg.Belegart.MitMeldungBelegschpeichernVorschlag & btnPosBelegSpeichern.Visible & btnPosBelegSpeichern.Enabled & this._aktuelleBelegPosition == null & this._aktuelleBelegPositionSoll == null)
			{
				this.btnBelegSpeichern_Click(this.btnPosBelegSpeichern, null);
			}
		}

		// -----------------------------------------------------------------
		// REG P -> GotFocus: Inhalt selektieren
		// -----------------------------------------------------------------
		private void txtPosLagerplatz_GotFocus(System.Object sender, System.EventArgs e)
		{
			txtPosLagerplatz.SelectAll();
		}

		// -----------------------------------------------------------------
		// REG P -> KeyPress
		// -----------------------------------------------------------------
		private void txtPosLagerplatz_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Only Enter is handled, and only while the position panel is shown and a session
			// exists; all other keys pass through unchanged.
			if (panelBelegPosition.Visible == false)
			{
				return;
			}

			if (e.KeyChar != '\r')
			{
				return;
			}
			if (_session == null)
			{
				return;
			}

			// Moving focus to btnPosNeu lets the bin field's Validating run first. Focus then
			// returns to whichever of bin or article is still empty; only when both are filled is
			// ArtikelFocused called.
			btnPosNeu.Focus();

			if (txtPosLagerplatz.Text.Trim().Equals(""))
			{
				txtPosLagerplatz.Focus();
				return;
			}
			if (txtPosArtikel.Text.Trim().Equals(""))
			{
				txtPosArtikel.Focus();
				return;
			}


			ArtikelFocused();
		}


		// -----------------------------------------------------------------
		// REG P -> Validating
		// -----------------------------------------------------------------
		private void txtPosLagerplatz_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// The pause end is recorded before the focus filter, so it happens even when
			// validation is skipped.
			setPositionPauseEnd();

			// Validation is skipped unless the focus moved to the article, quantity or
			// new-position control or to the form itself, so switching to other controls does not
			// trigger location lookups. Mono raises Validating while the bin field still holds the
			// focus (before the target control gets it), so that state counts as a move as well.
			if (txtPosArtikel.Focused == false & txtPosMenge.Focused == false & btnPosNeu.Focused == false & this.Focused == false & txtPosLagerplatz.Focused == false)
				return;
			// The bin id is reset up front; every failed check below clears both text and id, so
			// later checks see 0.
			_aktuelleLagerplatzId = 0;

			var lpb = txtPosLagerplatz.Text.Trim();
			var artb = txtPosArtikel.Text.Trim();

			// evtl Sonderbehandlung einer Sonder GS1-NVE-nummer anzuwenden
			pruefenSonderNVEnummer(ref lpb);

			// Treats the bin text as a GS1 code when no position is open, the article field is
			// empty, the text is longer than 19 characters and starts with "00". IndexOf with
			// count 2 only looks at index 0, so "00" plus 18 digits (20 characters) qualifies, but
			// "100…" does not.
			if (_aktuelleBelegPosition == null && string.IsNullOrEmpty(artb) && lpb.Length > 19 && lpb.IndexOf("00", 0, 2) != -1)
			{
				txtPosArtikel.Text = lpb;				// direkte GS1 Nummern √ºbernahme
				txtPosLagerplatz.Text = string.Empty;
				var cne = new System.ComponentModel.CancelEventArgs();
				// The code is validated as article input with a local CancelEventArgs, whose
				// result is not used here.
				txtPosEAN_Validating(null, cne);

				bool istCancelBarCode = false;
				// If article validation produced a position and the bin field is still empty, the
				// bin of the position's initialized pallet is used.
				if (_aktuelleBelegPosition != null && string.IsNullOrEmpty(txtPosLagerplatz.Text.Trim()))
				{
					if (_aktuelleBelegPosition.Palette != null && _aktuelleBelegPosition.Palette.IsInitialize && _aktuelleBelegPosition.Palette.LagerPlatzID > 0)
					{
						// direkte G√ºbernahme der GS1 NVE-Lagernummer als LP-Nummer f√ºr das Isolierte System
						txtPosLagerplatz.Text = _aktuelleBelegPosition.Palette.LagerPlatzID.ToString();
						// With Bestandswirkung -1 the pallet bin becomes the origin bin; otherwise
						// it is set as both the bin and the target bin.
						if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
						{
							_aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleBelegPosition.Palette.LagerPlatzID;
						}
						else
						{
							_aktuelleBelegPosition.LagerplatzID = _aktuelleBelegPosition.Palette.LagerPlatzID;
							_aktuelleBelegPosition.ZielLPKennung = _aktuelleBelegPosition.Palette.LagerPlatzID;
						}
					}
					else
					{
						// Abbruch des BarCodeFeldes
						istCancelBarCode = true;
					}
				}
				else
				{
					// Abbruch des BarCodeFeldes
					istCancelBarCode = true;
				}
				// Without a usable pallet bin the handler stops before any normal bin checks run.
				if (istCancelBarCode)
				{
					return;
				}
			}



			// ParseEan returning an empty string leaves the typed text unchanged.
			var parsedLP = _tools.Lagerplatz.ParseEan(txtPosLagerplatz.Text);
			if (parsedLP != string.Empty)
			{
				txtPosLagerplatz.Text = parsedLP;
			}

			// The checks after this use _aktuelleLagerplatzId: blocked bin, forbidden location and
			// then istLagerBestandLehr.
			pruefenLagerPlatz();

			if (istLagerGesperrt(_aktuelleLagerplatzId))
			{
				txtPosLagerplatz.Text = "";
				_aktuelleLagerplatzId = 0;
			}

			if (istLagerortVerboten(_session.aktuellerBeleg.Belegart.VerboteneLagerorte, _aktuelleLagerplatzId))
			{
				txtPosLagerplatz.Text = "";
				_aktuelleLagerplatzId = 0;
			}
			// For incoming documents that are not collective documents, the forbidden
			// target-location list is checked as well.
			if (IsZugang())
			{
				if (IsSammelBeleg() == false)
				{
					if (istLagerortVerboten(_session.aktuellerBeleg.Belegart.VerboteneZilelLagerorte, _aktuelleLagerplatzId))
					{
						txtPosLagerplatz.Text = "";
						_aktuelleLagerplatzId = 0;
					}
				}
			}

			if (istLagerBestandLehr(_aktuelleLagerplatzId) == false)
			{
				txtPosLagerplatz.Text = "";
				_aktuelleLagerplatzId = 0;
			}



			// Eingabe des Artikels wenn der Lagerplatz vorhanden und ein Artikel im Feld ist
			// und noch keine Artikel-Position geladen wurde
			if (_autoSync == true &
				_session != null &&
				txtPosLagerplatz.Text != "" &&
				_aktuelleLagerplatzId != 0 &&
				_aktuelleBelegPosition == null)
			{
				// Auto-loading of an article or pallet runs only with auto sync, a bin id other
				// than 0 and no open position. The document type's mode picks article-to-bin or
				// pallet-to-bin initialization.
				if (_session.aktuellerBeleg.Belegart.ArtikelZuLagerplatzModus == Enumerations.ArtikelZuLagerplatzMode.MitArtikelLagerplatz)
				{
					initArtikelZuLager();
				}
				else if (_session.aktuellerBeleg.Belegart.ArtikelZuLagerplatzModus == Enumerations.ArtikelZuLagerplatzMode.MitPalettenLagerplatz)
				{
					initPalettenZuLager();
				}
			}

			// Eingabe des Artikels wenn der Lagerplatz vorhanden 
			if (_session != null && _session.aktuellerBeleg != null && _session.aktuellerBeleg.Belegart.MitLagerplatzauskunft != LagerplatzAuskunftSettings.OHNE)
			{
				bool fieldCleard = false;

				// initLagerBestand reports whether it cleared the field. SCHALTEN always cancels
				// validation, keeping focus in the bin field; PRUEFEN cancels and empties the
				// field only when it was cleared; ANZEIGEN changes nothing.
				initLagerBestand(out fieldCleard);

				if (_session.aktuellerBeleg.Belegart.MitLagerplatzauskunft == LagerplatzAuskunftSettings.SCHALTEN)
				{
					e.Cancel = true;
				}
				else if (_session.aktuellerBeleg.Belegart.MitLagerplatzauskunft == LagerplatzAuskunftSettings.PRUEFEN)
				{
					if (fieldCleard == true)
					{
						txtPosLagerplatz.Text = string.Empty;
						e.Cancel = true;
					}
				}
				else if (_session.aktuellerBeleg.Belegart.MitLagerplatzauskunft == LagerplatzAuskunftSettings.ANZEIGEN)
				{
				}
			}
			// When positions are not auto-confirmed and quantity entry is enabled, updating the
			// position's bin is left to the quantity step. Otherwise it happens here, and any
			// exception is swallowed.
			if (!_session.aktuellerBeleg.Belegart.IstPositionAutoBestaetigen && txtPosMenge.Enabled)
			{
				return;
			}
			try
			{
				aktualisierenPositionLP();
			}
			catch (Exception)
			{
			}
		}

		// -----------------------------------------------------------------
		// REG P -> Lagerplatz Button
		// -----------------------------------------------------------------
		private void btnPosLagerplatzauswahl_Click(System.Object sender, System.EventArgs e)
		{

			int listRowIndex;
			string lagerplatz = txtPosLagerplatz.Text.Trim();



			// Inventory documents with a recipient and a count list choose from that list's bins.
			// One entry is loaded directly and several open a dialog. With none, nothing is
			// loaded, and the IsInitialize check sees whatever bin was loaded last.
			if (this._session.aktuellerBeleg.Belegart.IstInventur && this._session.aktuellerBeleg.Belegart.MitEmpfaenger && this._session.aktuellerBeleg.KHKIVBeleg.ZaehllisteID != 0)
			{
				var LagerListe = this._session.aktuellerBeleg.KHKIVBeleg.ReadLagerZuZaehlliste(this._session.aktuellerBeleg.KHKIVBeleg.ZaehllisteID, this._tools.Lagerplatz);
				if (LagerListe.Count == 1)
				{
					this._tools.Lagerplatz.ReadLagerPlatzID(LagerListe[0].PlatzID.ToString());
				}
				if (LagerListe.Count > 1)
				{
					listRowIndex = -1;

					var dialogReturnOk = this._tools.Lagerplatz.OpenLagerAuswahlDialog(LagerListe, out listRowIndex);
					if (dialogReturnOk != DialogResult.OK)
					{
						return;
					}
					// listRowIndex is preset to -1, so a dialog that returns OK without a
					// selection also aborts.
					if (listRowIndex == -1)
					{
						return;
					}
					this._tools.Lagerplatz.ReadLagerPlatzID(LagerListe[listRowIndex].PlatzID.ToString());
				}
				if (this._tools.Lagerplatz.IsInitialize == true)
				{
					txtPosLagerplatz.Text = _tools.Lagerplatz.Kurzbezeichnung;
					_aktuelleLagerplatzId = _tools.Lagerplatz.PlatzID;
					this.setStatusText2Inventur();
				}
			}
			else
			{
				// In all other cases the search dialog is used. A result of 0 returns focus to the
				// bin field without changing it.
				listRowIndex = _tools.Lagerplatz.GetLagerSucheDialog(lagerplatz, null);
				if (listRowIndex == 0)
				{
					txtPosLagerplatz.Focus();
					return;
				}
				if (_tools.Lagerplatz.IsInitialize == true)
				{
					txtPosLagerplatz.Text = _tools.Lagerplatz.Kurzbezeichnung;
					_aktuelleLagerplatzId = _tools.Lagerplatz.PlatzID;
				}
				else
				{
					txtPosLagerplatz.Text = "";
					_aktuelleLagerplatzId = 0;
				}
			}


			// Focus returns to the bin field only for a chosen bin. A cleared field keeps focus
			// where it was.
			if (_aktuelleLagerplatzId != 0 && !string.IsNullOrEmpty(txtPosLagerplatz.Text))
			{
				txtPosLagerplatz.Focus();
			}
		}


		// -----------------------------------------------------------------
		// REG P -> EAN-Eingabeteil
		// -----------------------------------------------------------------

		private void txtPosArtikel_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (panelBelegPosition.Visible == false)
			{
				return;
			}



			// Backspace is neither recorded in the scan buffer nor treated as Enter.
			if (e.KeyChar == '\b')
			{
				return;
			}
			if (e.KeyChar != '\r')
			{
				// Ordinary characters are buffered in _artikelBarCode, and processing waits for
				// Enter.
				_artikelBarCode.Append(e.KeyChar);
				return;
			}

			if (_session.aktuellerBeleg == null)
			{
				return;
			}

			// Moving focus away from the article field lets its Validating handler run before
			// ArtikelFocused.
			if (txtPosMenge.Enabled)
			{
				txtPosMenge.Focus();
			}
			else if (btnPosNeu.Visible)
			{
				btnPosNeu.Focus();
			}

			// Checked again because validation triggered by the focus change can hide the panel.
			if (panelBelegPosition.Visible == false)
			{
				return;
			}
			ArtikelFocused();
			if (txtPosArtikel.Text.Trim().Equals("") && txtPosLagerplatz.Focused == false)
			{
				txtPosArtikel.Focus();
			}
			// The scan buffer is replaced after each Enter, so the next scan starts empty.
			_artikelBarCode = null;
			_artikelBarCode = new StringBuilder();
		}

		// -----------------------------------------------------------------
		// REG P -> EAN-Eingabeteil -> Validating
		// -----------------------------------------------------------------
		private void txtPosEAN_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			bool istArtikelVorhanden = false;
			string eingabeArtikelnummer = "";
			bool istInitSuccess = false;

			bool istPalettenModeIstVorher = false;

			if (_session == null)
			{
				return;
			}

			// Validation is skipped while the cancel button has focus, so cancelling never runs
			// article initialization.
			if (btnPosAbbrechen.Focused)
			{
				return;
			}

			_IstPalettenmode = IsPalettenMode();
			// The pallet mode is captured before AutoSwitchMode may change it; it is used at the
			// end to switch back.
			istPalettenModeIstVorher = IsPalettenMode();

			if (txtPosArtikel.Enabled == false)
			{
				return;
			}


			eingabeArtikelnummer = txtPosArtikel.Text.Trim();
			// evtl Sonderbehandlung einer Sonder GS1-NVE-nummer anzuwenden
			pruefenSonderNVEnummer(ref eingabeArtikelnummer);



			// initialisierung der LadungstrŠgerPosition bzw PalettePosition 
			if (initLadungstragerPositionAusBarCode(eingabeArtikelnummer))
			{
				// A barcode recognized as a load-carrier or pallet position ends validation here.
				return;
			}
			setPositionPauseEnd();

			// wenn artikelmit LP dann gehe ins Menge.txtfeld
			initArtikelZuLager(eingabeArtikelnummer, out istArtikelVorhanden);
			// An article found together with its bin is already handled, so no further
			// initialization runs.
			if (istArtikelVorhanden)
			{
				return;
			}

			if (eingabeArtikelnummer == null || eingabeArtikelnummer.Equals(""))
			{
				return;
			}



			AutoSwitchMode(eingabeArtikelnummer);

			// Without an entered bin, InitPosition is not attempted and validation is not
			// cancelled.
			if (!istLPEingegeben())
			{
				return;
			}


			istInitSuccess = InitPosition(eingabeArtikelnummer);
			if (!istInitSuccess)
			{
				// A failed initialization cancels Validating, keeping focus in the article field.
				e.Cancel = true;
			}



			if (!istPalettenModeIstVorher)
			{
				// When pallet mode was off beforehand, it is switched off again. Without a new
				// position, the article label, field width and search button are restored to the
				// plain article layout.
				_konfigurator.Settings.PalettenMode = false;
				if (_aktuelleBelegPosition == null)
				{
					lblPosArtikel.Text = bezeichnungArtikel;
					txtPosArtikel.Size = txtPosLagerplatz.Size;
					btnPosArtikelSuche.Visible = true;
				}
			}

			if (_session == null)
			{
				return;
			}

			if (_session.aktuellerBeleg == null)
			{
				return;
			}

			// Same save suggestion as after pallet end: offered once no actual or target position
			// is open.
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.MitMeldungBelegschpeichernVorschlag && btnPosBelegSpeichern.Visible && btnPosBelegSpeichern.Enabled && _aktuelleBelegPosition == null && _aktuelleBelegPositionSoll == null)
			{
				btnBelegSpeichern_Click(btnPosBelegSpeichern, null);
			}
		}

		/// <summary>
		/// Returns true, so the event counts as passed, when the app is offline or no session,
		/// document or session events exist. When the events fail, the current position, not
		/// necessarily pos, is deleted from the document and cleared.
		/// </summary>
		private bool executeEvents(BelegPosition pos, string controlEvent, SqlParameter externParameter)
		{
			if (!_konfigurator.Settings.Online)
			{
				return true;
			}
			if (_session == null)
			{
				return true;
			}
			if (_session.aktuellerBeleg == null)
			{
				return true;
			}
			if (_session.SessionEvents == null)
			{
				return true;
			}


			bool eventOk = _session.SessionEvents.ExecuteEvents(pos, controlEvent, externParameter);
			if (!eventOk)
			{
				if (_aktuelleBelegPosition != null)
				{
					_session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
					_aktuelleBelegPosition = null;
				}

			}
			return eventOk;
		}


		// Ereigniss wenn das Event nicht √ºber ctlSessionEvent ausgel√∂st wird
		private bool executeEvents2(BelegPosition pos, string controlEvent, SqlParameter externParameter)
		{
			// Unlike executeEvents, the online flag is read from _dbManager's configuration, and a
			// failed event leaves the current position in place.
			if (!_dbManager.Konfiguration.Settings.Online)
			{
				return true;
			}
			if (_session == null)
			{
				return true;
			}
			if (_session.aktuellerBeleg == null)
			{
				return true;
			}
			if (_session.SessionEvents == null)
			{
				return true;
			}

			bool eventOk = _session.SessionEvents.ExecuteEvents(pos, controlEvent, externParameter);
			return eventOk;
		}

		// -----------------------------------------------------------------
		// REG P -> Buton Artikel Suchen
		// -----------------------------------------------------------------
		private void btnArtikelSuche_Click(System.Object sender, System.EventArgs e)
		{
			var Artikelsuche = new Artikel(_dbManager, _tools, _mandantId, true);
			string eingabeArtikelnummer;
			// The dialog returns the chosen article number through the out parameter.
			Artikelsuche.GetArtikelnummerSucheDialog(out eingabeArtikelnummer);
			GC.Collect();

			// A chosen number is put into the article field and focused for validation. Otherwise
			// the position tab is redrawn with no position.
			if (eingabeArtikelnummer != string.Empty)
			{
				txtPosArtikel.Text = eingabeArtikelnummer;
				txtPosArtikel.SelectAll();
				txtPosArtikel.Focus();
				return;
			}

			this.showTab2BelegPos(null);
		}

		#region "[ PositionMengeTextfeld-Ereignisse ]"

		// -----------------------------------------------------------------
		// REG P -> Menge
		// -----------------------------------------------------------------
		private void txtPosMenge_GotFokus(System.Object sender, System.EventArgs e)
		{
			// Each time the quantity field gets focus, the quantity scan buffer starts empty and
			// the text is selected for overwriting.
			_mengeBarCode = null;
			_mengeBarCode = new StringBuilder();
			txtPosMenge.SelectAll();
		}
		private void txtPosMenge_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (panelBelegPosition.Visible == false)
			{
				return;
			}

			decimal menge = 0;

			// Every key except Enter, including backspace, is buffered, and processing waits for
			// Enter.
			if (e.KeyChar != '\r')
			{
				_mengeBarCode.Append(e.KeyChar);
				return;
			}
			if (_aktuelleBelegPosition != null)
			{
				// The quantity is marked confirmed as soon as Enter is pressed, before parsing or
				// any check below.
				_aktuelleBelegPosition.IstMengeBestaetigt = true;
			}
			btnPosNeu.Focus();
			// A one-shot cancel flag consumes this Enter and keeps focus in the quantity field.
			if (_menge_enter_KeyPress_Cancel)
			{
				_menge_enter_KeyPress_Cancel = false;
				txtPosMenge.SelectAll();
				txtPosMenge.Focus();
				return;
			}

			if (_aktuelleBelegPosition == null)
			{
				return;
			}
			if (txtPosMenge.Text.Trim() == string.Empty)
			{
				txtPosMenge.Focus();
				return;
			}


			if (_aktuelleBelegPosition != null)
			{

				try
				{
					if (txtPosMenge.Text.Trim() != string.Empty)
					{
						// decimal.Parse uses the current culture; unparsable text is caught,
						// selected and refocused. With zero quantities not allowed, "0" or "-2"
						// only clears the buffer and nothing is added.
						menge = decimal.Parse(txtPosMenge.Text.Trim());

						bool isNullMengenErlaubt = false;
						if (this._session != null && this._session.aktuellerBeleg != null)
						{
							isNullMengenErlaubt = this._session.aktuellerBeleg.Belegart.IstNullMengenErlaubt;
						}

						if (menge <= 0 && !isNullMengenErlaubt)
						{
							_mengeBarCode = null;
							_mengeBarCode = new StringBuilder();
							return;
						}
					}
				}
				catch (Exception ex)
				{
					txtPosMenge.SelectAll();
					txtPosMenge.Focus();
					return;
				}
			}



			// When IstMengeGeandert(menge) returns true, the handler ends here without adding a
			// position or clearing the buffer.
			if (this._aktuelleBelegPosition == null || this._aktuelleBelegPosition.IstMengeGeandert(menge) == false)
			{

				// REG P -> Button Objektdetails
				if (this._aktuelleBelegPosition != null)
				{
					// If the details form is shown, entry stays in the quantity field instead of
					// adding.
					if (this._aktuelleBelegPosition.ShowDetailsForm() == true)
					{
						txtPosMenge.Focus();
						return;
					}
				}



				// Position wird im Anschluss diektkt hinzugef√ºgt
				if (txtPosMenge2.Enabled)
				{
					// With the second quantity field enabled, focus moves there and no position is
					// added yet.
					txtPosMenge2.Focus();
				}
				else
				{
					// In the virtual-production list modes, PPS documents that are not target
					// documents are resolved; all others add a new position.
					if (this.btnPosNeu.Visible & this.btnPosAufloesenOnlineProduktion.Visible && (this._session.aktuellerBeleg.Belegart.OnlineProduktionModus == Enumerations.OnlineProduktionMode.AuflistenVirtuelleProdAusReplica || this._session.aktuellerBeleg.Belegart.OnlineProduktionModus == Enumerations.OnlineProduktionMode.AuflistenVirtuelleProdAusMasterDB))
					{
						if (this._session.aktuellerBeleg.Belegart.IstPPS && this._session.aktuellerBeleg.Belegart.IstSollBeleg == false)
						{
							this.btnPosAufloesen_Click(this.btnPosNeu, null);
						}
						else
						{
							this.btnPosNeu_Click(this.btnPosNeu, null);
						}
					}
					// Artikel in die Ressource hinzuf√ºgen 
					else if (this.btnPosNeu.Visible & this.btnPosAufloesenOnlineProduktion.Visible && this._session.aktuellerBeleg.Belegart.OnlineProduktionModus == Enumerations.OnlineProduktionMode.MitFertigmeldungEinerRessource && this._session.aktuellerBeleg.ResourcePosition == null)
					{
						// In resource-completion mode without a resource position, the article is
						// resolved into a resource first.
						this.btnPosAufloesen_Click(this.btnPosNeu, null);
					}
					else if (this.btnPosNeu.Visible && this._session.aktuellerBeleg.Belegart.Bestandswirkung == 1 && this.IsLagerUmbuchung() == false)
					{
						// Both remaining branches add the position with btnPosNeu_Click whenever
						// that button is visible.
						this.btnPosNeu_Click(this.btnPosNeu, null);
					}
					else if (this.btnPosNeu.Visible)
					{
						this.btnPosNeu_Click(this.btnPosNeu, null);
					}

				}

			}
			else
			{
				return;
			}

			_mengeBarCode = null;
			_mengeBarCode = new StringBuilder();
			if (_session == null)
			{
				return;
			}

			if (_session.aktuellerBeleg == null)
			{
				return;
			}

			if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.MitMeldungBelegschpeichernVorschlag && btnPosBelegSpeichern.Visible && btnPosBelegSpeichern.Enabled && _aktuelleBelegPosition == null && _aktuelleBelegPositionSoll == null)
			{
				btnBelegSpeichern_Click(btnPosBelegSpeichern, null);
			}
		}

		#endregion

		#endregion
		/// <summary>
		/// Handles a long "00" code scanned into the quantity field while an article position is
		/// open. The open position is deleted and the code is re-validated as article input. Unlike
		/// the bin field's length &gt; 19 check, 19 characters already qualify here.
		/// </summary>
		private bool istVEinMengefeldInArtikelPosition(string eingabe)
		{
			if (string.IsNullOrEmpty(eingabe.Trim()))
			{
				return false;
			}
			if (_aktuelleBelegPosition == null)
			{
				return false;
			}
			if (_aktuelleBelegPosition.Typ != Enumerations.PositionTyp.Artikel)
			{
				return false;
			}
			if (eingabe.Length < 19)
			{
				return false;
			}
			if (eingabe.IndexOf("00", 0, 2) == -1)
			{
				return false;
			}


			_session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
			_aktuelleBelegPosition = null;
			showTab2BelegPos(null);

			txtPosArtikel.Text = eingabe;
			var cne = new System.ComponentModel.CancelEventArgs();
			txtPosEAN_Validating(null, cne);

			return true;
		}

		/// <summary>
		/// For an open VE position, a long "00" code closes that position first. Menge2Display is
		/// written as the quantity and validated, the position is added, and the code is then
		/// validated as new article input. Returns true even if those validations cancelled.
		/// </summary>
		private bool istVEinMengefeldInVEPosition(string eingabe)
		{
			if (string.IsNullOrEmpty(eingabe.Trim()))
			{
				return false;
			}
			if (_aktuelleBelegPosition == null)
			{
				return false;
			}
			if (_aktuelleBelegPosition.Typ != Enumerations.PositionTyp.VE)
			{
				return false;
			}
			if (eingabe.Length < 19)
			{
				return false;
			}
			if (eingabe.IndexOf("00", 0, 2) == -1)
			{
				return false;
			}


			decimal menge1 = _aktuelleBelegPosition.Menge2Display;
			// "G0" writes the value without a fixed number of decimals before
			// txtPosMenge_Validating parses it.
			txtPosMenge.Text = menge1.ToString("G0");
			System.ComponentModel.CancelEventArgs e = new System.ComponentModel.CancelEventArgs();
			txtPosMenge_Validating(txtPosMenge, e);

			btnPosNeu_Click(null, null);
			txtPosArtikel.Text = eingabe;

			System.ComponentModel.CancelEventArgs ne = new System.ComponentModel.CancelEventArgs();
			txtPosEAN_Validating(null, ne);


			return true;
		}
	}
}
