/*
 * Sets which buttons on frmMain's position screen are visible and enabled, and where they sit,
 * based on the flags of the current document's type (`_session.aktuellerBeleg.Belegart`). Each
 * changeControls method handles one mode: documents that are not saved, target (Soll) documents,
 * online production modes 1, 2 and 3, and online picking with or without continuing a target
 * document. Several branches hide one button and move another onto its Location, so both share one
 * slot on the screen. The two picking methods choose a ShowControllOnlineKommissionierung value
 * and pass it to `changeControlsFurOnlineKommissionierung`, which applies the matching button set.
 * The production mode 2 and 3 methods also link the current position to the document's resource
 * position through ParentPosition.
 */
using System;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain
    {
        /// <summary>
        /// When the document type is flagged as not to be saved, hides save and cancel and puts the
        /// close button in the cancel button's slot. When the flag is false nothing is changed, so
        /// the buttons keep their earlier state.
        /// </summary>
        private void changeControlsFurChargenWareneinsatz()
        {
            if (_session.aktuellerBeleg.Belegart.IstMDEBelegNichtSpeichern == true)
            {
                btnPosBelegSpeichern.Visible = false;
                btnPosAbbrechen.Visible = false;
                // A hidden control keeps its Location, so this can be read after cancel was
                // hidden.
                btnPosSchliessen.Location = btnPosAbbrechen.Location;
                btnPosSchliessen.Visible = true;
            }
        }

        /// <summary>
        /// Only ever shows the remaining-quantity labels. Nothing here hides them again for
        /// documents that are not target documents.
        /// </summary>
        private void changeControlsFurSollBeleg()
        {
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
            {
                this.lblPosRestMenge.Visible = true;
                this.lblPosRestMengePos.Visible = true;
            }
        }

        /// <summary>
        /// Handles production mode 1 on target documents. The save or book choice first depends on
        /// whether `_session.Sollbeleg` has a resource position. The new and resolve buttons are
        /// then set from the selected target position, its sub-position count and the picking mode.
        /// When no document position is selected, the target position's ParentPosition overrides
        /// the save or book choice.
        /// </summary>
        private void changeControlsFurOnlineProduktion()
        {
            if (_session == null)
                return;

            if (_session.aktuellerBeleg == null)
                return;

            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != 1)
                return;

            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == false)
                return;

            // This only enables the button; the branches below decide whether it is visible.
            this.btnPosAufloesenOnlineProduktion.Enabled = true;

            #region setze Neu-Button sichtbar und Aufloese-Button unsichtbar (_aktuelleBelegPositionSoll == null)
            // With no target position selected, the method returns at the check further down. The
            // final state is therefore new visible, resolve hidden, and save or book as set just
            // below.
            if (_aktuelleBelegPositionSoll == null)
            {
                this.btnPosNeu.Visible = true;
                this.btnPosAufloesenOnlineProduktion.Visible = false;
            }
            #endregion

            #region Wenn beim Sollbeleg eine Ressourcenposition existiert
            // Book and save occupy one slot. For example, with a resource position present, save
            // is hidden and book is moved to save's Location and shown.
            if (_session.Sollbeleg.ResourcePosition == null)
            {
                this.btnPosBelegSpeichern.Visible = true;
                this.btnPosBuchenOnlineProduktion.Visible = false;
            }
            if (_session.Sollbeleg.ResourcePosition != null)
            {
                this.btnPosBelegSpeichern.Visible = false;
                this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                this.btnPosBuchenOnlineProduktion.Visible = true;            
            }
            #endregion

            if (_aktuelleBelegPositionSoll == null)
                return;

            // A missing sub-position list also ends here, and the new and resolve buttons keep
            // whatever visibility they had before this call.
            if (_aktuelleBelegPositionSoll.BelPosSubPosListe == null)
                return;

            #region Wenn im Belegdokument auf keiner Position gestanden wird
            // No position in the document is selected, so the choice rests on the target
            // position's sub-positions.
            if (_aktuelleBelegPosition == null)
            {
                if (_aktuelleBelegPositionSoll.BelPosSubPosListe.Count == 0)
                {
                    this.btnPosNeu.Visible = true;
                    this.btnPosAufloesenOnlineProduktion.Visible = false;
                }
                else if (_aktuelleBelegPositionSoll.BelPosSubPosListe.Count > 0 && _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.KeineOnlineKommissionierung)
                {
                    // There are sub-positions and picking is off, so new and resolve are both
                    // offered, with resolve placed in the PaletteStart slot.
                    this.btnPosNeu.Visible = true;
                    this.btnPosAufloesenOnlineProduktion.Location = this.btnPosPaletteStart.Location;
                    this.btnPosAufloesenOnlineProduktion.Visible = true;
                }
                else
                {
                    // There are sub-positions and picking is on, so resolve takes the new button's
                    // slot while new is hidden.
                    this.btnPosNeu.Visible = false;
                    this.btnPosAufloesenOnlineProduktion.Location = this.btnPosNeu.Location;
                    this.btnPosAufloesenOnlineProduktion.Visible = true;
                }
                
                // Here the save or book choice is decided again, from whether the target position
                // has a parent. This replaces the resource-position choice made above.
                if (_aktuelleBelegPositionSoll.ParentPosition == null)
                {
                    this.btnPosBelegSpeichern.Visible = true;
                    this.btnPosBuchenOnlineProduktion.Visible = false;
                }
                else
                {
                    this.btnPosBelegSpeichern.Visible = false;
                    this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                    this.btnPosBuchenOnlineProduktion.Visible = true;                
                }
            }
            #endregion

            #region Wenn auf einer Position im Belegdokument gestanden wird
            else
            {   
                #region Sichtbarkeit des Aufloeseknopfs je nach Ressourcenposition und Subpositionen setzen
                // A document position is selected. The four branches cover resource position
                // present or absent × sub-positions zero or more, and Count is never negative, so
                // exactly one runs. Example: resource null, 3 sub-positions, picking off gives
                // resolve at PaletteStart, new visible and book hidden.
                if (_session.Sollbeleg.ResourcePosition == null && _aktuelleBelegPositionSoll.BelPosSubPosListe.Count == 0)
                {
                    this.btnPosAufloesenOnlineProduktion.Visible = false;
                    this.btnPosNeu.Visible = true;
                    this.btnPosBuchenOnlineProduktion.Visible = false;
                }
                else if (_session.Sollbeleg.ResourcePosition == null && _aktuelleBelegPositionSoll.BelPosSubPosListe.Count > 0)
                {
                    // Picking off shows new and resolve side by side. With picking on, resolve
                    // takes over the new button's slot.
                    if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.KeineOnlineKommissionierung)
                    {
                        this.btnPosAufloesenOnlineProduktion.Location = this.btnPosPaletteStart.Location;
                        this.btnPosAufloesenOnlineProduktion.Visible = true;
                        this.btnPosNeu.Visible = true;
                        this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                        this.btnPosBuchenOnlineProduktion.Visible = false;
                    }
                    else
                    {
                        this.btnPosNeu.Visible = false;
                        this.btnPosAufloesenOnlineProduktion.Location = this.btnPosNeu.Location;
                        this.btnPosAufloesenOnlineProduktion.Visible = true;
                        this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                        this.btnPosBuchenOnlineProduktion.Visible = false;

                    }
                }
                else if (_session.Sollbeleg.ResourcePosition != null && _aktuelleBelegPositionSoll.BelPosSubPosListe.Count == 0)
                {
                    // Save stays hidden, as set earlier for a present resource position, and book
                    // sits in its slot.
                    this.btnPosAufloesenOnlineProduktion.Visible = false;
                    this.btnPosNeu.Visible = true;
                    this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                    this.btnPosBuchenOnlineProduktion.Visible = true;
                    
                }
                else if (_session.Sollbeleg.ResourcePosition != null && _aktuelleBelegPositionSoll.BelPosSubPosListe.Count > 0)
                {
                    if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.KeineOnlineKommissionierung)
                    {
                        this.btnPosAufloesenOnlineProduktion.Location = this.btnPosPaletteStart.Location;
                        this.btnPosAufloesenOnlineProduktion.Visible = true;
                        this.btnPosNeu.Visible = true;
                        this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                        this.btnPosBuchenOnlineProduktion.Visible = true;
                    }
                    else
                    {
                        // Resolve is shown here without being moved, so it keeps its previous
                        // Location.
                        this.btnPosAufloesenOnlineProduktion.Visible = true;
                        this.btnPosNeu.Visible = false;
                        this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                        this.btnPosBuchenOnlineProduktion.Visible = true;
                    }
                }
                #endregion
            }
            #endregion
        }

        /// <summary>
        /// Handles production mode 2 on documents that are not target documents. It creates the
        /// session's DirektProduktion object when it is missing. Its resource list and article
        /// lookups then decide whether resolve is offered, and the current position is attached to
        /// the document's resource position.
        /// </summary>
        private void changeControlsFuerDirektProduktion()
        {
            if (_session == null)
                return;

            if (_session.aktuellerBeleg == null)
                return;

            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != 2)
                return;

            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
                return;

            #region Wenn _session.Direktproduktion auf null steht, wird die Session für Direktproduktion instanziiert
            // Created once and reused on later calls, because the session holds it.
            if (_session.Direktproduktion == null)
            {
                _session.Direktproduktion = new DirektProduktion(_mandant.MandantID, _session, _dbManager, _tools);
            }
            #endregion

            this.btnPosNeu.Visible = true;
            #region Prüfe Ressourcenliste
            // With no resource list yet, the method returns here. Resolve stays hidden and the
            // ParentPosition link at the end is skipped.
            if (_session.Direktproduktion != null && _session.Direktproduktion.abaMdeGetRessourcenliste == null)
            {
                this.btnPosAufloesenOnlineProduktion.Visible = false;
                this.btnPosBelegSpeichern.Visible = true;
                this.btnPosBuchenOnlineProduktion.Visible = false;
                return;
            }

            // The position block below sets resolve again when a position with an article number
            // is current or when no position is current. This value lasts only when a position is
            // current with an empty Artikelnummer.
            if (_session.Direktproduktion != null && _session.Direktproduktion.abaMdeGetRessourcenliste.Rows.Count == 0)
            {
                this.btnPosAufloesenOnlineProduktion.Visible = false;
            }

            // Unlike mode 1, this uses the current document's own resource position, not the
            // target document's.
            if (_session.aktuellerBeleg.ResourcePosition == null)
            {
                this.btnPosBelegSpeichern.Visible = true;
                this.btnPosBuchenOnlineProduktion.Visible = false;
            }
            else if (_session.aktuellerBeleg.ResourcePosition != null)
            {
                this.btnPosBelegSpeichern.Visible = false;
                this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                this.btnPosBuchenOnlineProduktion.Visible = true;
            }
            #endregion

            #region Wenn nicht aufgelöst werden kann, dann mache Aufloeseknopf invisible
            // Resolve is offered when the article either exists on a next level or has resources,
            // per the two DirektProduktion lookups. It goes in the PaletteStart slot.
            if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.Artikelnummer != string.Empty)
            {
                if (_session.Direktproduktion.IstArtikelAufNexteEbeneExist(_aktuelleBelegPosition.Artikelnummer, _aktuelleBelegPosition.AuspraegungID) == true || _session.Direktproduktion.IstResursenZuArtikelExistiert(_aktuelleBelegPosition.Artikelnummer, _aktuelleBelegPosition.AuspraegungID) == true)
                {
                    this.btnPosAufloesenOnlineProduktion.Location = this.btnPosPaletteStart.Location;
                    this.btnPosAufloesenOnlineProduktion.Visible = true;
                }
                else
                {
                    this.btnPosAufloesenOnlineProduktion.Visible = false;
                }
            }
            else if (_aktuelleBelegPosition == null)
            {
                this.btnPosAufloesenOnlineProduktion.Visible = false;
            }
            #endregion

            #region Neue Position bekommt Parent-Position, bevor sie als Subpos zugewiesen wird.
            // This runs on every call while both exist, so a repeated call assigns the same parent
            // again.
            if (_aktuelleBelegPosition != null && _session.aktuellerBeleg.ResourcePosition != null)
            {
                _aktuelleBelegPosition.ParentPosition = _session.aktuellerBeleg.ResourcePosition;
            }
            #endregion
        }

        /// <summary>
        /// Handles production mode 3, which uses no resource list and no DirektProduktion object.
        /// Save or book follows the document's resource position, and resolve is shown whenever a
        /// current position has an article number.
        /// </summary>
        private void changeControlsFuerOnlineProduktionModusOhneRessourcenliste()
        {
            if (_session == null)
                return;

            if (_session.aktuellerBeleg == null)
                return;

            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != 3)
                return;

            if (_session.aktuellerBeleg.ResourcePosition == null)
            {
                this.btnPosBelegSpeichern.Visible = true;
                this.btnPosBuchenOnlineProduktion.Visible = false;
            }
            else if (_session.aktuellerBeleg.ResourcePosition != null)
            {
                this.btnPosBelegSpeichern.Visible = false;
                this.btnPosBuchenOnlineProduktion.Location = this.btnPosBelegSpeichern.Location;
                this.btnPosBuchenOnlineProduktion.Visible = true;
            }

            #region Wenn Positiondokument vorhanden ist muss der Aufloesen Button angezeigt werden und der Neuknopf sichtbar bleiben
            // A current position with an empty Artikelnummer matches neither branch, so new and
            // resolve keep their previous state.
            if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.Artikelnummer != string.Empty)
            {
                this.btnPosNeu.Visible = true;
                this.btnPosAufloesenOnlineProduktion.Location = this.btnPosPaletteStart.Location;
                this.btnPosAufloesenOnlineProduktion.Visible = true;
            }
            else if (_aktuelleBelegPosition == null)
            {
                this.btnPosNeu.Visible = true;
                this.btnPosAufloesenOnlineProduktion.Visible = false;
            }
            #endregion

            #region Neue Position bekommt Parent-Position, bevor sie als Subpos zugewiesen wird.
            // Attaches the current position to the resource position, as mode 2 does.
            if (_aktuelleBelegPosition != null && _session.aktuellerBeleg.ResourcePosition != null)
            {
                _aktuelleBelegPosition.ParentPosition = _session.aktuellerBeleg.ResourcePosition;
            }
            #endregion
        }

        /// <summary>
        /// For online picking, chooses the button state and hands it to
        /// `changeControlsFurOnlineKommissionierung`. The per-VE modes derive it from the last
        /// entry of BelPosList. The first-article modes use the value stored in
        /// `_showControllOnlineKommissionierung`.
        /// </summary>
        private void changeControlsFuerOnlineKommissionierung()
        {
            if (_session == null)
                return;

            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.KeineOnlineKommissionierung)
                return;

            BelegPosition aktuellePos = null;

            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelJeVE || _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelVEWarenausgangJeVE)
            {
                // When a resource position exists, the last entry is ignored and the state becomes
                // ShowSpeichern below.
                if (_session.aktuellerBeleg.ResourcePosition != null)
                {
                    aktuellePos = null;
                }
                else if (_session.aktuellerBeleg.BelPosList.Count >= 1)
                {
                    // The last list entry counts as the current position. For example, with 4
                    // entries, index 3 is used.
                    aktuellePos = _session.aktuellerBeleg.BelPosList[_session.aktuellerBeleg.BelPosList.Count - 1];
                }

                // An empty list gives save. A list whose last entry is null gives VE end.
                if (aktuellePos == null && _session.aktuellerBeleg.ResourcePosition == null)
                {
                    if (_session.aktuellerBeleg.BelPosList.Count == 0)
                        changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern);
                    else
                        changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
                }
                else if (aktuellePos == null && _session.aktuellerBeleg.ResourcePosition != null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern);
                }

                // Each call rewrites the same buttons. When several of the following checks match,
                // the last call decides the final state.
                if (aktuellePos != null && aktuellePos.PosType == 1)
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);

                if (aktuellePos != null && aktuellePos.PosType == (int)ArbeitsplatzDefault.BelegPositionstyp.VE_Packmittel)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
                }
                else if (aktuellePos != null && aktuellePos.PosType == (int)ArbeitsplatzDefault.BelegPositionstyp.VE_Palette)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
                }
                else if (aktuellePos!= null && aktuellePos.PosType == (int)ArbeitsplatzDefault.BelegPositionstyp.Packstueck)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern);
                }
            }
            else if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikel || _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelVEWarenausgang)
            {
                // An empty document always starts from VE start. Otherwise the state stored
                // earlier in the field is kept.
                if (_session.aktuellerBeleg.BelPosList.Count == 0)
                {
                    _showControllOnlineKommissionierung = Enumerations.ShowControllOnlineKommissionierung.ShowVEStart;
                }

                // This is a separate if, not part of the chain below. Any state with a resource
                // position becomes ShowSpeichernOhneStart, and without one the stored state is
                // applied unchanged. A stored value outside these three does nothing.
                if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEStart && _session.aktuellerBeleg.ResourcePosition == null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEStart);
                }
                if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEStart && _session.aktuellerBeleg.ResourcePosition != null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichernOhneStart);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde && _session.aktuellerBeleg.ResourcePosition == null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde && _session.aktuellerBeleg.ResourcePosition != null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichernOhneStart);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern && _session.aktuellerBeleg.ResourcePosition == null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern && _session.aktuellerBeleg.ResourcePosition != null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichernOhneStart);
                }
            }
        }

        /// <summary>
        /// Same picking logic as `changeControlsFuerOnlineKommissionierung`, for document types
        /// that continue a target document with picking on and production off. Its per-VE branch
        /// ignores the resource position, and reading the last position is wrapped in a try/catch.
        /// </summary>
        private void changeControlsFuerOnlineKommissionierungMitZielbelegFortsetzen()
        {
            if (_session == null)
                return;

            if (_session.aktuellerBeleg == null)
                return;

            if (_session.aktuellerBeleg.Belegart == null)
                return;

            if (_session.aktuellerBeleg.Belegart.ZielbelegFortsetzenModus == (int)ArbeitsplatzDefault.ZielbelegFortsetzenTyp.Kein)
                return;

            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.KeineOnlineKommissionierung)
                return;

            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus > (int)ArbeitsplatzDefault.OnlineProduktionTyp.KeineOnlineProduktion)
                return;

            BelegPosition aktuellePos = null;

            try
            {
                // On an exception, aktuellePos stays null and the failure is logged. The method
                // continues as if no position were current.
                if (_session.aktuellerBeleg.BelPosList.Count >= 1)
                {
                    aktuellePos = _session.aktuellerBeleg.BelPosList[_session.aktuellerBeleg.BelPosList.Count - 1];
                }
            }
            catch (Exception ex)
            {
                aktuellePos = null;
                // The log entry holds a method label, the exception message and the stack trace,
                // separated by newlines.
                string fehler = "frmMain.changeControlsFurZielbelegFortsetzen()\n " + ex.Message + "\n" + ex.StackTrace;
                Log.Save(fehler);
            }
            
            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelJeVE || _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelVEWarenausgangJeVE)
            {
                if (aktuellePos != null && aktuellePos.PosType == 1)
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);

                if (aktuellePos != null && aktuellePos.PosType == (int)ArbeitsplatzDefault.BelegPositionstyp.VE_Packmittel)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
                }
                else if (aktuellePos != null && aktuellePos.PosType == (int)ArbeitsplatzDefault.BelegPositionstyp.Packstueck)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern);
                }
                else if (aktuellePos == null)
                {
                    // With no current position, an empty list gives save. Any other list gives VE
                    // end.
                    if (_session.aktuellerBeleg.BelPosList.Count == 0)
                    {
                        changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern);
                    }
                    else
                    {
                        changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
                    }
                }
            }
            else if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikel || _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelVEWarenausgang)
            {
                // An empty document resets the stored state to VE start, as in
                // `changeControlsFuerOnlineKommissionierung`.
                if (_session.aktuellerBeleg.BelPosList.Count == 0)
                {
                    _showControllOnlineKommissionierung = Enumerations.ShowControllOnlineKommissionierung.ShowVEStart;
                }

                if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEStart && _session.aktuellerBeleg.ResourcePosition == null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEStart);
                }
                if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEStart && _session.aktuellerBeleg.ResourcePosition != null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichernOhneStart);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde && _session.aktuellerBeleg.ResourcePosition == null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde && _session.aktuellerBeleg.ResourcePosition != null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichernOhneStart);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern && _session.aktuellerBeleg.ResourcePosition == null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern);
                }
                else if (_showControllOnlineKommissionierung == Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern && _session.aktuellerBeleg.ResourcePosition != null)
                {
                    changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowSpeichernOhneStart);
                }
            }
        }

        /// <summary>
        /// Applies one picking state to the start, end and save buttons. Per-VE modes react to
        /// VEEnde and Speichern; first-article modes also react to VEStart and SpeichernOhneStart.
        /// Any other combination leaves the buttons untouched. The end button always takes the save
        /// button's slot.
        /// </summary>
        private void changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung showControll)
        {
            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelJeVE
                || _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelVEWarenausgangJeVE)
            {
                if (showControll == Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde)
                {
                    this.btnPosBelegSpeichern.Visible = false;
                    this.btnPosPaletteEnde.Location = this.btnPosBelegSpeichern.Location;
                    this.btnPosPaletteEnde.Visible = true;
                    this.btnPosPaletteEnde.Enabled = true;
                }
                else if (showControll == Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern)
                {
                    this.btnPosPaletteEnde.Visible = false;
                    this.btnPosPaletteEnde.Enabled = false;
                    this.btnPosBelegSpeichern.Visible = true;
                    this.btnPosBelegSpeichern.Enabled = true;
                }
            }
            else if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikel
                || _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == (int)ArbeitsplatzDefault.OnlineKommissionierungTyp.ErsterArtikelVEWarenausgang)
            {
                if (showControll == Enumerations.ShowControllOnlineKommissionierung.ShowVEStart)
                {
                    this.btnPosPaletteStart.Visible = true;
                    this.btnPosPaletteStart.Enabled = true;
                    this.btnPosPaletteEnde.Visible = false;
                    this.btnPosPaletteEnde.Enabled = false;
                    this.btnPosBelegSpeichern.Visible = true;
                    this.btnPosBelegSpeichern.Enabled = true;
                }
                else if (showControll == Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde)
                {
                    // The start button stays visible but disabled while a VE is open. Save is
                    // replaced by end in the same slot.
                    this.btnPosPaletteStart.Visible = true;
                    this.btnPosPaletteStart.Enabled = false;
                    this.btnPosPaletteEnde.Visible = true;
                    this.btnPosPaletteEnde.Location = this.btnPosBelegSpeichern.Location;
                    this.btnPosPaletteEnde.Enabled = true;
                    this.btnPosBelegSpeichern.Visible = false;
                    this.btnPosBelegSpeichern.Enabled = false;
                }
                else if (showControll == Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern)
                {
                    this.btnPosPaletteStart.Visible = true;
                    this.btnPosPaletteStart.Enabled = true;
                    this.btnPosPaletteEnde.Visible = false;
                    this.btnPosPaletteEnde.Enabled = false;
                    this.btnPosBelegSpeichern.Visible = true;
                    this.btnPosBelegSpeichern.Enabled = true;
                }
                else if (showControll == Enumerations.ShowControllOnlineKommissionierung.ShowSpeichernOhneStart)
                {
                    // Only save remains, and both palette buttons are hidden and disabled.
                    this.btnPosPaletteStart.Visible = false;
                    this.btnPosPaletteStart.Enabled = false;
                    this.btnPosPaletteEnde.Visible = false;
                    this.btnPosPaletteEnde.Enabled = false;
                    this.btnPosBelegSpeichern.Visible = true;
                    this.btnPosBelegSpeichern.Enabled = true;
                }
            }
        }
    }
}
