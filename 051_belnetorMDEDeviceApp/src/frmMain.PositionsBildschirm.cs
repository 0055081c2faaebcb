/*
 * Fills the document-position screen of the main form for the current document held in the
 * session. showTab2BelegPos switches to the position panel, sets captions and labels, and clears
 * every field. For a null position it prepares an empty entry and picks the first focused field
 * from the document type's flags (target document, inventory, stock movement, picking, free
 * document); for an existing position it hands over to positionTabFuellen. Both paths then run the
 * mode-specific control adjustments, the position counter and the status text. All methods read
 * the shared _session.aktuellerBeleg and its Belegart, and showTab2BelegPos also resets
 * _aktuelleBelegPosition for a new entry.
 */
using System;
using System.Windows.Forms;
using static belnetor.MDE.Device.App.Konfigurator;
using System.Drawing;

namespace belnetor.MDE.Device.App
{
	public partial class frmMain : System.Windows.Forms.Form
	{
		#region Tab Belegposition

		/// <summary>
		/// belPos == null ==>  wird aus OnKommi aufgerufen wenn ein Positionswechsel immer als ersten Schritt durchgeführt wird.
		/// </summary>
		/// <param name="belPos"></param>
		private void showTab2BelegPos(BelegPosition belPos)
		{
			//kurzes sicherstellen Tab Position ist initialize
			if (_session == null) return;
			if (_session.aktuellerBeleg == null) return;

			// The panel is switched before anything is filled. The DoEvents after it lets queued
			// messages run, so the session and document are checked again right after it.
			showPanel(panelBelegPosition);

			System.Windows.Forms.Application.DoEvents(); // wartet das der panelwechsel zuende ist

			if (_session == null) return;
			if (_session.aktuellerBeleg == null) return;

			Text = _session.aktuellerBeleg.Belegart.Bezeichnung;
			loadMandantKuerzel(_session.aktuellerBeleg.Belegart.Bezeichnung);

			// Only enables the location input and its picker when the document type allows
			// changing the location; nothing in this method disables them otherwise.
			if (_session.aktuellerBeleg.Belegart.IstLagerplatzAenderbar)
			{
				txtPosLagerplatz.Enabled = true;
				btnPosLagerplatzauswahl.Enabled = true;
			}

			// In pallet mode the entry field takes a packing unit, so it gets the VE label and the
			// width of the VE template box; otherwise it gets the article label, the location box
			// width and a visible search button. OnlineProduktionModus 3 overrides the label: with
			// a resource position it is bezeichnungMAArtVE, without one bezeichnungFMArtikel.
			if (IsPalettenMode())
			{
				lblPosArtikel.Text = bezeichnungVE;
				txtPosArtikel.Size = txtVE_temp.Size;
				//Online-Produktionsmodus
				if ( (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != 0) && (_session.aktuellerBeleg.ResourcePosition != null))
				{
					// The enclosing condition already requires a ResourcePosition, so in pallet
					// mode only the MAArtVE label can be chosen here.
					if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition != null))
					{
						lblPosArtikel.Text = bezeichnungMAArtVE;
					}
					else if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition == null))
					{
						lblPosArtikel.Text = bezeichnungFMArtikel;
					}
				}
			}
			else
			{
				lblPosArtikel.Text = bezeichnungArtikel;
				if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition != null))
				{
					lblPosArtikel.Text = bezeichnungMAArtVE;
				}
				else if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition == null))
				{
					lblPosArtikel.Text = bezeichnungFMArtikel;
				}
				txtPosArtikel.Size = txtPosLagerplatz.Size;
				btnPosArtikelSuche.Visible = true;
			}

			//Bei Vorschlagsbelegen muss bei Rückgabe geändert werden vorbereitung für Fiori
			if (_session.aktuellerBeleg.Belegart.MengeAenderbarModus == 0)
			{
				// MengeAenderbarModus 0 locks the quantity and any other value unlocks it;
				// positionTabFuellen applies the same rule again for a loaded position.
				txtPosMenge.Enabled = false;
			}
			else
			{
				txtPosMenge.Enabled = true;
			}

			// Every field is emptied so no value of the previously shown position remains. The
			// second quantity box is hidden here and only reappears when positionTabFuellen finds
			// a colli count.
			txtPosArtikel.Text = "";
			lblPosInfo1.Text = "";
			lblPosInfo2.Text = "";
			lblPosInfo3.Text = "";
			lblPosInfo4.Text = "";
			txtPosMenge.Text = "";
			txtPosMenge2.Text = "";
			lblPosMengeneinheit.Text = "";
			lblPosRestMengePos.Text = "";
			lblPosBelegPosMege.Text = "";

			txtPosMenge2.Enabled = false;
			txtPosMenge2.Visible = false;

			lblPosRestColliPos.Text = "";

			// White is the default background; positionTabFuellen recolours the panel from a
			// non-zero FarbeID.
			panelBelegPosition.BackColor = Color.White;
			setPositionLabelBackColor();                //Position
			// The wait cursor stays on until the end of the method, where it is set back to
			// Default.
			Cursor.Current = Cursors.WaitCursor;
			Menu = belegPosMenu;
			setMenu2BelegArt();
			this.Text = _session.aktuellerBeleg.Belegart.Bezeichnung;
			loadMandantKuerzel(_session.aktuellerBeleg.Belegart.Bezeichnung);
			loadSpeicherStatusInfoInBelPosTab();

			// The last of these calls takes belPos by ref and may replace it, so the null test
			// further down decides on the possibly changed value.
			fillBelPosTab2SollBeleg(belPos);
			fillBelPosTab2DirektProduction(belPos);
			positionAutoInitZuVorgeschlageneSollPosition(ref belPos);

			// Checked again because the calls above run between the earlier checks and this point.
			if (_session == null) return;
			if (_session.aktuellerBeleg == null) return;

			// Null means a new, empty position: the previous current position is dropped after the
			// location stock data held on its article is cleared, and the article entry is opened
			// again.
			if (belPos == null)  //neuer Position
			{
				if ((_aktuelleBelegPosition != null) && (_aktuelleBelegPosition.Artikel != null))
				{
					_aktuelleBelegPosition.Artikel.ClearLagerplatzbestaende();
				}
				_aktuelleBelegPosition = null;

				txtPosArtikel.Enabled = true;
				if (IsPalettenMode() == false)
				{
					btnPosArtikelSuche.Enabled = true;
				}

				// Focus rules for target documents, the same in pallet and non-pallet mode. With a
				// suggested location the article field gets focus. With Lagerplatzfortfuehren the
				// location gets focus only while it is empty. With
				// LagerAusBestandauskunftUbernemen the article gets focus only if the target
				// position's article is initialized and has SelectedLager > 0. In every other case
				// the location is cleared and focused.
				if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
				{
					if (IsPalettenMode())
					{
						if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
						{
							this.Focus();
							txtPosArtikel.Focus();
						}
						else if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren == true)
						{
							if (txtPosLagerplatz.Text == "")
							{
								this.Focus();
								txtPosLagerplatz.Text = "";
								txtPosLagerplatz.Focus();
							}
							else
							{
								this.Focus();
								txtPosArtikel.Focus();
							}
						}
						else if (_konfigurator.Settings.LagerAusBestandauskunftUbernemen)//4. Im Systemparameter kann jetzt gesetzt werden ob der Lagerplatz aus der Bestandsauskunft ubernommen werden soll.
						{
							// Example: an initialized target article with SelectedLager 0 fails
							// the test, so the location is cleared and receives focus.
							if (_aktuelleBelegPositionSoll != null && _aktuelleBelegPositionSoll.Artikel.IsInitialize && _aktuelleBelegPositionSoll.Artikel.SelectedLager > 0)
							{   //4. ist ein Artikel im Soll und ist ein Lagerplatz ausgewählt
								this.Focus();
								txtPosArtikel.Focus();
							}
							else
							{
								this.Focus();
								txtPosLagerplatz.Text = "";
								txtPosLagerplatz.Focus();
							}
						}
						else
						{
							this.Focus();
							txtPosLagerplatz.Text = "";
							txtPosLagerplatz.Focus();
						}
					}
					else
					{
						if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
						{
							this.Focus();
							txtPosArtikel.Focus();
						}
						else if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren == true)
						{
							if (txtPosLagerplatz.Text == "")
							{
								this.Focus();
								txtPosLagerplatz.Text = "";
								txtPosLagerplatz.Focus();
							}
							else
							{
								this.Focus();
								txtPosArtikel.Focus();
							}
						}
						else if (_konfigurator.Settings.LagerAusBestandauskunftUbernemen)//4. Im Systemparameter kann jetzt gesetzt werden ob der Lagerplatz aus der Bestandsauskunft ubernommen werden soll.
						{
							if (_aktuelleBelegPositionSoll != null && _aktuelleBelegPositionSoll.Artikel.IsInitialize && _aktuelleBelegPositionSoll.Artikel.SelectedLager > 0)
							{   //4. ist ein Artikel im Soll und ist ein Lagerplatz ausgewählt
								this.Focus();
								txtPosArtikel.Focus();
							}
							else
							{
								this.Focus();
								txtPosLagerplatz.Text = "";
								txtPosLagerplatz.Focus();
							}
						}
						else
						{
							this.Focus();
							txtPosLagerplatz.Text = "";
							txtPosLagerplatz.Focus();
						}
					}
				}
				else if (_session.aktuellerBeleg.Belegart.IstInventur == true)
				{
					// Inventory focus is chosen by posbildschirmFurInventur.
					posbildschirmFurInventur();
				}
				else if (IsLagerBewegung())
				{
					// Rebookings and plain stock movements choose their focus separately. With a
					// suggested location the article field then gets focus, overriding whatever
					// the helper chose.
					if (IsLagerUmbuchung())
					{
						posbildschirmFurLagerUmbuchung();
					}
					else
					{
						posbildschirmFurLagerBewegung();
					}
					if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
					{
						txtPosArtikel.Focus();
					}
				}
				else if (_session.aktuellerBeleg.Belegart.IstKommissionierung && IsPalettenMode() == false)
				{
					// Picking is handled here only outside pallet mode. A picking document in
					// pallet mode falls through to the next test and is treated like a free
					// document when it is not a target document.
					posbildschirmFuerKommissionierung();
				}
				else if (_session.aktuellerBeleg.Belegart.IstSollBeleg == false)
				{
					// For free documents a suggested location also clears the location text before
					// the article is focused, unlike the target-document rules.
					if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
					{
						this.Focus();
						txtPosLagerplatz.Text = "";
						txtPosArtikel.Focus();
					}
					else if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren == true)
					{
						if (txtPosLagerplatz.Text == "")
						{
							this.Focus();
							txtPosLagerplatz.Text = "";
							txtPosLagerplatz.Focus();
						}
						else
						{
							this.Focus();
							txtPosArtikel.Focus();
						}
					}
					else
					{
						this.Focus();
						txtPosLagerplatz.Text = "";
						txtPosLagerplatz.Focus();
					}
				}
				// For rebookings the destination location is shown whichever branch chose the
				// focus.
				if (IsLagerUmbuchung())
				{
					showZielLagerPlatz2Umbuchung(belPos);
				}
			}
			else
			{
				// An existing position is loaded into the controls.
				positionTabFuellen(belPos);
			}
			// These adjustments run after both paths, so they can override the enabled and visible
			// states set above.
			changeControlsFurPalettenFreigabe();
			changeControlsFuerOnlineKommissionierung();
			changeControlsFuerOnlineKommissionierungMitZielbelegFortsetzen();
			changeControlsFurOnlineProduktion();
			changeControlsFuerDirektProduktion();
			changeControlsFuerOnlineProduktionModusOhneRessourcenliste();
			
			loadPositionCount();
			
			setStatusText();
			System.Windows.Forms.Application.DoEvents();
			Cursor.Current = Cursors.Default;
			// The Default cursor is set between two DoEvents calls, so pending focus and paint
			// messages are handled on both sides of the reset.
			System.Windows.Forms.Application.DoEvents(); //ohne das gibt es einen Focusfehler
		}

		/// <summary>
		/// Shows free physical memory on the position tab, except on desktop Windows (Win32NT),
		/// where it returns at once and leaves the label as it was. dwAvailPhys is divided by 1024
		/// into whole KB and then by 1024 into MB with two decimals. Example: 20,971,520 bytes
		/// gives 20480 KB and "20.00 MB", shown in blue because 20480 &gt; 10000. At 10000 KB
		/// (about 9.77 MB) or less the text turns red.
		/// </summary>
		private void loadSpeicherStatusInfoInBelPosTab()
		{
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
				return;
			}
			lblPosSpeicherStatus.Visible = true;
			Tools.MemoryStatus._MEMORYSTATUS status;
			int FreeMemory = 0;

			status = Tools.MemoryStatus.GetGlobalMemoryStatus();
			FreeMemory = status.dwAvailPhys / 1024;
			decimal mb = decimal.Divide(FreeMemory, 1024);
			// The label template comes from the String(346) call, and string.Format inserts the MB
			// figure into it.
			string text = "*".String(346).String;
			text = string.Format(text, mb.ToString("0.00") + " MB");

			lblPosSpeicherStatus.Text = text;
			if (FreeMemory > 10000)
			{
				lblPosSpeicherStatus.ForeColor = Color.Blue;
			}
			else
			{
				lblPosSpeicherStatus.ForeColor = Color.Red;
			}
		}

		/// <summary>
		/// Shows "current/total" for the list in use: the document's BelPosList, or the resource
		/// position's BelPosSubPosListe when ResourcePosition is set. With no current position the
		/// index is the list count, so a new entry after 5 positions shows "6/5". An existing
		/// position shows its Index + 1, e.g. Index 0 gives "1/5". _session itself must be
		/// non-null; only the document is checked.
		/// </summary>
		private void loadPositionCount()
		{
			if (_session.aktuellerBeleg == null)
			{
				return;
			}

			int index;
			int count;

			if (_session.aktuellerBeleg.ResourcePosition == null)
			{
				if (_aktuelleBelegPosition != null)
				{
					index = _aktuelleBelegPosition.Index;
				}
				else
				{
					index = (_session.aktuellerBeleg.BelPosList.Count);
				}
				count = _session.aktuellerBeleg.BelPosList.Count;
			}
			else
			{
				if (_aktuelleBelegPosition != null)
				{
					index = _aktuelleBelegPosition.Index;
				}
				else
				{
					index = (_session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe.Count);  
				}
				count = _session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe.Count;
			}

			lblPosBelegPosMege.Text = (index + 1) + "/" + count;
		}

		/// <summary>
		/// Target documents enable both the details and paging menu entries. OnlineProduktionModus
		/// 2 enables only paging, and only when a resource position exists. All other documents
		/// disable both. _session.aktuellerBeleg must be set.
		/// </summary>
		private void setMenu2BelegArt()
		{
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				this.BelPosSollbelegDetails.Enabled = true;
				this.BelPosMenuBlattern.Enabled = true;
			}
			else
			{
				if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 2)
				{
					this.BelPosSollbelegDetails.Enabled = false;
					this.BelPosMenuBlattern.Enabled = false;
					if (_session.aktuellerBeleg.ResourcePosition != null)
					{
						this.BelPosMenuBlattern.Enabled = true;
					}
				}
				else
				{
					this.BelPosSollbelegDetails.Enabled = false;
					this.BelPosMenuBlattern.Enabled = false;
				}
			}
		}

		/// <summary>
		/// Chooses the first focus for a new inventory position. A suggested location sends focus
		/// to the article. With Lagerplatzfortfuehren an empty location gets focus and a filled one
		/// sends focus to the article. With a receiver, a location text without the ";0;0;0" marker
		/// is cleared and focused, and one containing it goes to the article. Otherwise focus
		/// depends only on whether the location is empty.
		/// </summary>
		private void posbildschirmFurInventur()
		{
			if (_session.aktuellerBeleg.Belegart.IstInventur == true)
			{

				if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
				{
					txtPosArtikel.Focus();
				}
				else if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren == true)
				{
					if (txtPosLagerplatz.Text.Trim().Equals(""))
					{
						txtPosLagerplatz.Focus();
					}
					else
					{
						txtPosArtikel.Focus();
					}
				}
				else if (mitEmpfaenger())
				{
					if (txtPosLagerplatz.Text.Trim().IndexOf(";0;0;0") == -1) //ABKommi Empfänger fix ;0;0;0
					{
						txtPosLagerplatz.Text = "";
						txtPosLagerplatz.Focus();
					}
					else if (txtPosLagerplatz.Text.Trim().Equals(""))
					{
						txtPosLagerplatz.Focus();
					}
					else
					{
						txtPosArtikel.Focus();
					}
				}

				else
				{
					if (txtPosLagerplatz.Text.Trim().Equals(""))
					{
						txtPosLagerplatz.Focus();
					}
					else
					{
						txtPosArtikel.Focus();
					}
				}
			}
		}

		/// <summary>
		/// Focus for rebookings depends on Bestandswirkung. For 1 (receipt), target documents
		/// select the location and pallet or free documents mostly go to the article. For -1
		/// outside pallet mode, and for 0 on a collective document, an empty location gets focus,
		/// otherwise the article. For 0 outside pallet mode the location is focused and cleared
		/// unless Lagerplatzfortfuehren. Any remaining case keeps or clears the location by the
		/// same flag, focusing location or article respectively.
		/// </summary>
		private void posbildschirmFurLagerUmbuchung()
		{
			if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)		//Zugang in den Lagerbestand
			{
				if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
				{
					// The whole location text is selected, so a new scan replaces the shown
					// location instead of appending to it.
					txtPosLagerplatz.SelectAll();
					txtPosLagerplatz.Focus();
				}
				else if (IsPalettenMode())
				{
					if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren)
					{
						txtPosArtikel.Focus();
					}
					else
					{
						txtPosLagerplatz.Text = "";
						txtPosArtikel.Focus();
					}
				}
				else
				{
					if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
					{
						txtPosLagerplatz.Text = "";
						txtPosArtikel.Focus();
					}
					else if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren == true)
					{
						txtPosArtikel.Focus();
					}
					else
					{
						txtPosLagerplatz.Text = "";
						txtPosLagerplatz.Focus();
					}
				}
			}
			else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1 && (IsPalettenMode() == false))		//Abgang aus den Lagerbestand
			{
				if (txtPosLagerplatz.Text.Trim().Equals(""))
				{
					txtPosLagerplatz.Focus();
				}
				else
				{
					txtPosArtikel.Focus();
				}
			}
			else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 0 && _session.aktuellerBeleg.Belegart.IstSammelbeleg)
			{
				if (txtPosLagerplatz.Text.Trim() == string.Empty)
				{
					txtPosLagerplatz.Focus();
				}
				else
				{
					txtPosArtikel.Focus();
				}
			}
			else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 0 && (IsPalettenMode() == false))		//Umlagerung
			{
				if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren)
				{
					txtPosLagerplatz.Focus();
				}
				else
				{
					txtPosLagerplatz.Text = "";
					txtPosLagerplatz.Focus();
				}
			}
			else
			{
				if (_session.aktuellerBeleg.Belegart.Lagerplatzfortfuehren)
				{
					txtPosLagerplatz.Focus();
				}
				else
				{
					txtPosLagerplatz.Text = "";
					txtPosArtikel.Focus();
				}
			}
		}

		/// <summary>
		/// The location is cleared unless the document is collective and not in pallet mode. A
		/// filled location therefore reaches the else branch only for collective documents outside
		/// pallet mode. For an empty location, issues go to the article in pallet mode and to the
		/// location otherwise. Collective or suggested-location documents go to the article, and
		/// the rest go to the location.
		/// </summary>
		private void posbildschirmFurLagerBewegung()
		{
			if (IsLagerBewegung())
			{
				if (IsSammelBeleg() == false || IsPalettenMode() == true)// IsPalettenMode() wg. Vorschlag Lagerplatz
				{
					txtPosLagerplatz.Text = "";
				}

				if (txtPosLagerplatz.Text.Trim().Equals(""))
				{
					if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1 && IsPalettenMode())
					{
						this.Focus();
						txtPosArtikel.Focus();
					}
					else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1 && (IsPalettenMode() == false))		//Abgang aus den Lagerbestand
					{
						this.Focus();
						txtPosLagerplatz.Focus();
					}
					else if(IsSammelBeleg() || _session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
					{
						this.Focus();
						txtPosArtikel.Focus();
					}
					else
					{
						this.Focus();
						txtPosLagerplatz.Focus();
					}
				}
				else
				{
					//Wenn wir einen Sammelbeleg bearbeiten und der Lagerplatz korrekt eingelesen pder per Hand eingetragen ist dann soll an die Artikelnummer gesprungen werden.
					if (IsSammelBeleg())
					{
						// A receipt (Bestandswirkung 1) keeps focus on the filled location, issues
						// and other cases move to the article.
						if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
						{
							this.Focus();
							txtPosLagerplatz.Focus();// weil in der Artikelsuche mit dem Lagerplatz nichts passiert 
						}
						else
						{
							this.Focus();
							txtPosArtikel.Focus();
						}
					}
					else
					{
						this.Focus();
						txtPosArtikel.Focus();
					}
				}
			}
		}

		/// <summary>
		/// Kommissionierung: Bei einer Bearbeitungssperre wird der Lagerplatz einer geparkten fremden Position angezeigt. 
		///					  Nachdem die Position bei normaler Kommissionierung zugebucht wird, darf nicht in den Lagerplatz gesprungen werden, 
		///					  da noch nicht alles reserviert ist.
		/// </summary>
		private void posbildschirmFuerKommissionierung()
		{
			// Pallet mode leaves focus unchanged; showTab2BelegPos only calls this method outside
			// pallet mode anyway.
			if (IsPalettenMode() == true)
			{
				return;
			}

			txtPosLagerplatz.Focus();
		}

		/// <summary>
		/// belPos == null ==> wird von OnKommi aufgerufen bei Rückruf zuBucheBelegPosition()
		/// belPos!= null ==> liest Positiondaten in GUI
		/// </summary>
		/// <param name="belPos"></param>
		private void positionTabFuellen(BelegPosition belPos)
		{
			if (belPos == null)
			{
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			
			//Bei Vorschlagsbelegen muss bei Rückgabe geändert werden vorbereitung für Fiori
			if (_session.aktuellerBeleg.Belegart.MengeAenderbarModus == 0)
			{
				txtPosMenge.Enabled = false;
			}
			else
			{
				txtPosMenge.Enabled = true;
			}

			//Mobile Back Order Management: Wir müssen den Lagerplatz sperren wenn fremde Positionen in Bearbeitung sind.
			if (_session.aktuellerBeleg.Belegart.ScanModus != 0 && !belPos.SaveZulassig)
			{
				// A scan mode together with a position that may not be saved locks location,
				// quantity and picker. Nothing in this method enables the location or picker
				// again.
				txtPosLagerplatz.Enabled = false;
				txtPosMenge.Enabled = false;
				btnPosLagerplatzauswahl.Enabled = false;
			}
			
			// The counter is set before the location list is filled.
			loadPositionCount();

			// The location list is filled first and then checked by pruefenLagerPlatz, before the
			// article field is set.
			positionTabFuellenLagerPlatz(belPos); //liste füllen und num Position wechseln
			pruefenLagerPlatz();

			// Article positions show the article number, followed by ":" and the AuspraegungID
			// when it is not 0, e.g. "A100" with ID 3 gives "A100:3". Other types show the NVE in
			// the VE-sized box and hide the search button.
			if (belPos.Typ == Enumerations.PositionTyp.Artikel)
			{
				lblPosArtikel.Text = bezeichnungArtikel;
				txtPosArtikel.Size = txtPosLagerplatz.Size;
				btnPosArtikelSuche.Visible = true;
				if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition != null))
				{
					lblPosArtikel.Text = bezeichnungMAArtVE;
				}
				else if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition == null))
				{
					lblPosArtikel.Text = bezeichnungFMArtikel;
				}
				if (belPos.AuspraegungID == 0)
				{
					txtPosArtikel.Text = belPos.Artikelnummer;
				}
				else
				{
					txtPosArtikel.Text = belPos.Artikelnummer + ":" + belPos.AuspraegungID.ToString();
				}
			}
			else
			{
				lblPosArtikel.Text = bezeichnungVE;
				if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition != null))
				{
					lblPosArtikel.Text = bezeichnungMAArtVE;
				}
				else if ((_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3) && (_session.aktuellerBeleg.ResourcePosition == null))
				{
					lblPosArtikel.Text = bezeichnungFMArtikel;
				}
				btnPosArtikelSuche.Visible = false;
				txtPosArtikel.Size = txtVE_temp.Size;
				txtPosArtikel.Text = belPos.NVE.ToString();
			} 

			// A loaded position keeps its article or unit; only other fields stay editable.
			txtPosArtikel.Enabled = false;
			btnPosArtikelSuche.Enabled = false;

			// PosType 1000, 1001 and 1002 and mixed pallets lock the quantity regardless of the
			// MengeAenderbarModus result above.
			if (belPos.PosType == 1000)	//Positionen aus nachgelagerter Verarbeitung werden in der ungefüllten positionsliste gespeichert und haben keine menge.
			{
				txtPosMenge.Enabled = false;
			}

			if (belPos.PosType == 1001)	//Positionen aus nachgelagerter Verarbeitung werden in der ungepackten positionsliste gespeichert und haben keine menge.
			{
				txtPosMenge.Enabled = false;
			}

			if (belPos.PosType == 1002)	//Positionen aus nachgelagerter Verarbeitung werden in der ungepackten positionsliste gespeichert und haben keine menge.
			{
				txtPosMenge.Enabled = false;
			}

			if (belPos.Typ == Enumerations.PositionTyp.MischPalette)
			{
				txtPosMenge.Enabled = false;
			}

			// The info labels are cleared and then filled in order: article number, description 1,
			// description 2 (only if enabled, non-empty and different), variant description,
			// target batch text, actual batch text, position field, article master field, user
			// info. Once four labels are used, later texts are dropped.
			postionTabPositionInfoTextLoeschen();

			postionTabPositionInfoTextAdd(belPos.Artikelnummer);
			postionTabPositionInfoTextAdd(belPos.Bezeichnung1);

			if ((_dbManager.Konfiguration.Settings.AnzeigenBezeichnung2 == true) && (belPos.Bezeichnung2 != String.Empty) && (belPos.Bezeichnung1 != belPos.Bezeichnung2))
			{
				postionTabPositionInfoTextAdd(belPos.Bezeichnung2);
			}
			if (belPos.Artikel.ArtikelVarianten != null && belPos.Artikel.ArtikelVarianten.ArtikelVariant.IsInitialize && belPos.Bezeichnung1 != belPos.Artikel.ArtikelVarianten.ArtikelVariant.Bezeichnung)
			{
				postionTabPositionInfoTextAdd(belPos.Artikel.ArtikelVarianten.ArtikelVariant.Bezeichnung);
			}
			// Target batch information is added only for target documents whose batch mode is not
			// "keine_Eingabe_vorhanden" and whose position has a target reference.
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden && belPos.ReferenzBelegPositionSoll !=null)
			{
				string zusatzInfo = getChargenString2Dysplay(belPos.ReferenzBelegPositionSoll,true); //sollBelegChargenliste
				if (zusatzInfo != string.Empty)
				{
					postionTabPositionInfoTextAdd(zusatzInfo);
				}
			}

			if (_session.aktuellerBeleg.Belegart.IstBelegPositionChargenAnzeigeUnterBezeichnung2)
			{
				string zusatzInfo = getChargenString2Dysplay(belPos, false); //istBelegChargenliste
				if (zusatzInfo != string.Empty)
				{
					postionTabPositionInfoTextAdd(zusatzInfo);
				}
			}

			if (belPos.BelegPositionFeldAnzeigeUnterBezeichnung2 != null && belPos.BelegPositionFeldAnzeigeUnterBezeichnung2 != String.Empty)
			{
				postionTabPositionInfoTextAdd(belPos.BelegPositionFeldAnzeigeUnterBezeichnung2);
			}

			string zusatzArtikel;
			if (_session.aktuellerBeleg.Belegart.ArtikelStammFeldAnzeigeUnterBezeichnung2 != String.Empty)
			{
				// The result is added without a check, because postionTabPositionInfoTextAdd
				// ignores null or empty text.
				zusatzArtikel = this.getArtikelStammFeldAnzeigeUnterBezeichnung2(belPos.Artikelnummer, belPos.AuspraegungID);
				postionTabPositionInfoTextAdd(zusatzArtikel);
			}

			string userFeldAnzeigeUnterBezeichnung2 = this.InfoAnzeigeUnterBezeichnung2(belPos);
			if (!string.IsNullOrEmpty(userFeldAnzeigeUnterBezeichnung2))
			{
				// Long user text is split over two labels. A 30-character text puts its first 26
				// characters on one label and the remaining 4 on the next. A 27-character text
				// stays on a single label.
				if (userFeldAnzeigeUnterBezeichnung2.Length > 27)
				{
					postionTabPositionInfoTextAdd(userFeldAnzeigeUnterBezeichnung2.Substring(0, 26));
					postionTabPositionInfoTextAdd(userFeldAnzeigeUnterBezeichnung2.Substring(26));
				}
				else
				{
					postionTabPositionInfoTextAdd(userFeldAnzeigeUnterBezeichnung2);
				}
			}
			decimal d = belPos.Menge2Display;
			txtPosMenge.Text = d.ToString("G0");
			lblPosMengeneinheit.Text = belPos.Mengeneinheit;
			// The remaining quantity comes from the target document logic. With a batch mode
			// active it is capped at the target position's Menge, e.g. remainder 15 and target 10
			// shows "10". A target document position without a reference shows "0".
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg && belPos.ReferenzBelegPositionSoll != null)
			{
				BelegPosition sollBelPos = belPos.ReferenzBelegPositionSoll;
				decimal restmenge2 = _session.Sollbeleg.GetRestMenge2Position(_session.aktuellerBeleg, sollBelPos);
				if (_session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden && restmenge2 > sollBelPos.Menge)
				{
					restmenge2 = sollBelPos.Menge;
				}
				lblPosRestMengePos.Text = restmenge2.ToString("G0");
			}
			else if (_session.aktuellerBeleg.Belegart.IstSollBeleg && belPos.ReferenzBelegPositionSoll == null)
			{
				lblPosRestMengePos.Text = "0";
			}

			// The second quantity box appears only when the document uses colli, the position has
			// a USER_ColliAnzahl field and the article's conversion is not 0. An empty stored
			// value shows as 0.
			if (_session.aktuellerBeleg.Belegart.MitColli != 0)
			{     
				decimal userColliUmrechnung = belPos.Artikel.USER_ColliUmrechnung;
				if (belPos.UserFeldes.Contains("USER_ColliAnzahl") == true && userColliUmrechnung != 0)
				{
					txtPosMenge2.Enabled = true;
					txtPosMenge2.Visible = true;
					decimal userColliAnzahl;
					if (belPos.UserFeldes.Contains("USER_ColliAnzahl") == true && belPos.UserFeldes.GetValue("USER_ColliAnzahl",false).ToString() != "")
					{
						userColliAnzahl = (decimal)belPos.UserFeldes.GetValue("USER_ColliAnzahl", false);
					}
					else
					{
						userColliAnzahl = 0;
					}
					txtPosMenge2.Text = userColliAnzahl.ToString();
				}
			}

			if (IsLagerUmbuchung())
			{
				showZielLagerPlatz2Umbuchung(belPos);
			}

			// FarbeID 0 keeps the white background set by showTab2BelegPos. Any other value is
			// split into RGB parts, applied and repainted at once.
			if (belPos.FarbeID != 0)
			{
				int r;
				int g;
				int b;
				Tools.ParseRgb(belPos.FarbeID, out r, out g, out b);
				panelBelegPosition.BackColor = Color.FromArgb(r, g, b);
				panelBelegPosition.Refresh();
			}
			// Label colours are set after the panel background so they follow the final panel
			// colour.
			setPositionLabelBackColor();
			setStatusText();
			Cursor.Current = Cursors.Default;
		}

		private void postionTabPositionInfoTextLoeschen()
		{
			lblPosInfo1.Text = "";
			lblPosInfo2.Text = "";
			lblPosInfo3.Text = "";
			lblPosInfo4.Text = "";
		}

		/// <summary>
		/// Null or empty text is ignored. Otherwise the text goes into the first of the four info
		/// labels that is still empty; when all four are taken, it is discarded.
		/// </summary>
		private void postionTabPositionInfoTextAdd(string text)
		{
			if (string.IsNullOrEmpty(text))
			{
				return;
			}

			if (lblPosInfo1.Text == string.Empty)
			{
				lblPosInfo1.Text = text;
			}
			else if (lblPosInfo2.Text == string.Empty)
			{
				lblPosInfo2.Text = text;
			}
			else if (lblPosInfo3.Text == string.Empty)
			{
				lblPosInfo3.Text = text;
			}
			else if (lblPosInfo4.Text == string.Empty)
			{
				lblPosInfo4.Text = text;
			}
		}
		#endregion
	}
}
