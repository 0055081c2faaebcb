/*
 * Checks a captured document position against the rules of the current document type and either
 * keeps, adjusts or removes it. The checks cover target and direct-production quantities, the
 * oldest expiry date, reservations, production-order batch reservations, forbidden storage
 * locations and existing stock on a target location. Small helpers open stock dialogs, show the
 * transfer target and set the position's storage location. Most checks return true when they do
 * not apply. On rejection they call DeleteBelegPosition on _session.aktuellerBeleg and set
 * _aktuelleBelegPosition to null, so the form no longer holds the removed position. The _autoSync
 * flag gates the online lookups, and getLiferungProzent can switch it off for later calls.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using belnetor.MDE.Shared;
using NORDIC_MHL;
using System.Timers;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain : Form
    {
        /// <summary>
        /// Opens a stock dialog only for an initialized article, and only when the document type
        /// sets IstLagerBestandAnzeigeDialog to Automatisch.
        /// </summary>
        private void openArtikelbestandAutomatisch2ArtikelPos(BelegPosition pos)
        {
            if (pos == null) { return; }
            if (pos.Artikel == null) { return; }
            if (pos.Artikel.IsInitialize == false) { return; }

            if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog != Enumerations.BestandAnzeigeDialog.Automatisch) { return; }

            // Articles with Chargenpflicht AusVorhanden get the batch stock dialog, which receives
            // only the article. The return keeps the article stock dialog from opening as well.
            if (pos.Artikel.Chargenpflicht == Enumerations.Chargenpflicht.AusVorhanden) { this.showChargeBestandDialog(pos.Artikel); return; }
            this.showArtikelBestandDialog(pos);
        }

        /// <summary>
        /// In palette mode, offers the batches of the form's target position
        /// (_aktuelleBelegPosition Soll) in a location dialog. This runs only when a Sollbeleg
        /// exists and SollChargenModus is komplette_Eingabe or verteilte_Eingabe. Only the article
        /// number is taken from pos. A location chosen in the dialog is written to
        /// txtPosLagerplatz.
        /// </summary>
        private void showSollChargen(BelegPosition pos)
        {

            if (_session == null) { return; }
            if (_session.Sollbeleg == null) { return; }
            if (_session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.komplette_Eingabe && _session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.verteilte_Eingabe) { return; }
            if (pos == null) { return; }
            if (!this.IsPalettenMode()) { return; }
            

            // The new list is replaced straight away, so the batches come from the target position
            // and not from pos.
            List<Structurs.PositionCharge> chargenListe = new List<Structurs.PositionCharge>();
            chargenListe = _aktuelleBelegPositionSoll.ChargenListe;
            if (chargenListe == null) { return; }
            if (chargenListe.Count == 0) { return; }

            
            
            // The same Palette instance runs the dialog and afterwards holds the selection in
            // SelectedDialogBestandLager.
            Palette pal = new Palette(_mandant, _dbManager, _tools, _session);
            String sollChargenLagerplatzeUsage = String.Empty;
            bool exception = false;
            DialogResult res = new DialogResult();
            // A failure in the dialog resets the cursor, shows the exception text with its stack
            // trace and leaves the location field unchanged.
            try
            {
                res = pal.OpenChargenLagerplatze(this.Location, pos.Artikelnummer, chargenListe, out sollChargenLagerplatzeUsage, _autoSync);
            }
            catch (Exception ex0)
            {
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                MessageBox.Show(ex0.Message + "\n" + ex0.StackTrace, "belnetor MDE");
                exception = true;
            }
            if (exception) { return; }

            // Anything other than OK, or an empty usage string, counts as no selection.
            if (res != DialogResult.OK)
            {
                return;
            }
            if (sollChargenLagerplatzeUsage == "")
            {
                return;
            }

            // A value of -1 means no location was chosen. Any other value goes into the text box
            // and is then validated through pruefenLagerPlatz.
            if (pal.SelectedDialogBestandLager != -1)
            {
                this.txtPosLagerplatz.Text = pal.SelectedDialogBestandLager.ToString();

                this.pruefenLagerPlatz();
            }

        }

        /// <summary>
        /// For storage transfers only, shows the position's target location in lblPosStatustext. A
        /// placeholder built by Strings.String from "*" and 16 is shown when there is no position
        /// or its LagerplatzID is 0.
        /// </summary>
        private void showZielLagerPlatz2Umbuchung(BelegPosition belPos)
        {
            if (!IsLagerUmbuchung()) { return; }
            if (belPos == null) { this.lblPosStatustext.Text = Strings.String("*", 16).String; return; }
            if (belPos.LagerplatzID == 0) { this.lblPosStatustext.Text = Strings.String("*", 16).String; return; }
            if (belPos.LagerplatzID != 0)
            {
                // The text shown is a placeholder from "*" and 15, followed by " = " and the
                // location's short name.
                string zielLagerplatz = Strings.String("*", 15).String;
                Lager lager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
                // The lookup uses ZielLPKennung. LagerplatzID only decides whether a target is
                // shown at all.
                lager.ReadLagerPlatzID(belPos.ZielLPKennung.ToString());
                // If the location cannot be read, the label keeps whatever text it had before.
                if (lager.IsInitialize == true)
                {
                    zielLagerplatz = zielLagerplatz + " = " + Tools.Str2Sql(lager.Kurzbezeichnung);
                    this.lblPosStatustext.Text = zielLagerplatz;
                }
            }

        }

        /// <summary>
        /// In palette mode, compares the quantity typed into txtPosMenge with the palette collis
        /// quantity of the current position. When they differ, it opens frmPositionGewicht and
        /// writes its Gesamtgewicht back into the field.
        /// </summary>
        private void chekPalettenPositionCollisMenge()
        {
            if (!IsPalettenMode()) { return; }
            
            // A quantity barcode of 10 or more characters skips the check entirely.
            if (_mengeBarCode.Length >= 10) { return; }

            if (_aktuelleBelegPosition == null) { return; }

            string strCollisMenge = this.txtPosMenge.Text.Trim();
            decimal collisMenge;
            // Any conversion error, for example an empty field, ends the check silently with the
            // field unchanged.
            try
            {
                collisMenge = Convert.ToDecimal(Tools.ChangeDecimalSeparator(strCollisMenge));
            }
            catch
            {
                return; 
            }
            decimal positionCollisMenge = _aktuelleBelegPosition.GetPalettenPosCollisMenge();
            // A position collis quantity of 0 disables the comparison. Equal values mean no
            // dialog: with 12 on the position, typing 12 does nothing, while typing 10 opens the
            // weight form.
            if (positionCollisMenge == 0) { return; }
            if (positionCollisMenge == collisMenge) { return; }

            decimal collisMengeUmrechung;
            frmPositionGewicht frm = new frmPositionGewicht(_session, _session.aktuellerBeleg.Belegart, _aktuelleBelegPosition, _tools, _mengeBarCode);
            frm.ShowDialog();
            // Whatever the dialog result, the form's Gesamtgewicht replaces the typed quantity.
            if (frm.DialogResult == DialogResult.OK)
            {
                collisMengeUmrechung = frm.Gesamtgewicht;
                this.txtPosMenge.Text = collisMengeUmrechung.ToString("G0");

            }
            else
            {
                collisMengeUmrechung = frm.Gesamtgewicht;
                this.txtPosMenge.Text = collisMengeUmrechung.ToString("G0");
            }
            // The modal form is disposed explicitly once its value has been read.
            frm.Dispose();
            frm = null;
        }

        /// <summary>
        /// Prüfung für Produktionsbelege (zb Direktprod.)
        /// </summary>
        /// <param name="belPos"></param>
        private bool checkDirektproduktionMenge2Artikel(BelegPosition belPos)
        {
            // Limits the captured quantity of an article in direct production to the resource
            // position's quantity times the target quantity per unit. It applies only in
            // ProduktionAusDirektproduktion mode, on documents that are not target-based, and when
            // both Direktproduktion and ResourcePosition are set.
            bool ret = true;
            if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != Enumerations.OnlineProduktionMode.ProduktionAusDirektproduktion)
            {
                return ret;
            }
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return ret;
            }
            if (_session.Direktproduktion == null)
            {
                return ret;
            }

            if (_session.aktuellerBeleg.ResourcePosition == null)
            {
                return ret;
            }

            // An article missing from the resource fails the check with no message and no
            // deletion.
            if (!_session.Direktproduktion.IstArtikelInRessourceExist(belPos.Artikelnummer, belPos.AuspraegungID))
            {
                ret = false;
                return ret;
            }

            // Sums the quantity already captured in the current document for this article,
            // variant, unit, conversion, colour, price and status ID. It passes 0 as the first
            // argument, where checkSollMenge2Artikel passes a position ID.
            decimal menge2Artikel = _session.aktuellerBeleg.GetMenge2Artikel(0, belPos.Artikelnummer, belPos.AuspraegungID, belPos.MengeArt, belPos.Mengeneinheit, belPos.MengeUmrechnung, belPos.FarbeID, belPos.Einzelpreis.GetValueOrDefault(), belPos.MdeBelPosStID);

            double sollMengePro1Artikel = _session.Direktproduktion.GetSollMengePro1Dbl(belPos.Artikelnummer, belPos.AuspraegungID);

            double sollMengeArtikel = Convert.ToDouble(_session.aktuellerBeleg.ResourcePosition.Menge);

            // The maximum is computed in double, then rounded to the position's MengeNKS decimals
            // with decimal.Round, which rounds midpoints to even. Example: 3 × 0.3333 = 0.9999,
            // which with 2 decimals becomes 1.00.
            decimal restMengeMax = Convert.ToDecimal(sollMengeArtikel * sollMengePro1Artikel);

            restMengeMax = decimal.Round(restMengeMax, belPos.MengeNKS);

            // A maximum of zero or less means no limit is applied.
            if (restMengeMax <= 0)
            {
                return ret;
            }

            // Example: resource quantity 20 and 0.25 per unit give a maximum of 5. A captured
            // total of 6 shows message 5049 with the article, 6 and 5.
            if (menge2Artikel > restMengeMax)
            {
                DialogResult res = Messages.ZeigeMeldung(5049, new string[] { belPos.Artikelnummer, menge2Artikel.ToString("G0"), restMengeMax.ToString("G0") });
                if (res == DialogResult.Yes)
                {
                    ret = true;
                }
                else
                {
                    // Rejection removes the form's current position by its Index. belPos only
                    // supplies the figures.
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                    ret = false;
                }
            }
            return ret;
        }

        /// <summary>
        /// Compares the captured quantity with the referenced target position. It applies only on
        /// target-based documents that have target positions, a current position and a non-null
        /// belPos.
        /// </summary>
        private bool checkSollMenge2Artikel(BelegPosition belPos)
        {
            // prüfen ob die gescannte Menge höher als die in der Sollposition ist.
            bool ret = true;
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg) { return ret; }
            if (_session.Sollbeleg.BelPosList.Count == 0) { return ret; }
            if (_aktuelleBelegPosition == null) { return ret; }
            if (belPos == null) { return ret; }

            BelegPosition refPos = belPos.ReferenzBelegPositionSoll;
            // An article that is not in the target document fails the check with no message and no
            // deletion.
            if (!_session.Sollbeleg.IstArtikelInBelegExist(belPos.Artikelnummer, belPos.AuspraegungID))
            {
                ret = false;
                return ret;
            }

            // With no referenced target position, message 5181 asks whether to keep the position.
            // Yes keeps it and returns true; any other answer deletes the current position.
            if (refPos == null)
            {
                DialogResult resSoll = Messages.ZeigeMeldung(5181, new string[] { belPos.Artikelnummer, belPos.Menge.ToString(), belPos.Mengeneinheit });
                if (resSoll == DialogResult.Yes)
                {
                    ret = true;
                    return ret;
                }
                else
                {
                    ret = false;
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                    return ret;
                }
            }

            if (refPos == null) { return ret; }
            // restMenge is the open remainder the Sollbeleg reports for the reference position.
            // erfasstMenge sums the current document's quantity for the reference position's keys.
            decimal restMenge = _session.Sollbeleg.GetRestMenge2Artikel(_session.aktuellerBeleg, refPos);
            decimal erfasstMenge = _session.aktuellerBeleg.GetMenge2Artikel(refPos.MdeBelPosID, refPos.Artikelnummer, refPos.AuspraegungID, refPos.MengeArt, refPos.Mengeneinheit, refPos.MengeUmrechnung, refPos.FarbeID,  refPos.Einzelpreis.GetValueOrDefault(), refPos.MdeBelPosStID);

            if (_session.aktuellerBeleg.Belegart.IstUeberUnterLieferungPruefen)
            {
                
                // The target quantity here is read with belPos's keys, while the remainder above
                // uses refPos.
                decimal sollMenge = _session.Sollbeleg.GetMenge2Artikel(belPos.MdeBelPosID,belPos.Artikelnummer, belPos.AuspraegungID, belPos.MengeArt, belPos.Mengeneinheit, belPos.MengeUmrechnung, belPos.FarbeID, belPos.Einzelpreis.GetValueOrDefault(), belPos.MdeBelPosStID);
                decimal ueberlieferungProzent;
                decimal unterlieferungProzent;
                this.getLiferungProzent(belPos.Artikelnummer, erfasstMenge, out ueberlieferungProzent, out unterlieferungProzent);
                if (ueberlieferungProzent > 0 && sollMenge != 0)
                {
                    // The deviation is the absolute percentage difference from the target.
                    // Example: captured 105 against a target of 100 gives |100 − 105| = 5, so a
                    // tolerance of 10 accepts it. A shortfall to 95 also gives 5. Only
                    // ueberlieferungProzent is compared, and sollMenge != 0 guards the division.
                    decimal diiferenz = Math.Abs(100 - ((erfasstMenge * 100) / sollMenge));
                    // Accepting within tolerance returns at once and skips the remainder check
                    // below.
                    if (ueberlieferungProzent >= diiferenz)
                    {
                        ret = true;
                        return ret;
                    }
                }
            }

           

            // A negative remainder means more was captured than the target allows. The result is
            // false from here unless the user confirms.
            if (restMenge < 0)
            {
                ret = false;
                decimal sollMengeGesamt = _session.Sollbeleg.GetMenge2Artikel(refPos.MdeBelPosID, refPos.Artikelnummer, refPos.AuspraegungID, refPos.MengeArt, refPos.Mengeneinheit, refPos.MengeUmrechnung, refPos.FarbeID, refPos.Einzelpreis.GetValueOrDefault(), refPos.MdeBelPosStID);
                decimal erfasstMengeGesamt = _session.Sollbeleg.GetMengeVerarbeitet2Artikel(refPos.MdeBelPosID, refPos.Artikelnummer, refPos.AuspraegungID, refPos.MengeArt, refPos.Mengeneinheit, refPos.MengeUmrechnung, refPos.FarbeID, refPos.Einzelpreis.GetValueOrDefault(), refPos.MdeBelPosStID);
                decimal gescannteMenge = _session.Sollbeleg.GetMengeErfasst2Artikel(refPos.MdeBelPosID, refPos.Artikelnummer, refPos.AuspraegungID, refPos.MengeArt, refPos.Mengeneinheit, refPos.MengeUmrechnung, refPos.FarbeID, refPos.Einzelpreis.GetValueOrDefault(), refPos.MdeBelPosStID);
                // The quantity still open is the target minus processed minus scanned. Example:
                // 100 − 60 − 30 = 10 is shown next to the captured amount.
                sollMengeGesamt = sollMengeGesamt - erfasstMengeGesamt - gescannteMenge;
                // When nothing is open, the method returns false without a message and keeps the
                // position.
                if (sollMengeGesamt == 0) { return ret; }
                DialogResult resSoll = Messages.ZeigeMeldung(5049, new string[] { belPos.Artikelnummer, erfasstMenge.ToString("G0"), sollMengeGesamt.ToString("G0") });
                if (resSoll == DialogResult.Yes)
                {
                    ret = true;
                }
                else
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                    ret = false;
                }
            }

            return ret;
        }

        /// <summary>
        /// Both outputs are set to 0 first, so callers get zeros whenever tolerance checking is off
        /// or _autoSync is false.
        /// </summary>
        private void getLiferungProzent(String artikelnummer, decimal menge, out decimal ueberlieferungProzent, out decimal unterlieferungProzent)
        {
            ueberlieferungProzent = 0; unterlieferungProzent = 0;
            if (_session.aktuellerBeleg.Belegart.IstUeberUnterLieferungPruefen == false) { return; }
            if (_autoSync == false) { return; }

            try
            {
                // The percentages are looked up for the target document's Empfaenger and the given
                // article and quantity.
                _session.Sollbeleg.GetLieferungProzent(_session.Sollbeleg.Empfaenger, artikelnummer, menge, out ueberlieferungProzent, out unterlieferungProzent);
            
            }
            catch (Exception ex0)
            {
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                if (Messages.ZeigeMeldung(5151, ex0.Message) == DialogResult.Yes)
                {
                    _autoSync = false;
                }
            }


        }
        /// <summary>
        /// Checks whether an older batch than the captured one exists, using batch stock or palette
        /// stock as the MitPruefungAeltestesVerfallsdatum mode selects. It is skipped when
        /// _autoSync is off, when the mode is NichtPruefen, when there is no article, and for
        /// AppPalette and MischPalette positions. Once an older batch is found, the result is false
        /// whatever the user answers.
        /// </summary>
        private bool checkAltersteVerfalsdatum(BelegPosition belPos)
        {
            bool ret = true;
            bool exist = false;
            String verfalsdatum = "";

            if (_autoSync == false) { return ret; }

            if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.NichtPruefen) { return ret; }
            if (belPos == null) { return ret; }
            if (belPos.Artikel == null) { return ret; }
            if (belPos.Typ == Enumerations.PositionTyp.AppPalette) { return ret; }
            if (belPos.Typ == Enumerations.PositionTyp.MischPalette) { return ret; }
            // Set only when this method loads the batch stock itself, so that only stock it loaded
            // is cleared again afterwards.
            bool chargeBestandAusVorhandenExist = false;
            DataTable dtBestandChaPosAltestesVerfalsdatum = null;
            Palette pal = null;
            if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusChargenBestand || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaWennChargenBestandNichtExistAusPalettenBestand
                || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.UnterBestandAusChargenBestandJaAusPalettenBestandNein)
            {
                if (belPos.Artikel.ArtikelLagerplatzbestaendeChargen == null)
                {
                    // Loads the batch stock into the article, where it is read from
                    // ArtikelLagerplatzbestaendeChargen on the next line.
                    belPos.Artikel.GetLagerBestandChargen(0, _mandant.MandantID, belPos.Artikelnummer, belPos.AuspraegungID);
                    chargeBestandAusVorhandenExist = true;
                }
                dtBestandChaPosAltestesVerfalsdatum = belPos.Artikel.ArtikelLagerplatzbestaendeChargen;
            }
            else if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusPalettenBestand
                 || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.NeinWennChargenBestandNichtExistAusPalettenBestand)
            {
                // pal is kept because the palette stock dialog further down is opened on it. The
                // position's own palette is used when it has one.
                if (belPos.Palette == null)
                {
                    pal = new Palette(_mandant, _dbManager, _tools, _session);
                    dtBestandChaPosAltestesVerfalsdatum = pal.GetAltestesVerfalsdatum(belPos.Artikelnummer, belPos.AuspraegungID, belPos.MdeBelID, belPos.MdeBelPosID);
                }
                else
                {
                    pal = belPos.Palette;
                    dtBestandChaPosAltestesVerfalsdatum = belPos.Palette.GetAltestesVerfalsdatum(belPos.Artikelnummer, belPos.AuspraegungID, belPos.MdeBelID, belPos.MdeBelPosID);
                }
            }

            // When no stock table was obtained, the check passes.
            if (dtBestandChaPosAltestesVerfalsdatum == null)
            {
                return ret;
            }

            // IstAltereChargeExist also returns the older expiry date, which the batch stock
            // dialog is opened with.
            exist = belPos.IstAltereChargeExist(out verfalsdatum, dtBestandChaPosAltestesVerfalsdatum);
            if (exist == false)
            {
                if (chargeBestandAusVorhandenExist) { belPos.Artikel.ClearLagerplatzbestaende(); }
                return ret;
            }

            ret = false;
            // res starts as None. The Ja modes show 5261 without reading the answer, so None still
            // lets the stock dialog open at the next step.
            DialogResult res = DialogResult.None;
            if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusChargenBestand 
                || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusPalettenBestand
                || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaWennChargenBestandNichtExistAusPalettenBestand)
            {
                Messages.ZeigeMeldung(5261);
            }
            else if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.UnterBestandAusChargenBestandJaAusPalettenBestandNein
                || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.NeinWennChargenBestandNichtExistAusPalettenBestand)
            {
                res = Messages.ZeigeMeldung(5262);
            }

            if (res == DialogResult.None || res == DialogResult.Yes)
            {
                // The stock dialog opens only when IstLagerBestandAnzeigeDialog is ArtikelBestand
                // or Automatisch. Its result replaces res, so in the non-deleting modes cancelling
                // the dialog still removes the position.
                if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.BestandAnzeigeDialog.ArtikelBestand
                    || _session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == Enumerations.BestandAnzeigeDialog.Automatisch)
                {
                    if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusChargenBestand
                        || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaWennChargenBestandNichtExistAusPalettenBestand
                        || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.UnterBestandAusChargenBestandJaAusPalettenBestandNein)
                    {
                        res = belPos.Artikel.OpenLagerBestandChargenDialog(verfalsdatum);
                    }
                    else if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusPalettenBestand
                        || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.NeinWennChargenBestandNichtExistAusPalettenBestand)
                    {
                        res = pal.OpenPalettenBestandMitAltestesVerfalsdatumForm(this.Location, belPos.Artikelnummer, belPos.AuspraegungID, belPos.MengeArt, _session.aktuellerBeleg);
                    }
                }
            }

            // The three Ja modes always delete. The UnterBestand and Nein modes delete only when
            // the answer or dialog result is No or Cancel.
            bool deletePos = false;
            if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusChargenBestand
                || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaAusPalettenBestand
                || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.JaWennChargenBestandNichtExistAusPalettenBestand)
            {
                deletePos = true;
            }
            else if (_session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.UnterBestandAusChargenBestandJaAusPalettenBestandNein
                || _session.aktuellerBeleg.Belegart.MitPruefungAeltestesVerfallsdatum == Enumerations.PruefungMitAeltestesVerfallsdatum.NeinWennChargenBestandNichtExistAusPalettenBestand)
            {
                deletePos = false;
            }

            if (deletePos)
            {
                // The form's current position is deleted by its Index, not belPos.
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
            else if (deletePos == false)
            {
                if (res == DialogResult.No || res == DialogResult.Cancel)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    _aktuelleBelegPosition = null;
                }
            }

            // Cached batch stock that this method loaded is released whether or not the position
            // was kept.
            if (chargeBestandAusVorhandenExist)
            {
                belPos.Artikel.ClearLagerplatzbestaende();
            }


            return ret;
        }

        /// <summary>
        /// Checks reservations in two passes: a quantity pass for articles without batches, then a
        /// batch pass. ReservierungPruefen picks the reaction. MitFrage asks and deletes on No,
        /// MitWarnung informs and deletes, and the Verursacher variants open the Reservierung
        /// dialog, deleting on Cancel or always.
        /// </summary>
        private bool checkReservierungMenge(BelegPosition belPos)
        {
            bool ret = true;
            if (belPos == null) { return ret; }
            if (_session == null)  { return ret; }
            if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == 0) { return ret; }

            // Lets pending window messages be processed before the possibly slow reservation
            // setup.
            Application.DoEvents();
            // The Reservierung object is created once per position and cached on belPos, so later
            // calls reuse it and its initialization state.
            if (belPos.Reservirung == null) { belPos.Reservirung = new Reservierung(_session, belPos, _autoSync);  }
            if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == 0) { return ret; }
            if (belPos.Reservirung.PositionNichtPruefen) { return ret; }
            
            // Stock is loaded only on first use, with a wait cursor shown meanwhile.
            if (belPos.Reservirung.IsInitialize == false)
            {
                Cursor.Current = Cursors.WaitCursor;
                belPos.Reservirung.InitBestand();
                Cursor.Current = Cursors.Default;
            }

            ret = true;
            bool del = false;
            // Both flags start true, so batch-managed articles, which skip the quantity pass,
            // cannot fail it.
            bool lagerExist = true;
            bool lagerplatzExist = true;
            if (belPos.Artikel.Chargenpflicht == Enumerations.ChargenPflicht.KeineCharge)
            {
                belPos.Reservirung.CheckReservierungenMenge(out lagerExist, out lagerplatzExist);
            }
           
            bool anzeigeMeldung = true;
            // A missing location is checked before missing stock. Only one of the two reactions
            // runs per pass.
            if (lagerplatzExist == false)
            {
                if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitFrage) { if (Messages.ZeigeMeldung(5354) == DialogResult.No) { del = true; } }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitWarnung) { Messages.ZeigeMeldung(5355); del = true; }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiFrage) 
                {
                    string msgText = Messages.MeldungString(5354);
                    if (belPos.Reservirung.OpenReservierungenVerursacherDialog(false, false, null, msgText) == DialogResult.Cancel) { del = true; }
                }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiWarning)
                {
                    string msgText = Messages.MeldungString(5355);
                    belPos.Reservirung.OpenReservierungenVerursacherDialog(false, true, null, msgText);
                    del = true; 
                }
                // After a location reaction in the first pass, the batch pass skips its location
                // message, though its stock branch can still run.
                anzeigeMeldung = false;
            }
            else if (lagerExist == false)
            {
                if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitFrage) { if (Messages.ZeigeMeldung(5263) == DialogResult.No) { del = true; } }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitWarnung) { Messages.ZeigeMeldung(5264); del = true; }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiFrage)
                {
                    string msgText = Messages.MeldungString(5263);
                    if (belPos.Reservirung.OpenReservierungenVerursacherDialog(false, false, null, msgText) == DialogResult.Cancel) { del = true; }
                }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiWarning)
                {
                    string msgText = Messages.MeldungString(5264);
                    belPos.Reservirung.OpenReservierungenVerursacherDialog(false, true, null, msgText);
                    del = true;
                }
            }

            
            // A deletion in the first pass returns false and skips the batch pass.
            if (del)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(belPos.Index);
                belPos = null;
                ret = false;
            }
            if (belPos == null) { return ret; }

            lagerExist = true;
            lagerplatzExist = true;
            List<String> lagerplatzListe = new List<string>();
            // The batch pass also returns the locations concerned, which are shown in the messages
            // below.
            belPos.Reservirung.CheckReservierungenMengeChargen(out lagerExist, out lagerplatzExist, out lagerplatzListe);
            del = false;

            if (lagerplatzExist == false && anzeigeMeldung != false)
            {
                if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitFrage) { if (Messages.ZeigeMeldung(5356) == DialogResult.No) { del = true; } }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitWarnung) { Messages.ZeigeMeldung(5357); del = true; }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiFrage)
                {
                    string msgText = Messages.MeldungString(5356);
                    if (belPos.Reservirung.OpenReservierungenVerursacherDialog(false, false, null, msgText) == DialogResult.Cancel) { del = true; }
                }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiWarning)
                {
                    string msgText = Messages.MeldungString(5357);
                    belPos.Reservirung.OpenReservierungenVerursacherDialog(false, true, null, msgText);
                    del = true;
                } 
            }
            else if (lagerExist == false && lagerplatzListe.Count > 0)
            {
                string liste = String.Empty;
                for (int i = 0; i < lagerplatzListe.Count; i++)
                {
                    if (liste == String.Empty) { liste = lagerplatzListe[i]; }
                    else { liste = liste + "," + lagerplatzListe[i]; }
                }
                if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitFrage) 
                { 
                    if (Messages.ZeigeMeldung(5265, liste) == DialogResult.No) { del = true; } 
                }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.MitWarnung) 
                {
                    Messages.ZeigeMeldung(5266, liste); 
                    del = true; 
                }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiFrage)
                {
                    // The Verursacher variants here reuse message texts 5263 and 5264 and hand the
                    // location list to the dialog.
                    string msgText = Messages.MeldungString(5263);
                    if (belPos.Reservirung.OpenReservierungenVerursacherDialog(false, false, lagerplatzListe, msgText) == DialogResult.Cancel) { del = true; }
                }
                else if (_session.aktuellerBeleg.Belegart.ReservierungPruefen == Enumerations.ReservierungPruefen.AnzeigeNurVerursacherBeiWarning)
                {
                    string msgText = Messages.MeldungString(5264);
                    belPos.Reservirung.OpenReservierungenVerursacherDialog(false, true, lagerplatzListe, msgText);
                    del = true;
                } 
            }


            if (del)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(belPos.Index);
                belPos = null;
                ret = false;
            }


            return ret;
        }

        /// <summary>
        /// Checks the position's batches against the reservations of the production order FaBelID.
        /// It is skipped when the check mode is 0, FaBelID is 0 or the position has no batches.
        /// CheckReservierungenChargen returns true on success, otherwise false plus the offending
        /// entries in upcList.
        /// </summary>
        private bool checkReservierungChargen(BelegPosition belPos)
        {
            bool ret = true;
            if (belPos == null) { return ret; }
            if (_session == null) { return ret; }
            if (_session.aktuellerBeleg.Belegart.MitFAChargenReservierungPruefen == 0) { return ret; }
            if (_session.aktuellerBeleg.FaBelID == 0) { return ret; }
            if (belPos.ChargenListe.Count == 0) { return ret; }

            Application.DoEvents();
            if (belPos.Reservirung == null) { belPos.Reservirung = new Reservierung(_session, belPos, _autoSync); }
            
            List<String> upcList = new List<string>();
            ret = belPos.Reservirung.CheckReservierungenChargen(_session.aktuellerBeleg.FaBelID, belPos.ChargenListe, out upcList);
            if (ret) { return ret; }

            string liste = String.Empty;
            for (int i = 0; i < upcList.Count; i++)
            {
                if (liste == String.Empty) { liste = upcList[i]; }
                else { liste = liste + "," + upcList[i]; }
            }
            // Mode 1 informs and deletes, and mode 2 deletes on No. Any other non-zero mode
            // returns false with no message and no deletion.
            if (_session.aktuellerBeleg.Belegart.MitFAChargenReservierungPruefen == 1)
            {
                Messages.ZeigeMeldung(5267,new string[] {liste, _session.aktuellerBeleg.FaBelID.ToString()}); 
                _session.aktuellerBeleg.DeleteBelegPosition(belPos.Index);
                belPos = null;
                ret = false;
            }
            else if (_session.aktuellerBeleg.Belegart.MitFAChargenReservierungPruefen == 2)
            {
                if (Messages.ZeigeMeldung(5268, new string[] { liste, _session.aktuellerBeleg.FaBelID.ToString() }) == DialogResult.No)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(belPos.Index);
                    belPos = null;
                    ret = false;
                }
            }
            return ret;
        }

        /// <summary>
        /// Sets the position's storage location in a fixed order: the palette proposal first, then
        /// the article location ID, then the two SetLagerPlatz calls.
        /// </summary>
        private void setPositionLager(BelegPosition belpos, Artikel artikel, Palette palette, PaletteApplikator paletteApp)
        {
            int z_lpID = 0;
            Structurs.LagerPosition lastPosition = new Structurs.LagerPosition();
            

            if (belpos == null) { return; }


            setPositionLagerAusPaletteVorschlag(belpos);

            
                z_lpID = getArtikelLagerPlatzID(belpos, artikel, palette, paletteApp);
            

            // lastPosition starts as a default struct and is passed by ref. Whatever it holds
            // afterwards is applied by the second overload, so the two calls must stay in this
            // order.
            belpos.SetLagerPlatz(_konfigurator.Settings.PalettenMode, _aktuelleLagerplatzId, z_lpID, ref lastPosition);

            belpos.SetLagerPlatz(lastPosition);

        }

        /// <summary>
        /// Online only, for target-based documents whose VorschlagSollPosition is not Nein. Asks
        /// the Sollbeleg for a proposed next position.
        /// </summary>
        private void ausfuerenGetNeztPositionVorschlag(BelegPosition belpos)
        {
            if (!_dbManager.Konfiguration.Settings.Online) { return; }
            if (_session == null) { return; }
            if (_session.aktuellerBeleg == null) { return; }
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == false) { return; }
            if (_session.aktuellerBeleg.Belegart.VorschlagSollPosition == Enumerations.VorschlagAufSollPosition.Nein) { return; }
            if (belpos == null) { return; }
            if (belpos.ReferenzBelegPositionSoll == null) { return; }

            BelegPosition vorschlag = _session.Sollbeleg.GetNeztPositionVorschlag(_session.aktuellerBeleg, belpos.ReferenzBelegPositionSoll);
            if (vorschlag != null)
            {
                // The proposal's location and origin are copied onto the referenced target
                // position, not onto belpos. A null proposal leaves both unchanged.
                belpos.ReferenzBelegPositionSoll.LagerplatzID = vorschlag.LagerplatzID;
                belpos.ReferenzBelegPositionSoll.HerkunftsLPKennung = vorschlag.HerkunftsLPKennung;
            }

        }


        /// <summary>
        /// Applies the document type's lists of forbidden locations to the position. A palette on a
        /// forbidden location removes the position. Forbidden origin or storage location IDs are
        /// reset to 0 and the position is kept.
        /// </summary>
        private void chekVerbotenelager(BelegPosition belpos)
        {
            if (_session == null) { return; }
            if (_session.aktuellerBeleg == null) { return; }
            if (belpos == null) { return; }

            bool istVerboten = false;

            if (_session.aktuellerBeleg.Belegart.VerboteneLagerorte != String.Empty)
            {
                if (belpos.Palette != null && belpos.Palette.LagerPlatzID != 0) 
                {
                    istVerboten = this.istLagerortVerboten(_session.aktuellerBeleg.Belegart.VerboteneLagerorte, belpos.Palette.LagerPlatzID);
                    if (istVerboten) 
                    { 
                        // Deletion uses belpos.Index but clears the form's current position, and
                        // the return skips the remaining location checks.
                        _session.aktuellerBeleg.DeleteBelegPosition(belpos.Index); 
                        _aktuelleBelegPosition = null;
                        return;
                    }
                }


                if (belpos.HerkunftsLPKennung != 0)
                {
                    istVerboten = this.istLagerortVerboten(_session.aktuellerBeleg.Belegart.VerboteneLagerorte, belpos.HerkunftsLPKennung);
                    if (istVerboten) { belpos.HerkunftsLPKennung = 0; }
                }

                if (belpos.LagerplatzID != 0)
                {
                    istVerboten = this.istLagerortVerboten(_session.aktuellerBeleg.Belegart.VerboteneLagerorte, belpos.LagerplatzID);
                    if (istVerboten) { belpos.LagerplatzID = 0; }
                }

            }

            // The target list is checked only for incoming, non-collective documents and runs even
            // when the first list is empty. A forbidden ZielLPKennung clears both LagerplatzID and
            // ZielLPKennung.
            if (_session.aktuellerBeleg.Belegart.VerboteneZilelLagerorte != String.Empty && this.IsZugang() && !this.IsSammelBeleg())
            {
                istVerboten = this.istLagerortVerboten(_session.aktuellerBeleg.Belegart.VerboteneZilelLagerorte, belpos.ZielLPKennung);
                if (istVerboten) { belpos.LagerplatzID = 0; belpos.ZielLPKennung = 0; }
            }
        }

        /// <summary>
        /// Adds two filters before delegating: collective documents are skipped, and the document
        /// type's Bestandswirkung must equal the given value. The overload below repeats the other
        /// guards so it can also be called on its own.
        /// </summary>
        private bool chekBestandAufZielLagerFuerPosition(BelegPosition pos, Enumerations.Bestandswirkung bestandswirkung)
        {
            bool ret = true;
            if (pos == null) { return ret; }
            if (_dbManager.Konfiguration.Settings.Online == false) { return ret; }
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == 0) { return ret; }
            if (_session.aktuellerBeleg.Belegart.IstSammelbeleg == true) { return ret; }
            if (_session.aktuellerBeleg.Belegart.Bestandswirkung != (Int16)bestandswirkung) { return ret; }

            int z_lpID = pos.LagerplatzID;
            if (z_lpID == 0) { return ret; }

            ret = this.chekBestandAufZielLagerFuerPosition(pos);
            return ret;
        }

        private bool chekBestandAufZielLagerFuerPosition(BelegPosition pos)
        {
            bool ret = true;
            if (pos == null) { return ret; }
            if (_dbManager.Konfiguration.Settings.Online == false) { return ret; }
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == 0) { return ret; }

            int z_lpID = pos.LagerplatzID;
            if (z_lpID == 0) { return ret; }

            // Sums stock per article, variant, location, storage key and client for the position's
            // LagerplatzID and the current client. Any returned row, whatever its sum, counts as
            // existing stock.
            string sql = "Select Sum(KHKLagerplatzbestaende.Bestand) as BestandProLP, KHKLagerplatzbestaende.PlatzID, KHKLagerplatzbestaende.Lagerkennung, "
                       + "    KHKLagerplatzbestaende.Artikelnummer, KHKLagerplatzbestaende.AuspraegungID, KHKLagerplatzbestaende.Mandant "
                       + "From KHKLagerplatzbestaende "
                       + "where KHKLagerplatzbestaende.PlatzID = " + z_lpID.ToString()
                       + " And KHKLagerplatzbestaende.Mandant = " + _mandant.MandantID.ToString()
                       + " Group by KHKLagerplatzbestaende.Artikelnummer, KHKLagerplatzbestaende.AuspraegungID, KHKLagerplatzbestaende.PlatzID, KHKLagerplatzbestaende.LagerKennung "
                       + "     , KHKLagerplatzbestaende.Mandant";
            DataTable dtLpBestand = _dbManager.GetDataTable(sql, "KHKLagerplatzbestaende");
            if (dtLpBestand == null) { return ret; }
            // A null or empty result means the location holds nothing, and the check passes.
            if (dtLpBestand.Rows.Count == 0) { return ret; }

            bool del = false;
            DialogResult res = new DialogResult();
            // Mode 1 shows 5214 and deletes the position but still returns true. Mode 2 asks with
            // 5215 and on No clears LagerplatzID and ZielLPKennung, returns false and keeps the
            // position. Mode 3 only informs with 5216. Any other value passes silently.
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == 1)
            {
                Messages.ZeigeMeldung(5214, z_lpID.ToString());
                del = true;
                ret = true;
            }
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == 2)
            {
                res = Messages.ZeigeMeldung(5215, z_lpID.ToString());
                if (res == DialogResult.No) 
                { 
                    pos.LagerplatzID = 0; pos.ZielLPKennung = 0;
                    ret = false;
                }
            }
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == 3)
            {
                Messages.ZeigeMeldung(5216, z_lpID.ToString());
                ret = true;
            }
            if (del)
            {
                // Removal uses pos.Index and also clears the form's current position.
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }


            return ret;
        }
    }

}
