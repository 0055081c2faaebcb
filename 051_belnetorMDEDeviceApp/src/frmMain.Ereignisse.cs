/*
 * Event handlers for the main form: the quantity-field validation pipeline, the secondary
 * colli-count field, position navigation, document-type selection, login and logout, data sending,
 * shutdown, keyboard shortcuts, database file selection and the painting of image buttons. Most
 * handlers read or change shared form state, above all _session and _aktuelleBelegPosition, which
 * helper calls may set to null midway, so the handlers check it again after such calls.
 * txtPosMenge2_Validating and KeyPress_abfangen work as a pair through
 * _colli_menge_enter_KeyPress_Cancel: validation sets the flag on a colli mismatch, and the next
 * Enter in the colli field clears it and sends focus back to the main quantity field.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.Serialization.Json;
using System.ServiceModel;
using System.Text;
using System.Web.Services.Description;
using System.Windows.Forms;
using belnetor.MDE.Interface;
using belnetor.MDE.Shared;
using Microsoft.WindowsCE.Forms;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        private void txtPosMenge_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            string positionMenge = "";
            decimal pMenge = 0;
            // With no session there is no document to book a quantity into.
            if (_session == null) return;
            if (IstCancelFuerValidating()) return;
            string menge = txtPosMenge.Text;
            // Only spaces are trimmed, not tabs or other whitespace; the trimmed value is written
            // back so the later helpers that read txtPosMenge.Text see it.
            menge = menge.TrimStart(' ');
            menge = menge.TrimEnd(' ');
            
            txtPosMenge.Text = menge;

            // menge is passed by ref, so this call may rewrite the local value; txtPosMenge.Text
            // was already assigned above, so such a rewrite only reaches the two checks below.
            pruefenSonderNVEnummer(ref menge);

            // When either check matches, the handler sets the Enter-cancel flag and returns
            // without touching e.Cancel, so validation itself does not block the focus change.
            if (istVEinMengefeldInArtikelPosition(menge))
            {
                _menge_enter_KeyPress_Cancel = true;
                return;
            }
            if (istVEinMengefeldInVEPosition(menge))
            {
                _menge_enter_KeyPress_Cancel = true;
                return;
            }

            // These helpers run in this order and each may rewrite txtPosMenge.Text; only
            // SetMengeAusWaage gets e and can cancel it, which the check at the e != null block
            // picks up.
            chekPalettenPositionCollisMenge();
            SetGewichtAusBarCode();
            SetGRAIausBarCode();
            SetMengeAusWaage(e);

            // Without a current position the field is cleared, so the empty-text check below ends
            // the handler.
            if (_aktuelleBelegPosition == null)
            {
                txtPosMenge.Text = "";
            }

            // A cancel raised by the scale helper empties the field and keeps focus there instead
            // of booking anything.
            if (e != null)
            {
                if (e.Cancel)
                {
                    txtPosMenge.Text = String.Empty;
                    txtPosMenge.Focus();

                    return;
                }
            }

            if (txtPosMenge.Text == null)
                return;

            if (txtPosMenge.Text == "")
                return;
            // SetMengeAusBarCode only runs for non-empty text, and positionMenge captures the text
            // after that helper may have changed it.
            SetMengeAusBarCode();
            positionMenge = txtPosMenge.Text;
            // While an existing position is being edited, the handler stops after normalization
            // and does no parsing, checks or booking.
            if (_istBearbeitenPosition == true) return;
            try
            {
                // A semicolon in the quantity is rejected with message 407, the same message the
                // catch block logs for unreadable input.
                if (txtPosMenge.Text.IndexOf(';') >= 0)
                {
                    Messages.ZeigeMeldung(407);
                    txtPosMenge.Text = "";
                    return;
                }
                // The SqlMoney parse works as a format check: text it cannot read throws and lands
                // in the catch block before the decimal conversion.
                SqlMoney tmpValue = SqlMoney.Parse(Tools.ChangeDecimalSeparator(positionMenge));
                pMenge = System.Convert.ToDecimal(Tools.ChangeDecimalSeparator(positionMenge));
                // The field shows the parsed decimal formatted with "G0", replacing whatever
                // separator form the user typed.
                txtPosMenge.Text = pMenge.ToString("G0");
               
                if (_aktuelleBelegPosition != null && e != null && !e.Cancel)
                {
                    // executeEvents gets the quantity as a Decimal parameter; if its Value comes
                    // back different, pMenge takes the new value. The cast expects Value to still
                    // hold a decimal.
                    SqlParameter mengenParam = new SqlParameter("@Menge", SqlDbType.Decimal);
                    mengenParam.Value = pMenge;
                    executeEvents(_aktuelleBelegPosition, "txtPosMenge_Validating", mengenParam);
                    if (mengenParam != null && mengenParam.Value != null)
                    {
                        decimal sqlMenge = (decimal)mengenParam.Value;
                        if (pMenge != sqlMenge)
                        {
                            pMenge = sqlMenge;
                        }
                    }
                }


                // A quantity that ChekMenge2Position rejects clears and reselects the field and
                // cancels validation so focus stays here.
                if (!ChekMenge2Position(pMenge))
                {
                    txtPosMenge.Text = String.Empty;
                    txtPosMenge.SelectAll();
                    txtPosMenge.Focus();
                    if (e != null)
                    {
                        e.Cancel = true;
                    }
                    return;
                }

                // Called before the null check because the tolerance check may drop the current
                // position; the same "0" plus showTab2BelegPos(null) reset repeats after each
                // later call that can clear it.
                pruefungSollToleranzPositionMax(_aktuelleBelegPosition, pMenge);

                if (_aktuelleBelegPosition == null)
                {
                    txtPosMenge.Text = "0";
                    showTab2BelegPos(null);
                    return;
                }
                else
                {
                    // Changing a quantity that was already nonzero deletes the temporary scanned
                    // positions in online mode, e.g. Menge 5 changed to 3 deletes them, while a
                    // new position with Menge 0 keeps them.
                    if (_aktuelleBelegPosition.Menge != 0 && _aktuelleBelegPosition.Menge != pMenge)
                    {
                        if (_aktuelleBelegPosition.TmpMDEGescanntePositionen != null && _dbManager.Konfiguration.Settings.Online == true)
                        {
                            Cursor.Current = Cursors.WaitCursor;
                            _aktuelleBelegPosition.TmpMDEGescanntePositionen.Delete();
                            Cursor.Current = Cursors.Default;
                        }
                    }
                }
                // The stock checks run only when the document type asks for them and the quantity
                // is nonzero and actually changed. When a check returns true with a positive stock
                // amount, that amount replaces pMenge: entering 10 with the article check
                // returning true and 7 books 7, and the charge check then works on 7.
                decimal lagerBestandMenge = 0;
                if (_session.aktuellerBeleg.Belegart.IstLagerbestandPruefen != 0)
                {
                    if (pMenge != 0 && pMenge != _aktuelleBelegPosition.Menge)
                    {
                        if (positionLagerBestandPruefen(_aktuelleBelegPosition, pMenge, out lagerBestandMenge))
                        {
                            if (lagerBestandMenge > 0)
                            {
                                pMenge = lagerBestandMenge;
                            }
                        }
                        if (_aktuelleBelegPosition == null)
                        {
                            txtPosMenge.Text = "0";
                            showTab2BelegPos(null);
                            return;
                        }

                        if (positionChargeLagerBestandPruefen(_aktuelleBelegPosition, pMenge, out lagerBestandMenge))
                        {
                            if (lagerBestandMenge > 0)
                            {
                                pMenge = lagerBestandMenge;
                            }
                        }
                        if (_aktuelleBelegPosition == null)
                        {
                            txtPosMenge.Text = "0";
                            showTab2BelegPos(null);
                            return;
                        }
                    }
                }

                // colliBerechnen and setColli may round pMenge by ref to full colli, so later
                // steps use the adjusted amount.
                colliBerechnen(pMenge);
                setColli(ref pMenge);
                if (_aktuelleBelegPosition == null)
                {
                    txtPosMenge.Text = "0";
                    showTab2BelegPos(null);
                    return;
                }
                // In online mode, for document types with stock effect zero or below, charge stock
                // and serial-number stock are loaded when the position's charge or proof
                // obligation is UserCharge.
                if (_dbManager.Konfiguration.Settings.Online == true
                    && _session.aktuellerBeleg.Belegart.Bestandswirkung <= 0
                    && _aktuelleBelegPosition.Chargenpflicht == Enumerations.ChargeStockTaking_Values.UserCharge
                    )
                {
                    getArtikelLagerBestandChargen2(_aktuelleBelegPosition.Artikel);
                }
                if (_dbManager.Konfiguration.Settings.Online == true
                    && _session.aktuellerBeleg.Belegart.Bestandswirkung <= 0
                    && _aktuelleBelegPosition.Nachweispflicht == Enumerations.ChargeStockTaking_Values.UserCharge
                    )
                {
                    getArtikelLagerBestandSeriennummer2(_aktuelleBelegPosition.Artikel);
                }

                // Runs after the stock loads above so that a charge taken from stock can be
                // attached to the position.
                addChargeZuArtikelPositionAusLagerbestand();

                // In production mode 2, a position that the direct production resolves gets its
                // quantity and base quantity written straight into the position and its first
                // reference entry. The handler then returns, skipping SetMenge2Position and every
                // later check and cancel. This path expects BelPosReferenzListe to hold at least
                // one entry.
                if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 2)
                {
                    if (_session.Direktproduktion != null && _session.Direktproduktion.IstPositionAufloesen(_aktuelleBelegPosition))
                    {
                        _aktuelleBelegPosition.Menge = pMenge;
                        _aktuelleBelegPosition.MengeBasis = _aktuelleBelegPosition.GetBasisMenge(pMenge);

                        BelegPositionReferenz belegPositionReferenz = _aktuelleBelegPosition.BelPosReferenzListe[0];
                        belegPositionReferenz.Menge = _aktuelleBelegPosition.Menge;
                        belegPositionReferenz.MengeBasis = _aktuelleBelegPosition.MengeBasis;
                        return;
                    }
                }

                // pMenge is passed by ref, so SetMenge2Position may adjust the stored amount.
                SetMenge2Position(ref pMenge, _aktuelleBelegPosition);

                setArtikelAnalyse2ChargePosition(_aktuelleBelegPosition);
                setArtikelAnalyse2NeuChargePosition(_aktuelleBelegPosition);

                string meldung = string.Empty;
                // A scanned storage place is only applied when the field is filled and its id is
                // above zero, and only into a slot still at 0, so existing assignments are not
                // overwritten. Transfers fill the origin; stock effect 0 or 1 fills both
                // LagerplatzID and ZielLPKennung; stock effect -1 fills the origin.
                if (_aktuelleBelegPosition != null
                    && !string.IsNullOrEmpty(txtPosLagerplatz.Text)
                    && _aktuelleLagerplatzId > 0)
                {
                    if (_session.aktuellerBeleg.Belegart.IstLagerUmbuchung == true)
                    {
                        if (_aktuelleBelegPosition.HerkunftsLPKennung == 0)
                        {
                            _aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleLagerplatzId;
                        }
                    }
                    else
                    {
                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 0 || _session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
                        {
                            if (_aktuelleBelegPosition.LagerplatzID == 0)
                            {
                                _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
                                _aktuelleBelegPosition.ZielLPKennung = _aktuelleLagerplatzId;
                            }
                        }
                        else
                        {
                            if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                            {
                                if (_aktuelleBelegPosition.HerkunftsLPKennung == 0)
                                {
                                    _aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleLagerplatzId;
                                }
                            }
                        }
                    }
                }

                // A failed position check only shows a warning and does not cancel validation.
                if (!pruefenBelegPos(ref meldung, _aktuelleBelegPosition.Index))
                {
                    MessageBox.Show(meldung, _tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                }
                chekArtikel2VE(_aktuelleBelegPosition);

                chekPaletteMenge(_aktuelleBelegPosition);
                checkMaterialrueckmeldungPruefen(_aktuelleBelegPosition);

                if (_aktuelleBelegPosition != null)
                {
                    // The field is refreshed from Menge2Display, which can differ from the typed
                    // value after colli, stock or event adjustments.
                    txtPosMenge.Text = _aktuelleBelegPosition.Menge2Display.ToString("G0");
                }
                clearLagerplatzbestaende();
                PositionReferenzZuordnung();

                // Opening a details form or failing either reservation check cancels validation,
                // so focus stays on the quantity.
                if ((_aktuelleBelegPosition != null)
                    && _aktuelleBelegPosition.ShowDetailsForm()
                    )
                {
                    e.Cancel = true;
                }
                if (_session.aktuellerBeleg.Belegart.ReservierungPruefen > Enumerations.ReservationCheck.No)
                {
                    bool bReservierung = checkReservierungMenge(_aktuelleBelegPosition);
                    if (bReservierung == false)
                    {
                        e.Cancel = true;
                    }
                }

                if (_session.aktuellerBeleg.Belegart.MitFAChargenReservierungPruefen > Enumerations.ChargeCheck.No)
                {
                    bool bReservierung = checkReservierungChargen(_aktuelleBelegPosition);
                    if (bReservierung == false)
                    {
                        e.Cancel = true;
                    }
                }
                // Scanned positions are saved and the activity log for target positions is written
                // only when nothing above cancelled validation.
                if (e != null && !e.Cancel)
                {
                    SaveGescanntePositionenWennMengeAenderbar(_aktuelleBelegPosition);
                    if (_session.aktuellerBeleg.Belegart.ActivityLogIpUndPort != string.Empty)
                    {
                        if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _aktuelleBelegPosition != null && _aktuelleBelegPosition.ReferenzBelegPositionSoll != null)
                        {
                            BelegPosition sollBelegPosition = _aktuelleBelegPosition.ReferenzBelegPositionSoll;
                            // For a target document the log records the remaining open quantity of
                            // the referenced target position.
                            decimal sollRestMenge = _session.Sollbeleg.GetRestMenge2Position(_session.aktuellerBeleg, sollBelegPosition);
                            ActivityLog.SollPosition(_session.Sollbeleg, sollBelegPosition, _aktuelleBelegPosition, sollRestMenge);
                        }
                    }
                }
            }
            catch (Exception exp)
            {
                // In the catch, cancelling keeps the user on the field when a position exists. The
                // log entry carries the field text and the barcode buffer passed through
                // Tools.Str2Sql. The buffer is then replaced with a new StringBuilder so the next
                // scan starts empty.
                Cursor.Current = Cursors.Default;
                if (_aktuelleBelegPosition != null)
                {
                    if (e != null)
                    {
                        e.Cancel = true; // Bei falscher Menge nicht in das nächste Feld springen.
                    }
                }
                string barcodeEingang = string.Empty;
                if (_mengeBarCode != null)
                {
                    barcodeEingang = _mengeBarCode.ToString();
                }
                string meldung = "frmMain.txtPosMenge_Validating()\n " + Messages.MeldungString(407) + "\n " + Tools.Str2Sql(txtPosMenge.Text) +
                    " \n_mengeBarCode-" + Tools.Str2Sql(barcodeEingang) + "\n " + exp.Message + "\n" + exp.StackTrace;
               
                txtPosMenge.Text = "0";
                Log.Save(meldung);
                _mengeBarCode = null;
                _mengeBarCode = new StringBuilder();
            }
        }

        /// <summary>
        /// Attaches a charge to the current article position. It returns early unless the device is
        /// online, the position and its article are article-typed and initialized, the document
        /// type requires proof, the article has UserCharge and the stock effect is not 1. By
        /// default the charge comes from stock. In a target document with a non-optional charge
        /// mode, a target position holding more than one charge turns this off and loads charge
        /// stock instead. With MitVerwendungSollchargeOhnePruefung set to 1 and at least one target
        /// charge, the charge comes from the target position.
        /// </summary>
        private void addChargeZuArtikelPositionAusLagerbestand()
        {
            if (_dbManager.Konfiguration.Settings.Online == false)
            {
                return;
            }
            if (_aktuelleBelegPosition == null)
            {
                return;
            }
            if (_aktuelleBelegPosition.PosType != (int)Enumerations.PositionTyp.Artikel)
            {
                return;
            }
            if (_aktuelleBelegPosition.Typ != Enumerations.PositionTyp.Artikel)
            {
                return;
            }
            if (!_aktuelleBelegPosition.Artikel.IsInitialize)
            {
                return;
            }
            if (!_session.aktuellerBeleg.Belegart.MitNachweispflicht)
            {
                return;
            }
            if (_aktuelleBelegPosition.Artikel.Chargenpflicht != Enumerations.ChargeStockTaking_Values.UserCharge)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
            {
                return;
            }

            bool bAddChargeZuArtikelPositionAusLagerbestand = false;
            bool bAddChargeZuArtikelPositionAusSollPosition = false;

            bAddChargeZuArtikelPositionAusLagerbestand = true;

            // Both conditions can hold: with two target charges and the flag at 1, charge stock is
            // loaded first and then addChargeAusSollposition runs.
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.SollChargenModus != Enumerations.SollChargenMode.Optional)
            {
                if (_aktuelleBelegPosition.ReferenzBelegPositionSoll != null && _aktuelleBelegPosition.ReferenzBelegPositionSoll.ChargenListe.Count > 1)
                {
                    bAddChargeZuArtikelPositionAusLagerbestand = false;
                    getArtikelLagerBestandChargen2(_aktuelleBelegPosition.Artikel);
                }
                if (_session.aktuellerBeleg.Belegart.MitVerwendungSollchargeOhnePruefung == 1)
                {
                    if (_aktuelleBelegPosition.ReferenzBelegPositionSoll != null && _aktuelleBelegPosition.ReferenzBelegPositionSoll.ChargenListe.Count > 0)
                    {
                        bAddChargeZuArtikelPositionAusLagerbestand = false;
                        bAddChargeZuArtikelPositionAusSollPosition = true;
                    }
                }
            }

            // A stock charge is only added while the first reference entry has no charges, so
            // validating the same position again does not add a second one.
            if (bAddChargeZuArtikelPositionAusLagerbestand)
            {
                BelegPositionReferenz belegPositionReferenz = _aktuelleBelegPosition.BelPosReferenzListe[0];
                if (belegPositionReferenz.BelPosReferenzChListe.Count == 0)
                {
                    addChargeZuArtikelPositionAusLagerbestand(_aktuelleBelegPosition);
                }
            }

            if (bAddChargeZuArtikelPositionAusSollPosition)
            {
                addChargeAusSollposition(_aktuelleBelegPosition);
            }
        }

        /// <summary>
        /// Clears cached storage-place stock on up to three articles: the current position's, its
        /// referenced target position's and the current target position's. Each is null-checked
        /// separately.
        /// </summary>
        private void clearLagerplatzbestaende()
        {
            if (_aktuelleBelegPosition != null)
            {
                if (_aktuelleBelegPosition.Artikel != null)
                {
                    _aktuelleBelegPosition.Artikel.ClearLagerplatzbestaende();
                }
            }
            if (_aktuelleBelegPosition != null)
            {
                if (_aktuelleBelegPosition.ReferenzBelegPositionSoll != null)
                {
                    if (_aktuelleBelegPosition.ReferenzBelegPositionSoll.Artikel != null)
                    {
                        _aktuelleBelegPosition.ReferenzBelegPositionSoll.Artikel.ClearLagerplatzbestaende();
                    }
                }
            }
            if (_aktuelleBelegPositionSoll != null)
            {
                if (_aktuelleBelegPositionSoll.Artikel != null)
                {
                    _aktuelleBelegPositionSoll.Artikel.ClearLagerplatzbestaende();
                }
            }
        }

      

        /// <summary>
        /// Selecting the whole text lets new input replace the old value.
        /// </summary>
        private void txtPosMenge2_GotFocus(object sender, EventArgs e)
        {
            txtPosMenge2.SelectAll();
        }

        /// <summary>
        /// Shared KeyPress handler. Enter is always swallowed. In the colli field, focus first
        /// moves to btnPosNeu, which can raise txtPosMenge2_Validating and set the colli flag. A
        /// set flag is cleared and the user is sent back to the main quantity field; otherwise a
        /// non-empty text must parse as a decimal before Menge2KeyPress runs. Any other key typed
        /// in the article field is added to the article barcode buffer.
        /// </summary>
        private void KeyPress_abfangen(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                e.Handled = true;
                if (sender == txtPosMenge2)
                {
                    btnPosNeu.Focus();
                    if (_colli_menge_enter_KeyPress_Cancel == true)
                    {
                        _colli_menge_enter_KeyPress_Cancel = false;
                        txtPosMenge.SelectAll();
                        txtPosMenge.Focus();
                        return;
                    }
                    try
                    {
                        if (txtPosMenge2.Text.Trim() != string.Empty)
                        {
                            // The parse result is not kept; a throw means unreadable input, which
                            // returns the user to the colli field.
                            Decimal.Parse(txtPosMenge2.Text.Trim());
                        }
                    }
                    catch (Exception exp)
                    {
                        txtPosMenge2.SelectAll();
                        txtPosMenge2.Focus();
                        return;
                    }
                    Menge2KeyPress();
                }
            }
            else
                if (e.KeyChar != '\r' && sender == txtPosArtikel)
            {
                _artikelBarCode.Append(e.KeyChar);
            }
        }

        /// <summary>
        /// Parses the colli count with the same separator conversion as the main quantity;
        /// unreadable text shows message 407 and cancels. It then compares the count and quantity
        /// with the colli data of the first reference entry. On a mismatch it sets
        /// _colli_menge_enter_KeyPress_Cancel, which this method only ever sets and never clears.
        /// </summary>
        private void txtPosMenge2_Validating(object sender, CancelEventArgs e)
        {
            if (_aktuelleBelegPosition == null)
            {
                return;
            }
            decimal menge2;
            try
            {
                menge2 = System.Convert.ToDecimal(Tools.ChangeDecimalSeparator(txtPosMenge2.Text.Trim()));
            }
            catch (Exception exp)
            {
                Messages.ZeigeMeldung(407);
                e.Cancel = true; // Bei falscher Menge nicht in das nächste Feld springen.
                txtPosMenge2.SelectAll();
                txtPosMenge2.Focus();
                return;
            }

            // setColli works on a copy of the stored quantity, so a difference between menge and
            // tmpPosMenge shows that the stored amount is not on a colli boundary, and focus is
            // moved to the main quantity field.
            decimal menge = _aktuelleBelegPosition.Menge;
            decimal tmpPosMenge = _aktuelleBelegPosition.Menge;
            setColli(ref tmpPosMenge);

            if (_aktuelleBelegPosition == null)
            {
                txtPosMenge.Text = "0";
                showTab2BelegPos(null);
                return;
            }
            if (menge != tmpPosMenge)
            {
                txtPosMenge.Focus();
                txtPosMenge.SelectAll();
            }

            // With a colli count of 0 no comparison is made. Example: 4 colli stored but 3 typed
            // sets the flag, unless the position allows a deviating colli count.
            int colliAnzahl = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliAnzahl();
            if (colliAnzahl != 0)
            {
                decimal colliMenge = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliMenge();

                if (_aktuelleBelegPosition.IstAbweichendeColliAnzahlZulassig == true)
                {
                    return;
                }

                if (menge2 != colliAnzahl || _aktuelleBelegPosition.Menge != colliMenge)
                {
                    _colli_menge_enter_KeyPress_Cancel = true;
                }
            }
        }

        /// <summary>
        /// With no current position, the proposed target position is unlocked first. Stepping back
        /// is blocked with message 5232 while the enabled quantity field is empty but the position
        /// already holds a quantity above 0.
        /// </summary>
        private void btnPosEinenZurueck_Click(object sender, EventArgs e)
        {
            if (_aktuelleBelegPosition == null)
            {
                vorgeschlageneSollPositionEntschperren();
            }
            if (txtPosMenge.Enabled && string.IsNullOrEmpty(txtPosMenge.Text) && _aktuelleBelegPosition != null && _aktuelleBelegPosition.Menge > 0)
            {
                Messages.ZeigeMeldung(5232);
                txtPosMenge.Focus();
                return;
            }
            positionMovePrevious();
        }

        /// <summary>
        /// Same empty-quantity guard as stepping back, without the target-position unlock.
        /// </summary>
        private void btnPosEinenVor_Click(object sender, EventArgs e)
        {
            if (txtPosMenge.Enabled && string.IsNullOrEmpty(txtPosMenge.Text) && _aktuelleBelegPosition != null && _aktuelleBelegPosition.Menge > 0)
            {
                Messages.ZeigeMeldung(5232);
                txtPosMenge.Focus();
                return;
            }
            positionMoveNext();
        }

        private void btnPosFreigabe_Click(object sender, EventArgs e)
        {
            setPalettenFreigabeStatus();
        }

        /// <summary>
        /// The form state is only reset when the session agrees to remove the current document.
        /// </summary>
        private void btnPosSchliessen_Click(object sender, EventArgs e)
        {
            bool schliesen = _session.EntferneAktuellerBeleg();
            if (!schliesen)
            {
                return;
            }
            _aktuelleBelegPosition = null;
            zeige_Hauptbildschirm();
        }

        /// <summary>
        /// The list's Tag holds a List&lt;string&gt; of document-type names parallel to the items,
        /// so the selected index picks the name. A missing Tag, an index of -1 or an out-of-range
        /// index all end in an empty name and no action. The panel is left disabled while the new
        /// session is built and the document is created.
        /// </summary>
        private void lstBelegarten_SelectedIndexChanged(object sender, EventArgs e)
        {
            string artName = "";
            if (lstBelegarten.Text == string.Empty)
            {
                lstBelegarten.SelectedIndex = -1;
                return;
            }
            int index = -1;
            try
            {
                index = lstBelegarten.SelectedIndex;
                List<string> artengListe = (List<string>)lstBelegarten.Tag;
                artName = artengListe[index];
            }
            catch
            {
                artName = "";
            }
            if (artName == "")
            {
                return;
            }
            Application.DoEvents();
            panelBelegartAuswahl.Enabled = false;
            Cursor.Current = Cursors.WaitCursor;
            _session = neueSession(_belegarten.GetBelegart(artName), _benutzer);
            Cursor.Current = Cursors.Default;
            erzeuge_Beleg();
        }

        private void btnBelegartAuswahlZurueck_Click(object sender, EventArgs e)
        {
            showPanel(panelMain);
        }

        /// <summary>
        /// Logs the recorder, client and subscriber values passed through Tools.Str2Sql before
        /// showing the login screen.
        /// </summary>
        private void btnMainAbmelden_Click(object sender, EventArgs e)
        {
            string meldung = @"Abmelden Erfasser " + Tools.Str2Sql(_konfigurator.Settings.Erfasser) + " Mandant " + Tools.Str2Sql(_konfigurator.Settings.Mandant) + " Subscriber " + Tools.Str2Sql(_konfigurator.Subscriber);
            Log.Save(meldung);
            zeige_Anmeldungsbildschirm();
        }

        /// <summary>
        /// Sending data first checks the connection by credential type. Basic asks the central
        /// service, None needs the online setting and a reachable database, and any other type
        /// counts as connected. The steps then run in order: failed documents, removal of temporary
        /// scans for unsaved documents, SQL upload in online mode (a false result aborts),
        /// datenSenden, and a reload of document types, messages, AI list, fiscal year,
        /// configuration and resources. The main panel stays disabled until one of the exits
        /// re-enables it.
        /// </summary>
        private void btnMainDatenSenden_Click(object sender, EventArgs e)
        {
           bool Verbindung = true;
            panelMain.Enabled = false;
            Cursor.Current = Cursors.WaitCursor;
            if (_konfigurator.MdeHttpClientCredentialType == HttpClientCredentialType.Basic)
            {
                if (!ZentraleServiceManager.IsOnline())
                {
                    Verbindung = false;
                }
            }
            else if (_konfigurator.MdeHttpClientCredentialType == HttpClientCredentialType.None)
            {
                if (_dbManager.Konfiguration.Settings.Online == true )
                {
                    if(_dbManager.IstOnline())
                    {
                        Verbindung = true;
                    }
                    else
                    {
                        Verbindung = false;
                    }
                }
                else
                {
                    Verbindung = false;
                }
            }
            Cursor.Current = Cursors.Default; 
            if (!Verbindung)
            {
                Messages.ZeigeMeldung(5208);
                panelMain.Enabled = true;
                return;
            }

            chekFailBelege();
            entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege();
            
            bool Senden = true;
            if (_dbManager.Konfiguration.Settings.Online == true)
            {
                Cursor.Current = Cursors.WaitCursor;
                Application.DoEvents();
                Senden = _dbManager.SendSql();
                Cursor.Current = Cursors.Default;
            }
            if (!Senden)
            {
                panelMain.Enabled = true;
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            Application.DoEvents();
            datenSenden();
            Cursor.Current = Cursors.Default;

            // Reload errors are only shown in a message box, and the update check below still
            // runs.
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                Application.DoEvents();
                _dbManager.OpenConnectionCE();
                initBelegarten();
                _dbManager.SetBelegartenMessages();
                initAIList();
                aktualisierenGescheftsjahr();
                _konfigurator.Save();
                _dbManager.SaveConfigInDB();
                _dbManager.ReloadResurces();
                Cursor.Current = Cursors.Default;
            }
            catch (Exception exp)
            {
                Cursor.Current = Cursors.Default;
                MessageBox.Show(exp.Message, "MDE Belege");
            }

            UpdateMDE updateMDE = new UpdateMDE(_dbManager);
            updateMDE.Init();

            panelMain.Enabled = true;
        }

        /// <summary>
        /// Copies database path, client and recorder from the login controls into the configuration
        /// and saves it before logging in.
        /// </summary>
        private void btnAnmeldungAnmelden_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            clickImage(imgAnmeldungAnmelden, true);
            _konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
            _konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
            _konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;
            _konfigurator.Save();
            string meldung = @"Anmelden Erfasser " + Tools.Str2Sql(_konfigurator.Settings.Erfasser) + " Mandant " + Tools.Str2Sql(_konfigurator.Settings.Mandant) + " Subscriber " + Tools.Str2Sql(_konfigurator.Subscriber);
            Log.Save(meldung);
            anmeldung();
        }

        /// <summary>
        /// Answering No to message 5144 keeps the application running.
        /// </summary>
        private void btnBeenden_Click(object sender, EventArgs e)
        {
            clickImage(imgBeenden, true);
            if (Messages.ZeigeMeldung(5144) == DialogResult.No)
            {
                return;
            }
            beenden();
        }

        /// <summary>
        /// Enter in the password field logs in. A barcode input is split into user and password,
        /// and the user must match a combo item by exact string, else message 5238 clears the
        /// field. Unlike the login button, this path also writes the configuration into the
        /// database.
        /// </summary>
        private void txtAnmeldungPasswort_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != '\r')
            {
                return;
            }
            string erfasserPasswort = txtAnmeldungPasswort.Text.Trim();
            if (Benutzer.IstBarcode(erfasserPasswort))
            {
                string strBenutzer = Benutzer.GetBenutzer(erfasserPasswort);
                string strPassword = Benutzer.GetPassword(erfasserPasswort);
                bool istErfasserVorhanden = false;
                for (int i = 0; i < cboAnmeldungErfasser.Items.Count; i++)
                {
                    if (cboAnmeldungErfasser.Items[i].ToString() == strBenutzer)
                    {
                        cboAnmeldungErfasser.SelectedIndex = i;
                        istErfasserVorhanden = true;
                        break;
                    }
                }
                if (!istErfasserVorhanden)
                {
                    Messages.ZeigeMeldung(5238, strBenutzer);
                    txtAnmeldungPasswort.Text = string.Empty;
                    return;
                }
                txtAnmeldungPasswort.Text = strPassword;
            }
            
            _konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
            _konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
            _konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;
            _konfigurator.Save();
            Cursor.Current = Cursors.WaitCursor;
            _dbManager.SaveConfigInDB();
            Cursor.Current = Cursors.Default;
            anmeldung();
        }

        /// <summary>
        /// Answering No to message 5144 cancels the form close.
        /// </summary>
        private void frmMain_Closing(object sender, CancelEventArgs e)
        {
            if (Messages.ZeigeMeldung(5144) == DialogResult.No)
            {
                e.Cancel = true;
                return;
            }
            beenden();
        }

        /// <summary>
        /// Shortcuts only work while the position panel is visible. Ctrl with 0, 1 or 2 runs new,
        /// save and cancel. Ctrl with 3 or 5 to 9 run their menu actions only while the matching
        /// menu item is enabled, so the shortcuts follow menu availability; Ctrl+4 is not mapped.
        /// </summary>
        private void frmMain_KeyDown(object sender, KeyEventArgs e)
        {
            if (panelBelegPosition.Visible != true)
            {
                return;
            }
            if (e.Modifiers == Keys.Control) 
            {
                if (e.KeyValue == (int)'0')
                {
                    btnPosNeu_Click(null, null); 
                }
                if (e.KeyValue == (int)'1')
                {
                    btnBelegSpeichern_Click(btnPosBelegSpeichern, null);
                }
                if (e.KeyValue == (int)'2')
                {
                    btnPosAbbrechen_Click(null, null);
                }
                if (e.KeyValue == (int)'3')
                {
                    if (BelPosMenuBlattern.Enabled == true)
                    {
                        BelPosMenuBlattern_Click(null, null);
                    }
                }
                if (e.KeyValue == (int)'5')
                {
                    if (BelPosMenuLagerBestand.Enabled == true)
                    {
                        BelPosMenuLagerBestand_Click(null, null);
                    }
                }
                if (e.KeyValue == (int)'6')
                {
                    if (BelPosMenuAltestesMHD.Enabled == true)
                    {
                        BelPosMenuAltestesMHD_Click(null, null);
                    }
                }
                if (e.KeyValue == (int)'7')
                {
                    if (BelPosMenuSeriennummern.Enabled == true)
                    {
                        BelPosMenuSeriennummern_Click(null, null);
                    }
                }
                if (e.KeyValue == (int)'8')
                {
                    if (BelPosMenuChargen.Enabled == true)
                    {
                        BelPosMenuChargen_Click(null, null);
                    }
                }
                if (e.KeyValue == (int)'9')
                {
                    if (BelPosMenuVKPreise.Enabled == true)
                    {
                        BelPosMenuVKPreise_Click(null, null);
                    }
                }
            }
            // This key is checked outside the Ctrl block, so it needs no modifier, and it only
            // reads RFID tags when the Nordic RFID setup is active and enabled.
            if (e.KeyValue == (int)'é')
            {
                if(_konfigurator.IsNordicRfid() && _konfigurator.RFID.Aktivieren)
                initArtikelPositionen2rfidTags();
            }
        }

        /// <summary>
        /// The dialog takes the form's size, shows only .sdf files and starts at the last database
        /// path. Choosing a file closes and reopens the database connection and reloads
        /// configuration and resources. Recorders and clients are reloaded even when no file was
        /// chosen.
        /// </summary>
        private void btnAnmeldungOpenFileDialog_Click(object sender, EventArgs e)
        {
            string[] Filter = new string[1];
            belnetor.MDE.Device.App.frmMyOpenFileDialog openFileDialog = new belnetor.MDE.Device.App.frmMyOpenFileDialog();
            openFileDialog.Size = Size;
            Filter[0] = "*.sdf";
            openFileDialog.Filter = Filter;
            openFileDialog.SetLetzteRootDirectory(_konfigurator.DataBasePath);
            openFileDialog.ShowDialog();
            txtAnmeldungDBPath.Text = openFileDialog.FileName;
            if (txtAnmeldungDBPath.Text != String.Empty)
            {
                _konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
                _dbManager.CloseConnection();
                _dbManager.OpenConnectionCE();
                _dbManager.LoadConfigFromDB();
                _dbManager.ReloadResurces();
            }
            loadErfasserAndMandanten();
        }

        private void txtAnmeldungPasswort_GotFocus(object sender, EventArgs e)
        {
            txtAnmeldungPasswort.SelectAll();
        }

        private void BelPosMenuMischpaletteErstellen_Click(object sender, EventArgs e)
        {
            mischpaletteErstellen();
        }

        /// <summary>
        /// Builds an article for the current client, fills it by number from the configured search
        /// area and initializes it before returning it.
        /// </summary>
        private Artikel ladeArtikelAusPublisher(string artikelnummer)
        {
            Artikel artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
            artikel.GetKHKArtikel(_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB, artikelnummer);
            artikel.InitArtikelFromPublisher();			
            return artikel;
        }

        private void BelPosMenuPause_Click(object sender, EventArgs e)
        {
            setPositionPauseBegin();
        }

        /// <summary>
        /// Passes -1 where nechsteLagerplatz passes the current storage place id, then redraws the
        /// position tab so the next proposal shows.
        /// </summary>
        private void nechsteSollPosition()
        {
            if (_aktuelleBelegPositionSoll == null)
            {
                return;
            }
            _session.Sollbeleg.IgnoreSollPositionZuVorschlagPosition(_session.aktuellerBeleg, _aktuelleBelegPositionSoll, -1);
            showTab2BelegPos(null);
        }

        private void BelPosMenuNechsteSollPosition_Click(object sender, EventArgs e)
        {
            nechsteSollPosition();
        }

        private void nechsteLagerplatz()
        {
            if (_aktuelleBelegPositionSoll == null)
            {
                return;
            }
            _session.Sollbeleg.IgnoreSollPositionZuVorschlagPosition(_session.aktuellerBeleg, _aktuelleBelegPositionSoll, _aktuelleLagerplatzId);
            showTab2BelegPos(null);
        }
        
        private void BelPosMenuNechsteLagerplatz_Click(object sender, EventArgs e)
        {
            nechsteLagerplatz();
        }

        /// <summary>
        /// The current position's memo takes precedence; the target position's memo opens only when
        /// there is no current position.
        /// </summary>
        private void BelPosMenuMemo_Click(object sender, EventArgs e)
        {
            if (_aktuelleBelegPosition != null)
            {
                _aktuelleBelegPosition.OpenMemoDialog();
                return;
            }
            if (_aktuelleBelegPositionSoll != null)
            {
                _aktuelleBelegPositionSoll.OpenMemoDialog();
            }
        }

        /// <summary>
        /// The display mode is stored before initialization and control switching, and a new
        /// position is started last.
        /// </summary>
        private void btnPosPaletteStart_Click(object sender, EventArgs e)
        {
            _showControllOnlineKommissionierung = Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde;
            initPositionKommissionierungStart();
            changeControlsFurOnlineKommissionierung(Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde);
            btnPosNeu_Click(btnPosNeu, null);
        }

        /// <summary>
        /// Release and press share clickImage, which gets false here and true on press.
        /// </summary>
        private void imgMainEinkauf_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void imgMainEinkauf_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        /// <summary>
        /// Draws the caption from the control's Tag centered horizontally and 5 pixels above the
        /// bottom edge, e.g. width 100 with text 40 wide gives x 30, and height 80 with text 12
        /// high gives y 63.
        /// </summary>
        private void imgMainEinkauf_Paint(object sender, PaintEventArgs e)
        {
            Control ctrl = sender as Control;
            string str = ctrl.Tag as string;
            SizeF size = e.Graphics.MeasureString(str, Font);
            float x = (ctrl.Width - size.Width) / 2;
            float y = (ctrl.Height - size.Height - 5);
            e.Graphics.DrawString(str, Font, captionBrash, x, y);
        }
    }
}
