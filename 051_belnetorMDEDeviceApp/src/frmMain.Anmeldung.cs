/*
 * Handles the login of the main form and the storage slot checks used while entering document
 * positions. anmeldung validates the selected client and user and checks the password, either
 * against the settings password for the fixed admin user name or against the engine's user table.
 * It then sets up the central service and document types and calls zeige_Hauptbildschirm, which
 * loads the client, barcode list, sync timer and fiscal year. The position helpers choose a slot
 * ID for a position and reject slots that conflict with an inventory document or that already hold
 * stock. They share the form fields _session, _mandant, _mandantId, _tools, _aktuelleLagerplatzId
 * and _aktuelleBelegPosition, so login and the main screen setup must run before them. The
 * picture-button helpers fill up/down image maps that clickImage uses to swap images on press and
 * release.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Data;
using System.Threading;
using System.Linq;
using System.IO;

using System.Web.Services;
using System.Web.Services.Protocols;
using System.Drawing;
using System.Windows.Forms;

using belnetor.MDE.Shared;

using belnetor.MDE.Device.App.Properties;

namespace belnetor.MDE.Device.App
{
	public partial class frmMain : Form
	{
        /// <summary>
        /// Decides whether a target slot may be used, based on the document type's check mode. It
        /// returns true without asking when the mode is Keine, when _autoSync is false, when the
        /// slot ID is 0, or when the query returns null or no rows. Otherwise Abbrechen shows
        /// message 5216 and returns false, Rueckfragen shows 5215 and returns false only on No, and
        /// Hinweis shows 5216 and returns true. Example: mode Rueckfragen, slot 17 has rows, user
        /// answers Yes, so the result is true.
        /// </summary>
        private bool chekBestandAufZielLagerFuerBeleg(int lagerplatzID)
        {
            bool resultat = true;
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == Enumerations.PruefeBestandAufZielLager.Keine)
                return resultat;
            // _autoSync is set from the Online setting in anmeldung, so offline sessions never run
            // the stock query and always accept the slot.
            if (!_autoSync)
                return resultat;
            if (lagerplatzID == 0)
                return resultat;
            // Sums stock per article, variant, slot, storage key and client for the one slot. Only
            // the row count is checked later, so a row whose sum is zero still counts as stock on
            // the slot.
            string sqlString =
                "Select " +
                    "Sum(KHKLagerplatzbestaende.Bestand) as BestandProLP, " +
                    "KHKLagerplatzbestaende.PlatzID, " +
                    "KHKLagerplatzbestaende.Lagerkennung, " +
                    "KHKLagerplatzbestaende.Artikelnummer, " +
                    "KHKLagerplatzbestaende.AuspraegungID, " +
                    "KHKLagerplatzbestaende.Mandant " +
                "From " +
                    "KHKLagerplatzbestaende " +
                "where KHKLagerplatzbestaende.PlatzID = {0} " +
                    "And KHKLagerplatzbestaende.Mandant = {1} " +
                "Group by " +
                    "KHKLagerplatzbestaende.Artikelnummer, " +
                    "KHKLagerplatzbestaende.AuspraegungID, " +
                    "KHKLagerplatzbestaende.PlatzID, " +
                    "KHKLagerplatzbestaende.LagerKennung, " +
                    "KHKLagerplatzbestaende.Mandant";
            // {0} receives the slot ID and {1} the MandantID of _mandant, so _mandant must already
            // be created by initMandant.
            sqlString = String.Format(sqlString, lagerplatzID, _mandant.MandantID);
            DataTable tab = _dbManager.GetDataTable(sqlString, "KHKLagerplatzbestaende");
            if (tab == null)
                return resultat;
            if (tab.Rows.Count == 0)
                return resultat;

            // result only holds the answer of the Rueckfragen dialog. The three mode checks are
            // separate ifs, but only the branch that matches the current mode changes resultat.
            DialogResult result = DialogResult.None;
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == Enumerations.PruefeBestandAufZielLager.Abbrechen)
            {
                Messages.ZeigeMeldung(5216, lagerplatzID.ToString());
                resultat = false;
            }
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == Enumerations.PruefeBestandAufZielLager.Rueckfragen)
            {
                result = Messages.ZeigeMeldung(5215, lagerplatzID.ToString());
                if(result == DialogResult.No)
                    resultat = false;
            }
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == Enumerations.PruefeBestandAufZielLager.Hinweis)
            {
                Messages.ZeigeMeldung(5216, lagerplatzID.ToString());
                resultat = true;
            }

            return resultat;
        }

        /// <summary>
        /// In pallet mode, replaces _aktuelleLagerplatzId with a suggested slot. This happens only
        /// for stock-relevant, non-collective documents whose type asks for a slot suggestion. The
        /// suggestion is computed for _aktuelleBelegPosition.
        /// </summary>
        private void setPositionLagerAusPaletteVorschlag(BelegPosition belpos)
        {
            if(!IsPalettenMode())
                return;

            if(!_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
                return;

            if (_session.aktuellerBeleg.Belegart.Bestandswirkung != (int)Enumerations.Bestandswirkung.Bestandsrelevant)
                return;

            if (IsSammelBeleg())
                return;

            Lager lager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
            lager.LagerplatzVorschlag(_session.aktuellerBeleg.Belegart, _aktuelleBelegPosition, IsPalettenMode());

            // A PlatzID of 0 means no suggestion was found, so the previously chosen slot stays in
            // place.
            if (lager.PlatzID != 0)
            {
                _aktuelleLagerplatzId = lager.PlatzID;
            }
        }

		/// <summary>
		/// For inventory documents, keeps every position on the same storage key. It reads the key
		/// of the current slot and compares it with LetzteLagerKennung. On a mismatch it shows
		/// message 5186, deletes the current position, clears the slot field and refreshes the
		/// position tab. Nothing is checked while the document has no positions or no previous key
		/// is stored.
		/// </summary>
		private void prufeLagerKennungFurInventur()
		{
            if (!_session.aktuellerBeleg.Belegart.IstInventur)
				return;
			// Inventory documents with a recipient and a non-zero count list are not compared by
			// storage key here; prufeLagerKennungFurInventurIvBeleg checks their slot against the
			// inventory document instead.
			if (_session.aktuellerBeleg.Belegart.IstInventur && _session.aktuellerBeleg.Belegart.MitEmpfaenger && _session.aktuellerBeleg.KHKIVBeleg.ZaehllisteID != 0)
				return;
			if (_session.aktuellerBeleg.BelPosList.Count == 0)
				return;
			if (_session.aktuellerBeleg.LetzteLagerKennung == string.Empty)
				return;

            String lagerkennung;
            int lagerplatzID = _aktuelleLagerplatzId;
            
            // ReadLagerPlatzID loads the slot into the shared _tools.Lagerplatz object, and the
            // next line reads Lagerkennung from that object, so these two steps must stay together
            // and in this order.
            _tools.Lagerplatz.ReadLagerPlatzID(lagerplatzID.ToString());
            lagerkennung = _tools.Lagerplatz.Lagerkennung;

			if (lagerkennung != _session.aktuellerBeleg.LetzteLagerKennung)
			{
				Messages.ZeigeMeldung(5186);
				if (_aktuelleBelegPosition != null)
				{
					// The position is removed by its Index, so the deletion affects the document's
					// position list and not just the screen.
					_session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
				}
				txtPosLagerplatz.Text = "";
				showTab2BelegPos(null);
			}
		}

        /// <summary>
        /// For inventory documents with a recipient and a loaded inventory document, requires the
        /// current slot to be one of that document's slots. Outside pallet mode it runs only when a
        /// count list ID is set. On failure it shows 5186 and removes the position, as
        /// prufeLagerKennungFurInventur does.
        /// </summary>
        private void prufeLagerKennungFurInventurIvBeleg()
        {
            if (!_session.aktuellerBeleg.Belegart.IstInventur)
                return;
            if (!_session.aktuellerBeleg.Belegart.MitEmpfaenger)
                return;
            if (_session.aktuellerBeleg.KHKIVBeleg == null)
                return;
            if (!IsPalettenMode() && _session.aktuellerBeleg.KHKIVBeleg.ZaehllisteID == 0)
                return;

            bool existLagerInIVBeleg = _session.aktuellerBeleg.KHKIVBeleg.IstLagerInIVLagerplatzeExistiert(_aktuelleLagerplatzId);

            if (!existLagerInIVBeleg)
            {
                Messages.ZeigeMeldung(5186);
                if (_aktuelleBelegPosition != null)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                }
                txtPosLagerplatz.Text = "";
                showTab2BelegPos(null);
            }
        }

		/// <summary>
		/// Reports an entry in the position article field that could not be resolved, and always
		/// clears the field afterwards. In pallet mode it shows 407 when no pallet search option is
		/// on and the entry is not an NVE, and 5015 otherwise. Outside pallet mode it lists the
		/// enabled article search fields, adds the entry, and shows message 5141.
		/// </summary>
		private void belegPositionFalscheEingabe(string eingabe)
		{
			string errorText = string.Empty;
			Artikel artikel = new Artikel(_dbManager, _tools, _mandantId, true);

            NVEParser nveParser;
            if (IsPalettenMode())
            {
                // NVEParser only serves here to tell, through IsNVE, whether the entry has the
                // form of an NVE.
                nveParser = new NVEParser(eingabe);
                if (!_konfigurator.PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche
                    && !_konfigurator.PaletteSucheEinstellungen.PaletteSucheByCharge
                    && !_konfigurator.PaletteSucheEinstellungen.PaletteSucheByArtikelnummer
                    && !nveParser.IsNVE)
                {
                    Messages.ZeigeMeldung(407);
                    txtPosArtikel.Text = "";
                    // DoEvents lets the cleared field repaint before the method returns.
                    Application.DoEvents();
                    return;
                }

                Messages.ZeigeMeldung(5015, eingabe);
                txtPosArtikel.Text = "";
                Application.DoEvents();
                return;
            }
            
            string suchbereich = "";
			// Online sessions describe the search fields configured for the central database,
			// offline sessions those for the local database.
			if (_konfigurator.Settings.Online)
			{
				suchbereich = string.Empty;
				if (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer)
					suchbereich = Strings.String("*", 246).String;
				// Labels are joined with ", ". Example: with EAN and Matchcode enabled, the text
				// is the EAN label, a comma, then the Matchcode label.
				if (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer)
                {
                    if (suchbereich == string.Empty)
                        suchbereich = Strings.String("*", 8).String;
                    else
                        suchbereich += ", " + Strings.String("*", 8).String;
                }
                if (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode)
                {
                    if (suchbereich == string.Empty)
                        suchbereich = Strings.String("*", 253).String;
                    else
                        suchbereich += ", " + Strings.String("*", 253).String;
                }

                // The online text puts the quoted entry on a new line, while the offline text at
                // the end of the else branch adds it after a space.
                suchbereich += "\n'" + eingabe + "'";
				Messages.ZeigeMeldung(5141, suchbereich);
			}
			else
            {
                suchbereich = "";
				if (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer)
					suchbereich = Strings.String("*", 246).String;
				if (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer)
				{
					if (suchbereich == "")
						suchbereich = Strings.String("*", 8).String;
					else
						suchbereich += ", " + Strings.String("*", 8).String;
				}
                if (_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode)
                {
                    if (suchbereich == "")
                        suchbereich = Strings.String("*", 253).String;
                    else
                        suchbereich += ", " + Strings.String("*", 253).String;
                }
                suchbereich += " '" + eingabe + "'";
                Messages.ZeigeMeldung(5141, suchbereich);
			}

            txtPosArtikel.Text = "";
            Application.DoEvents();
		}

        /// <summary>
        /// Diese Funktion ermittelt die Position-LagerPlatzID.
        /// </summary>
        private int getArtikelLagerPlatzID(BelegPosition belpos, Artikel artikel, Palette palette, PaletteApplikator paletteApp)
        {
            // Resolves the slot ID for a new position. Article and mixed-pallet positions take the
            // slot of the loaded pallet, or else of the pallet applicator. Purchase documents
            // without slot suggestion use the article's main slot instead. Other position types
            // pass through a chain on _session.Belegart: picking, empty slot field,
            // target-position documents, suggestion, continuation, and finally
            // _aktuelleLagerplatzId. A last check can still override the chosen value.
            int resultat = 0;
            int paletteLagerplatzId = 0;
            
            if (belpos.Typ == Enumerations.PositionTyp.Artikel || belpos.Typ == Enumerations.PositionTyp.MischPalette || belpos.Typ == Enumerations.PositionTyp.MishPaletteMitEinzelnePosition)
            {
                // The pallet takes priority over the applicator. If neither is initialized,
                // paletteLagerplatzId stays 0 and so do all branches that return it.
                if (palette.IsInitialize)
                {
                    paletteLagerplatzId = palette.LagerPlatzID;
                }
                else if (paletteApp.IsInitialize)
                {
                    paletteLagerplatzId = paletteApp.PalettePosition.ZielLagerplatzID;
                }

            // Only purchase documents can differ from the pallet slot. Sales, stock movement,
            // picking and all other kinds return the pallet slot unchanged.
            if (_session.aktuellerBeleg.Belegart.IstEKBeleg)
            {
                if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
                {
                    resultat = paletteLagerplatzId;
                }
                else
                {
                    resultat = artikel.HauptlagerplatzID;
                }
            }
            else if (_session.aktuellerBeleg.Belegart.IstVKBeleg)
            {
                resultat = paletteLagerplatzId;
            }
            else if (_session.aktuellerBeleg.Belegart.IstLagerbewegung)
            {
                resultat = paletteLagerplatzId;
            }
            else if (_session.aktuellerBeleg.Belegart.IstKommissionierung)
            {
                resultat = paletteLagerplatzId;
            }
            else
            {
                resultat = paletteLagerplatzId;
            }
            }

            else if (_session.Belegart.IstKommissionierung)
			{
				// Picking documents with target positions take the slot of the referenced target
				// position when suggestion is on. If that lookup gives 0, they fall back to the
				// article's main slot.
				if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                {
                    if (_session.Belegart.VorschlagLagerplatz)
                    {
                        resultat = getSollLager2Position(belpos.ReferenzBelegPositionSoll);
                        if (resultat == 0)
                            resultat = artikel.HauptlagerplatzID;
                    }
                    else
                        resultat = _aktuelleLagerplatzId;
                }
                else if (_session.Belegart.VorschlagLagerplatz)
					resultat = artikel.HauptlagerplatzID;
				else
					resultat = _aktuelleLagerplatzId;
			}
			else if (txtPosLagerplatz.Text == "")
			{
				// When the slot field is empty, the article's main slot is used whatever
				// _aktuelleLagerplatzId holds.
				resultat = artikel.HauptlagerplatzID;
			}
			else if (_session.Belegart.IstSollBeleg)
			{
				if (_session.Belegart.VorschlagLagerplatz)
				{
					// The shown slot is dropped when the current target position differs by
					// MdeBelPosID from the one this position refers to. Example: current target 5
					// and reference 7 give lagerIDanzeige 0, so the slot of position 7 is looked
					// up.
					int lagerIDanzeige = _aktuelleLagerplatzId;
					if (_aktuelleBelegPositionSoll != null && belpos.ReferenzBelegPositionSoll != null && _aktuelleBelegPositionSoll.MdeBelPosID != belpos.ReferenzBelegPositionSoll.MdeBelPosID)
						lagerIDanzeige = 0;

					if (lagerIDanzeige == 0)
					{
						resultat = getSollLager2Position(belpos.ReferenzBelegPositionSoll);
						if (resultat == 0)
							resultat = artikel.HauptlagerplatzID;
					}
					else
						resultat = lagerIDanzeige;
				}
				else if (!_session.Belegart.VorschlagLagerplatz && _aktuelleLagerplatzId != 0)
				{
					resultat = _aktuelleLagerplatzId;
				}
              else
				{
					resultat = _aktuelleLagerplatzId;
				}
			}
			else if (!_session.Belegart.IstSollBeleg && _session.Belegart.VorschlagLagerplatz)
			{
				// With suggestion on and no slot chosen yet, the article's main slot is suggested.
				if (_aktuelleLagerplatzId == 0)
				{
					resultat = artikel.HauptlagerplatzID;
				}
				else
				{
					resultat = _aktuelleLagerplatzId;
				}
			}
			else if (!_session.Belegart.IstSollBeleg && _session.Belegart.Lagerplatzfortfuehren)
            {
                resultat = _aktuelleLagerplatzId;
            }
			else
			{
				resultat = _aktuelleLagerplatzId;
			}

            // Runs after every branch. When suggestion is on, a slot is chosen, the field has text
            // and the document is stock-relevant, the shown slot wins even over a pallet slot or a
            // target position's slot.
            if (_session.Belegart.VorschlagLagerplatz && _aktuelleLagerplatzId != 0 && txtPosLagerplatz.Text.Trim() != "" && _session.aktuellerBeleg.Belegart.Bestandswirkung == (int)Enumerations.Bestandswirkung.Bestandsrelevant)
			{
				//Wenn Einzelposition mit Lagerkennung versorgt wird, darf mit dieser Anzeige weitergearbeitet werden.
				resultat = _aktuelleLagerplatzId;
			}

            return resultat;
		}
		
		/// <summary>
		/// Resets the form to the main screen after login. It reopens the local connection, reloads
		/// the client abbreviation, labels and resources, and sets the current slot back to 0. It
		/// then drops the session and rebuilds Tools, the client, the barcode list and the sync
		/// timer.
		/// </summary>
		private void zeige_Hauptbildschirm()
		{
			this.Menu = null;
			showPanel(panelMain);
			// DoEvents paints the main panel before the slower database work that follows.
			Application.DoEvents();
			this.Text = "belnetor MDE";
			_dbManager.OpenConnectionCE();
			loadMandantKuerzel(string.Empty);
            loadBenutzerBezeichnungInBelegartenFornText();
			_dbManager.ReloadResurces();
			_aktuelleLagerplatzId = 0;
			
            // Tools is recreated here for the current _mandantId before setTimerInterval and
            // initBelegarten use it, so setTimerInterval does not create its own.
            _tools = new Tools(_dbManager, _mandantId);
			if (_session != null)
				_session = null;
			initMandant();
            initAIList();
            setTimerInterval();
            // Document types are loaded only once. After a successful login anmeldung has already
            // loaded them through initBelegarten.
            if (_belegarten == null) 
                initBelegarten();
            _dbManager.SetBelegartenMessages();
            pruefenUndAktualisierenGescheftsjahr();

            // Captions are set only while both are empty, that is on the first call. The NVE
            // caption comes from a client property and falls back to a fixed text when that
            // property is empty.
            if (_nveCaption == String.Empty && _artikelCaption == String.Empty)
            {
                _nveCaption = _mandant.MandantEigenschaft(Enumerations.MandantEigenschaftBDE.Standardwert, Enumerations.PaletteApplikatorMDE.LnvName).Wert;
                if (_nveCaption == "")
                    _nveCaption = Strings.String("*", 7).String;
                _artikelCaption = Strings.String("*", 8).String;
            }
            
            Messages.SetAktuelleBelegart(String.Empty);
        }

        /// <summary>
        /// Keeps the document year within the current year Y minus one to Y plus one. A year of 0
        /// or out of range triggers aktualisierenGescheftsjahr, and then the year is checked again.
        /// If it is still 0, message 5173 appears. If it is still out of range, message 5174
        /// appears once, because IstMeldungMitBelegJahrAnzeigen is cleared after it is shown.
        /// Example: a stored year of Y minus 2 is updated first.
        /// </summary>
        private void pruefenUndAktualisierenGescheftsjahr()
        {
            if (_konfigurator.Settings.BelegJahr == 0)
            {
                aktualisierenGescheftsjahr();
            }
            else if (_konfigurator.Settings.BelegJahr < DateTime.Now.Year - 1 || _konfigurator.Settings.BelegJahr > DateTime.Now.Year + 1)
            {
                aktualisierenGescheftsjahr();
            }

            if (_konfigurator.Settings.BelegJahr == 0)
            {
                Messages.ZeigeMeldung(5173);
            }
            else if (_konfigurator.Settings.BelegJahr < DateTime.Now.Year - 1 || _konfigurator.Settings.BelegJahr > DateTime.Now.Year + 1)
            {
                if (_konfigurator.IstMeldungMitBelegJahrAnzeigen)
                {
                    Messages.ZeigeMeldung(5174, new String[] { _konfigurator.Settings.BelegJahr.ToString(), DateTime.Now.Year.ToString() });
                    _konfigurator.IstMeldungMitBelegJahrAnzeigen = false;
                }
            }
        }

        /// <summary>
        /// Always builds a new Mandant from _mandantId and the document year and copies the user
        /// from the login combo. Messages.SetMandant is called only when no client object existed
        /// before.
        /// </summary>
        private void initMandant()
        {
            if (_mandant == null)
            {
                _mandant = new Mandant(_mandantId, _konfigurator.Settings.BelegJahr, _dbManager);
                _mandant.Erfasser = cboAnmeldungErfasser.Text;
                Messages.SetMandant(_mandant);
                return;
            }

            _mandant = new Mandant(_mandantId, _konfigurator.Settings.BelegJahr, _dbManager);
            _mandant.Erfasser = cboAnmeldungErfasser.Text;
        }

        /// <summary>
        /// Fills the up and down image maps for the main menu buttons and adds the login buttons
        /// for the screen size. It then shows each up image, and on desktop Windows stretches the
        /// images to their boxes. Entries are added with Add, so a second call on the same form
        /// would add keys that already exist.
        /// </summary>
        private void initPictureButtons()
		{
            #region _upImages
            _upImages.Add(imgMainEinkauf, Resources.Einkauf);
            _upImages.Add(imgMainVerkauf, Resources.Verkauf);
            _upImages.Add(imgMainSondereBelege, Resources.Sonderbelege);
            _upImages.Add(imgMainLager, Resources.Lager);
            _upImages.Add(imgProduktion, Resources.Produktion);
            _upImages.Add(imgEtikettierung, Resources.Etikettierung);
            _upImages.Add(imgMainAbmelden, Resources.Abmelden);
            _upImages.Add(imgMainDatenSenden, Resources.Synchronisieren);
            #endregion

            #region _downImages
            _downImages.Add(imgMainEinkauf, Resources.Einkauf_rahmen);
            _downImages.Add(imgMainVerkauf, Resources.Verkauf_rahmen);
            _downImages.Add(imgMainSondereBelege, Resources.Sonderbelege_rahmen);
            _downImages.Add(imgMainLager, Resources.Lager_rahmen);
            _downImages.Add(imgProduktion, Resources.Produktion_rahmen);
            _downImages.Add(imgEtikettierung, Resources.Etikettierung_rahmen);
            _downImages.Add(imgMainAbmelden, Resources.Abmelden_rahmen);
            _downImages.Add(imgMainDatenSenden, Resources.Synchronisieren_rahmen);
            #endregion

            // A working area wider than 300 pixels uses the VGA images, otherwise the QVGA images.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
			{
                initVGAPictureButtons();
            }
			else
			{				
                initQVGAPictureButtons();
            }

            foreach (KeyValuePair<PictureBox, Image>  kvp in _upImages)
            {
                kvp.Key.Image = kvp.Value;
            }

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
                foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
                {
                    kvp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
                imgDatenbank.SizeMode = PictureBoxSizeMode.StretchImage;
                imgAnmeldungMandant.SizeMode = PictureBoxSizeMode.StretchImage;
                imgAnmeldungPasswort.SizeMode = PictureBoxSizeMode.StretchImage;
                imgAnmeldungErfasser.SizeMode = PictureBoxSizeMode.StretchImage;
                imgLogo.SizeMode = PictureBoxSizeMode.StretchImage;
            }
		}

        /// <summary>
        /// In the QVGA set the down image of the login button is the same as its up image, so
        /// pressing it shows no change.
        /// </summary>
        private void initQVGAPictureButtons()
        {
            #region _upImages
            _upImages.Add(imgAnmeldungAnmelden, QVGAResources.weiter);
            _upImages.Add(imgBeenden, QVGAResources.beenden);
            _upImages.Add(imgAnmeldungOpenFileDialog, QVGAResources.lupe);
            _upImages.Add(imgBelegartAuswahlZurueck, QVGAResources.zurueck);
            #endregion

            #region _downImages
            _downImages.Add(imgAnmeldungAnmelden, QVGAResources.weiter);
            _downImages.Add(imgBeenden, QVGAResources.beenden_f);
            _downImages.Add(imgAnmeldungOpenFileDialog, QVGAResources.lupe_f);
            _downImages.Add(imgBelegartAuswahlZurueck, QVGAResources.zurueck_f);
            #endregion

            imgDatenbank.Image = QVGAResources.Datenbank;
            imgAnmeldungMandant.Image = QVGAResources.mandant;
            imgAnmeldungPasswort.Image = QVGAResources.passwort;
            imgAnmeldungErfasser.Image = QVGAResources.benutzer;
            imgLogo.Image = QVGAResources.belnetor_logo;
        }

        private void initVGAPictureButtons()
        {
            #region _upImages
            _upImages.Add(imgAnmeldungAnmelden, VGAResources.weiter);
            _upImages.Add(imgBeenden, VGAResources.beenden);
            _upImages.Add(imgAnmeldungOpenFileDialog, VGAResources.lupe);
            _upImages.Add(imgBelegartAuswahlZurueck, VGAResources.zurueck);
            #endregion

            #region _downImages
            _downImages.Add(imgAnmeldungAnmelden, VGAResources.weiter_f);
            _downImages.Add(imgBeenden, VGAResources.beenden_f);
            _downImages.Add(imgAnmeldungOpenFileDialog, VGAResources.lupe_f);
            _downImages.Add(imgBelegartAuswahlZurueck, VGAResources.zurueck_f);
            #endregion

            imgDatenbank.Image = VGAResources.Datenbank;
            imgAnmeldungMandant.Image = VGAResources.mandant;
            imgAnmeldungPasswort.Image = VGAResources.passwort;
            imgAnmeldungErfasser.Image = VGAResources.benutzer;
            imgLogo.Image = VGAResources.belnetor_logo;            
        }

        /// <summary>
        /// Swaps the image of the pressed or released PictureBox using the down or up map. The
        /// sender must be a button registered in those maps.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            Image image = null;
            if (down)
            {
                image = _downImages[sender as PictureBox];
            }
            else
            {
                image = _upImages[sender as PictureBox];
            }

            if (image != null)
            {
                ((PictureBox)sender).Image = image;
            }
        }

        /// <summary>
        /// Loads the barcode AI list from the database. Errors are only shown in a message box, and
        /// the caller continues.
        /// </summary>
        private void initAIList()
        {
            try
            {
                 BarCode.Init(_dbManager);
            }
            catch (Exception e)
            {
                    MessageBox.Show(e.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Starts the sync timer from base setting 12, read as minutes. It skips when the DB path
        /// is empty, the setting is missing or its value is not an integer. Example: 5 becomes 5 *
        /// 1000 * 60 = 300000 ms. Values above 35791 minutes exceed the int range in this
        /// multiplication.
        /// </summary>
        private void setTimerInterval()
        {
            if (txtAnmeldungDBPath.Text == null || txtAnmeldungDBPath.Text == string.Empty)
                return;

			if (_tools == null)
                _tools = new Tools(_dbManager, _mandantId);

			int timeInterval;

			Structurs.Grundlage grundlage = _tools.Grundlage(12);
			if (!grundlage.Exist)
				return;
			try
			{
				timeInterval = Int32.Parse(_tools.Grundlage(12).Wert);
			}
			catch
			{
				return;
			}
			timeInterval = timeInterval * 1000 * 60;
			// The old timer is disposed first so that only one timer raises timer_Tick.
			if (_timer != null)
			{
				_timer.Dispose();
                _timer = null;
			}
			_timer = new System.Windows.Forms.Timer();
			_timer.Tick += new EventHandler(timer_Tick);
			_timer.Interval = timeInterval;
			_timer.Enabled = true;
		}

        private void setTimerInterval2Position()
        {
            // The position timer always uses 50000 ms, that is 50 seconds, and is recreated on
            // each call.
            int timeInterval = 50000;
            
            if (_timerPosition != null)
            {
                _timerPosition.Dispose();
                _timerPosition = null;
            }
            _timerPosition = new System.Windows.Forms.Timer();
            _timerPosition.Tick += new EventHandler(timerPosition_Tick);
            _timerPosition.Interval = timeInterval;
            _timerPosition.Enabled = true;
        }

		/// <summary>
		/// Reloads the document types. On any exception it shows the message and calls
		/// Application.Exit. Control still returns to the caller, and _belegarten stays null
		/// because it was cleared before the constructor threw.
		/// </summary>
		private void initBelegarten()
		{
			try
			{
				_belegarten = null;
				_belegarten = new Belegarten(_dbManager, _tools, _mandantId);
			}
			catch (Exception holleException)
			{
				MessageBox.Show(holleException.Message);
                Application.Exit();
			}
		}

		/// <summary>
		/// Logs in with the selected client, user and password. The fixed admin user name opens the
		/// settings form when the settings password matches. Other users are checked against the
		/// engine's user table. After that come service setup, document types, the main screen, an
		/// optional update and an optional data sync.
		/// </summary>
		private void anmeldung()
		{
            _benutzer = cboAnmeldungErfasser.Text;
            bool isAutoSync = false;

            //MANDANT
            if (cboAnmeldungMandant.Items.Count > 0 && !String.IsNullOrEmpty(cboAnmeldungMandant.Text))
            {
                if (!String.IsNullOrEmpty(cboAnmeldungMandant.Text))
                {
                    // A false result is treated as an invalid client entry. Messages 407 and 5119
                    // are shown, and login stops with focus on the client combo.
                    bool fehlerInMandant = Tools.ComboboxCompareItemWithTextValue(cboAnmeldungMandant, cboAnmeldungMandant.Text);
                    if (!fehlerInMandant)
                    {
                        String fehlerMeldung = Messages.MeldungString(407);
                        fehlerMeldung = fehlerMeldung + "." + "\n" + Messages.MeldungString(5119);
                        MessageBox.Show(fehlerMeldung, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                        cboAnmeldungMandant.Focus();
                        return;
                    }
                }
                int strPosition = cboAnmeldungMandant.Text.IndexOf(" ");
                // The whole combo text is converted, so it must be a plain number such as 123, or
                // Convert.ToInt16 throws.
                _mandantId = Convert.ToInt16(cboAnmeldungMandant.Text);
            }
            else if (!_benutzer.Equals(Strings.String("*", 39).String))
            {
                // Without a client selection, only the fixed user name that showAdminForm checks
                // may go on.
                Messages.ZeigeMeldung(5119);
                return;
            }

            // Without a DB path the configuration starts with Init(null), otherwise it is loaded
            // from the database.
            if (!_konfigurator.IsInitialize)
            {
                if (txtAnmeldungDBPath.Text.Equals(""))
                {
                    _konfigurator.Init(null);
                }
                else
                {
                    _dbManager.LoadConfigFromDB();
                }
            }

            if (showAdminForm())
            {
                // After the admin form closes, the DB path field takes the configured path if the
                // file exists or on desktop Windows, and is cleared otherwise. Then the user and
                // client lists are reloaded.
                if (txtAnmeldungPasswort.Text.Equals(_konfigurator.Settings.PasswortZuEinstellungen))
                {
                    openAdminForm();

                    if (System.IO.File.Exists(_konfigurator.DataBasePath))
                    {
                        txtAnmeldungDBPath.Text = _konfigurator.DataBasePath;
                    }
                    else if (!System.IO.File.Exists(_konfigurator.DataBasePath) && Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                    {
                        txtAnmeldungDBPath.Text = _konfigurator.DataBasePath;
                    }else
                        txtAnmeldungDBPath.Text = "";
                    loadErfasserAndMandanten();
                }
                else
                {
                    txtAnmeldungPasswort.Focus();
                }
            }
            else
            {
                if (!String.IsNullOrEmpty(cboAnmeldungMandant.Text))
                {
                    bool fehlerInMandant = Tools.ComboboxCompareItemWithTextValue(cboAnmeldungMandant, cboAnmeldungMandant.Text);
                    if (!fehlerInMandant)
                    {
                        String fehlerMeldung = Messages.MeldungString(407);
                        fehlerMeldung = fehlerMeldung + "." + "\n" + Messages.MeldungString(5119);
                        MessageBox.Show(fehlerMeldung, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                        cboAnmeldungMandant.Focus();
                        return;
                    }
                }

                // The password is looked up by the user name typed in the combo. An unknown name
                // shows 5238 and stops login.
                Hashtable tabBenutzer = _engine.GetBenutzers();
                string pw = "";
                if (tabBenutzer.Contains(cboAnmeldungErfasser.Text))
                {
                    pw = (string)tabBenutzer[cboAnmeldungErfasser.Text];
                }
                else
                {
                    Messages.ZeigeMeldung(5238, cboAnmeldungErfasser.Text);
                    cboAnmeldungErfasser.Focus();
                    return;
                }
                if (txtAnmeldungPasswort.Text.Equals(pw))
                {
                    // On a correct password, _autoSync follows the Online setting, and the
                    // position checks above depend on it.
                    _autoSync = _konfigurator.Settings.Online;
                    setLastDeviceSettings();
                    _mdeGeraet = new MDEGeraet(_dbManager);

                    try
                    {
                        // If the central service fails to initialize, login stops before the
                        // document types and main screen are loaded, and the cursor is reset.
                        ZentraleServiceManager.Init(_konfigurator.WCFZentraleServiceUrl, _konfigurator.MdeHttpClientCredentialType, _konfigurator.ClientCertThumbprint, _konfigurator.WCFProxy, _konfigurator.WCFProxyIP, _konfigurator.WCFProxyPort, _konfigurator.WCFProxyUser, _konfigurator.WCFProxyPasswort);
                    }
                    catch (Exception e)
                    {
                        Cursor.Current = Cursors.Default;
                        MessageBox.Show(e.Message, "belnetor MDE");
                        return;
                    }

                    initBelegarten();

                    zeige_Hauptbildschirm();

                    // isOnline is true only when Online is configured and IstOnline reports a
                    // connection. Only then do the update and the automatic sync run, and
                    // otherwise message 5208 is shown.
                    bool isOnline = false;
                    if (_konfigurator.Settings.Online)
                    {
                        bool existConnectionToCenterDB = _dbManager.IstOnline();
                        if (existConnectionToCenterDB)
                        {
                            isOnline = true;
                        }
                    }

                    if (_dbManager.Konfiguration.Settings.Online)
                    {
                        if (isOnline)
                        {
                            UpdateMDE update = new UpdateMDE(_dbManager);
                            update.Init();
                        }
                    }

                    if (_dbManager.Konfiguration.Settings.Online && _dbManager.Konfiguration.Settings.DatenaktualisierungNachAnmeldung)
                    {
                        if (isOnline)
                            isAutoSync = true;
                    }

                    if (_dbManager.Konfiguration.Settings.Online && !isOnline)
                    {
                        Cursor.Current = Cursors.Default;
                        Messages.ZeigeMeldung(5208);
                    }
                }
                else
                {
                    // A wrong password still falls through to the steps below, so colors, labels
                    // and configuration are saved anyway.
                    Cursor.Current = Cursors.Default;
                    Messages.ZeigeMeldung(5152);
                    txtAnmeldungPasswort.Focus();
                }
            }
            // Every path that did not return reaches this point: the admin path, a successful
            // login and a wrong password.
            loadPanelFarbe();
            loadMandantKuerzel(String.Empty);
            loadBenutzerBezeichnungInBelegartenFornText();
            _konfigurator.Save();

            // The data sync runs only after a successful online login with
            // DatenaktualisierungNachAnmeldung set, and shows a wait cursor while it runs.
            if (isAutoSync)
            {
                Cursor.Current = Cursors.WaitCursor;
                datenSenden();
                Cursor.Current = Cursors.Default;
            }
		}

        /// <summary>
        /// True only when _benutzer, set at the start of anmeldung, equals the fixed admin user
        /// name.
        /// </summary>
        private bool showAdminForm()
        {
            bool resultat = false;

            if (_benutzer.Equals(Strings.String("*", 39).String))
            {
                resultat = true;
            }

            return resultat;
        }
    }
}
