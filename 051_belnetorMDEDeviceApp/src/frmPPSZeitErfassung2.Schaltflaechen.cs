/*
 * Handles the buttons, Enter-key presses and activation events of a time-recording form. The
 * end-of-order button checks the end time and quantities and builds a scan key. When no open
 * position exists, it first saves a back-dated begin position. It then ends the order, resets the
 * inputs and, if the order is finished, may return to the start panel and push pending SQL when
 * online. Most other buttons check that an employee is selected, set _arbeitsgangMode and switch
 * panels. Deactivate and Activated share the form location and parent form through static
 * Konfigurator state.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public partial class frmPPSZeitErfassung2 : Form
    {
        /// <summary>
        /// Each validation failure shows a message, puts focus or selection on the faulty box and
        /// returns before anything is saved or ended.
        /// </summary>
        private void btnEndeOK_Click(object sender, EventArgs e)
        {
            DateTime zeitEnd = new DateTime();
            try
            {
                // A text DateTime.Parse cannot read ends here with message 407.
                zeitEnd = DateTime.Parse(txtEndeZeitEnd.Text);
            }
            catch 
            {
                Messages.ZeigeMeldung(407);    // ungültiger Wert
                txtEndeZeitEnd.SelectAll();
                return;
            }
            string menge = txtEndeMenge.Text.Trim();
            menge = menge.TrimStart(' ');
            menge = menge.TrimEnd(' ');
            // A blank quantity becomes "0" and is written back to the box, so the decimal parse
            // below reads "0" rather than an empty string.
            if (string.IsNullOrEmpty(menge))
            {
                menge = "0";
            }
            txtEndeMenge.Text = menge;
            if (string.IsNullOrEmpty(menge))
            {
                Messages.ZeigeMeldung(5114);    // Bitte eine Menge angeben
                txtEndeMenge.SelectAll();
                txtEndeMenge.Focus();
                return;
            }
            string mengeGut = txtEndeMengeGut.Text.Trim();
            mengeGut = mengeGut.TrimStart(' ');
            mengeGut = mengeGut.TrimEnd(' ');
            if (string.IsNullOrEmpty(mengeGut))
            {
                mengeGut = "0";
            }
            txtEndeMengeGut.Text = mengeGut;
            // The good quantity is checked only while its box is enabled; when disabled, its text
            // is still normalised but never parsed.
            if (txtEndeMengeGut.Enabled)
            {
                if (string.IsNullOrEmpty(mengeGut))
                {
                    Messages.ZeigeMeldung(5114);
                    txtEndeMengeGut.SelectAll();
                    txtEndeMengeGut.Focus();
                    return;
                }
            }
            // Mengen prüfen
            decimal decMenge;
            try
            {
                decMenge = decimal.Parse(txtEndeMenge.Text);
                // Zero is rejected unless the document type allows zero quantities; for example, a
                // blank quantity turned into "0" ends here with 407 when IstNullMengenErlaubt is
                // false.
                if (!_ppsZeitErfassung._belegart.IstNullMengenErlaubt && decMenge == 0)
                {
                    Messages.ZeigeMeldung(407); // ungültiger Wert
                    txtEndeMenge.Text = "";
                    txtEndeMenge.Focus();
                    return;
                }                
            }
            catch 
            {
                Messages.ZeigeMeldung(407);    // ungültiger Wert
                txtEndeMenge.Text = "";
                txtEndeMenge.SelectAll();
                txtEndeMenge.Focus();
                return;
            }
            if (txtEndeMengeGut.Enabled)
            {
                decimal decMengeGut = 0;
                try
                {
                    decMengeGut = decimal.Parse(txtEndeMengeGut.Text);
                }
                catch 
                {
                    Messages.ZeigeMeldung(407);    // ungültiger Wert
                    txtEndeMengeGut.Text = "";
                    txtEndeMengeGut.SelectAll();
                    txtEndeMengeGut.Focus();
                    return;
                }
                if (!_ppsZeitErfassung._belegart.IstNullMengenErlaubt && decMengeGut == 0)
                {
                    Messages.ZeigeMeldung(407); // ungültiger Wert
                    txtEndeMengeGut.Text = "";
                    txtEndeMengeGut.SelectAll();
                    txtEndeMengeGut.Focus();
                    return;
                }
            }
            // When istGutMengeKleinerAlsMenge returns true, message 5345 is shown and the
            // good-quantity box gets focus.
            if (istGutMengeKleinerAlsMenge())
            {
                Messages.ZeigeMeldung(5345);    // Eingabe nicht größer als Gesamtmenge
                txtEndeMengeGut.SelectAll();
                txtEndeMengeGut.Focus();
                return;
            }
            // The scan key passed to positionSave and ende is built here.
            string scanFeld = txtEndeScanFeld.Text;
            // While the setup label is visible, the scanned text is replaced by "R".
            if (lblEndeRusten.Visible)
            {
                scanFeld = "R";
            }
            // A non-zero order id adds "id/position", e.g. _faBelID 12 and _belPosId 3 turn "R"
            // into "R12/3".
            if (_faBelID != 0)
            {
                scanFeld = scanFeld + _faBelID.ToString() + "/" + _belPosId.ToString();
            }
            try
            {
                bool istRest = lblEndeRusten.Visible;
                string mitarbeiterNr = getMitarbeiterNummer(cboMitarbeiter.Text);
                short sAkt = 1;
                // The lookup uses activity code 1 and the setup flag. A back-dated begin is
                // written only when it reports no existing position.
                bool vorhanden = _ppsZeitErfassung.IstPositionExist(_faBelID, _belPosId, mitarbeiterNr, sAkt, istRest, true);

                if (!vorhanden)
                {
                    // && binds tighter than ||, so this branch is taken when the Tag holds a value
                    // or any of the hour, minute or second boxes is filled. Inside, the Tag is
                    // read only when it is set.
                    if (txtEndeStd.Tag != null && txtEndeStd.Tag.ToString() != string.Empty
                         || txtEndeStd.Text != string.Empty || txtEndeMin.Text != string.Empty || txtEndeSec.Text != string.Empty)
                    {
                        // The hour box's Tag holds a day count; any int.Parse failure below jumps
                        // to the outer catch, shows 407 and returns before ende runs.
                        int intTag = 0;
                        if (txtEndeStd.Tag != null && txtEndeStd.Tag.ToString() != "")
                        {
                            intTag = int.Parse(txtEndeStd.Tag.ToString());
                        }
                        int endeStd = 0;
                        if (txtEndeStd.Text.Trim() != string.Empty)
                        {
                            endeStd = int.Parse(txtEndeStd.Text.Trim());
                        }
                        int endeMin = 0;
                        if (txtEndeMin.Text.Trim() != string.Empty)
                        {
                            endeMin = int.Parse(txtEndeMin.Text.Trim());
                        }
                        int endeSec = 0;
                        if (txtEndeSec.Text.Trim() != string.Empty)
                        {
                            endeSec = int.Parse(txtEndeSec.Text.Trim());
                        }
                        DateTime dDatZeitBeginn = zeitEnd;
                        // Seconds alone never trigger a save; they are subtracted only when days,
                        // hours or minutes are positive. Example: end 14:30:00 with 1 h, 15 min,
                        // 10 s gives begin 13:14:50.
                        if (intTag > 0 || endeStd > 0 || endeMin > 0)
                        {
                            if (intTag > 0)
                            {
                                dDatZeitBeginn = dDatZeitBeginn.AddDays(-intTag);
                            }
                            if (endeStd > 0)
                            {
                                dDatZeitBeginn = dDatZeitBeginn.AddHours(-endeStd);
                            }
                            if (endeMin > 0)
                            {
                                dDatZeitBeginn = dDatZeitBeginn.AddMinutes(-endeMin);
                            }
                            if (endeSec > 0)
                            {
                                dDatZeitBeginn = dDatZeitBeginn.AddSeconds(-endeSec);
                            }
                            // The begin position is saved with the same scan key that ende
                            // receives next.
                            positionSave(scanFeld, dDatZeitBeginn);
                        }
                    }
                }
            }
            catch
            {
                Messages.ZeigeMeldung(407);    // ungültiger Wert
                return;
            }
            // ende returns whether the order counts as finished, which decides the follow-up steps
            // below.
            bool istAuftragFertig=ende(scanFeld, zeitEnd);
            // Eingabefelder zurücksetzen
            txtEndeScanFeld.Text = "";
            txtEndeMenge.Text = "";
            txtEndeMengeGut.Text = "";
            chkEndeAuftragBeendet.Checked = false;
            resetLabel();
            // Anzeigeformat zurücksetzen
            showPanel(panelAuftragEnde);
            txtEndeScanFeld.Focus();
            ressetResourceNummer();
            // Pending window messages are processed so the reset panel is drawn before the end
            // time is refreshed.
            Application.DoEvents();
            // The end-time box is refilled with the current time for the next entry.
            txtEndeZeitEnd.Text = DateTime.Now.ToLongTimeString();
            if (istAuftragFertig)
            {
                Messages.ZeigeMeldung(5333);
                // With MultiBelegModus 0, the form goes back to the start panel and the employee
                // selection is reset.
                if (_ppsZeitErfassung._belegart.MultiBelegModus == 0)
                {
                    showPanel(panelStart);
                    resetCboMitarbeiter();
                    txtMitarbeiter.Focus();
                }
                // Only in online mode are the queued statements sent, with a wait cursor shown
                // during the call.
                if (_dbManager.Konfiguration.Settings.Online)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    _dbManager.SendSql();
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Enter in the scan field trims spaces, ignores empty input and lets scanFeldKeyPress
        /// report through ok whether the scan was handled.
        /// </summary>
        private void txtEndeScanFeld_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                txtEndeScanFeld.Text = txtEndeScanFeld.Text.TrimStart(' ');
                txtEndeScanFeld.Text = txtEndeScanFeld.Text.TrimEnd(' ');
                if (string.IsNullOrEmpty(txtEndeScanFeld.Text))
                {
                    return;
                }
                bool ok;
                scanFeldKeyPress(txtEndeScanFeld.Text, out ok);
                if (ok)
                {
                    txtEndeScanFeld.Text = "";
                    txtEndeScanFeld.Focus();
                }
                else
                {
                    // If runEvent returns false, the scan and the stored order id and work-step
                    // number are cleared.
                    if (!runEvent("txtEndeScanFeld_KeyPress"))
                    {
                        txtEndeScanFeld.Text = "";
                        txtEndeScanFeld.Focus();
                        _faBelID = 0;
                        _arbeitsgangNummer = string.Empty;
                        resetLabel();
                    }
                    else
                    {
                        // An order id without a work-step number clears the field for another
                        // scan; otherwise input moves on to the quantity.
                        if (_faBelID != 0 && _arbeitsgangNummer == string.Empty)
                        {
                            txtEndeScanFeld.Text = string.Empty;
                            txtEndeScanFeld.Focus();
                        }
                        else
                        {
                            txtEndeMenge.Focus();
                        }
                    }
                }
            }
        }

        private void btnAuswahlen_Click(object sender, EventArgs e)
        {
            // After auftragBeendenClik, focus moves to the quantity box.
            auftragBeendenClik();
            txtEndeMenge.Focus();
        }

        private void btnAutraegeAktualisieren_Click(object sender, EventArgs e)
        {
            initTab2Auftraege();
        }

        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            // The form closes and reports DialogResult.OK to its caller.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnBegin_Click(object sender, EventArgs e)
        {
            if (!istMitarbeiterAusgewehlt())
            {
                return;
            }
            // The mode is set before the panel is shown, so the panel setup sees the begin mode.
            _arbeitsgangMode = Enumerations.Arbeitsgang.Begin;
            showTab2Beginn();
        }

        private void btnEnde_Click(object sender, EventArgs e)
        {
            if (!istMitarbeiterAusgewehlt())
            {
                return;
            }
            _arbeitsgangMode = Enumerations.Arbeitsgang.Ende;
            // After the end panel is shown, intTab2EinzeleneAuftrag runs.
            showTab2Ende();
            intTab2EinzeleneAuftrag();
        }

        private void btmPauseBegin_Click(object sender, EventArgs e)
        {
            if (!istMitarbeiterAusgewehlt())
            {
                return;
            }
            _arbeitsgangMode = Enumerations.Arbeitsgang.Pausebegin;
            showPanel(panelPause);
            // The pause combo selects the entry at the same index as the main employee combo.
            cboPauseMitarbeiter.SelectedIndex = cboMitarbeiter.SelectedIndex; // nach ComboBox MA 2
            initTab2PauseBegin();
        }

        private void btnPauseEnde_Click(object sender, EventArgs e)
        {
            if (!istMitarbeiterAusgewehlt())
            {
                return;
            }
            _arbeitsgangMode = Enumerations.Arbeitsgang.PauseEnde;
            showPanel(panelPause);
            cboPauseMitarbeiter.SelectedIndex = cboMitarbeiter.SelectedIndex; // nach ComboBox MA 2
            initTab2PauseEnde();
        }

        private void btnStillstandBegin_Click(object sender, EventArgs e)
        {
            if (!istMitarbeiterAusgewehlt())
            {
                return;
            }
            // Unlike the begin, end and pause buttons, the standstill buttons do not change
            // _arbeitsgangMode.
            showTab2StillstandBegin();
        }

        private void btnStillstandEnde_Click(object sender, EventArgs e)
        {
            if (!istMitarbeiterAusgewehlt())
            {
                return;
            }
            ShowTab2StillstandEnde();
        }

        /// <summary>
        /// At form level, Enter runs the OK action of the button stored in _fokusMerker. The field
        /// is then cleared so a later Enter does not run it again.
        /// </summary>
        private void frmPPSZeitErfassung_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                if (_fokusMerker == btnBeginOk)
                {
                    beginOkClick();
                }
                if (_fokusMerker == btnStillstanOK)
                {
                    stillstandOkClick();
                }
                _fokusMerker = null;
            }
        }

        private void frmPPSZeitErfassung2_Deactivate(object sender, EventArgs e)
        {
            // The location is stored so the next activated form can open at the same place.
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // On Win32NT this form is recorded as the parent, to be hidden by the next form
                // that activates.
                Konfigurator.FormParent = this;
            }
        }

        private void frmPPSZeitErfassung2_Activated(object sender, EventArgs e)
        {
            // The stored location is restored and the form is made visible.
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null)
                {
                    // A stored form with a different name is hidden, so only this form stays
                    // visible; focus goes to the employee field only on Win32NT.
                    if (Konfigurator.FormParent.Name != this.Name)
                    {
                        Konfigurator.FormParent.Visible = false;
                    }
                }
                txtMitarbeiter.Focus();
            }
        }

        /// <summary>
        /// Seconds validation: blank becomes "00" and longer input is cut to two characters, e.g.
        /// "123" to "12". Input that cannot be parsed or lies outside 0 to 59, such as "-5", clears
        /// the box and cancels, which keeps focus there.
        /// </summary>
        private void txtEndeSec_Validating(object sender, CancelEventArgs e)
        {
            int sec = 0;
            if (txtEndeSec.Text.Trim() == string.Empty)
            {
                txtEndeSec.Text = "00";
            }
            if (txtEndeSec.Text.Length > 2)
            {
                txtEndeSec.Text = txtEndeSec.Text.Substring(0, 2);
            }
            try
            {
                sec = int.Parse(txtEndeSec.Text.Trim());
            }
            catch
            {
                Messages.ZeigeMeldung(407);    // ungültiger Wert
                txtEndeSec.Text = "";
                e.Cancel = true;
                return;
            }
            if (sec < 0 || sec > 59)
            {
                Messages.ZeigeMeldung(407);   
                txtEndeSec.Text = "";
                e.Cancel = true;
            }
        }

        private void txtMitarbeiter_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                // The scanned employee text is trimmed. Empty input is ignored and leaves the text
                // in place.
                string strScanEingabe = txtMitarbeiter.Text.Trim();
                if (string.IsNullOrEmpty(strScanEingabe))
                {
                    return;
                }
                int i=getMitarbeiterIndex(strScanEingabe);
                // An index of -1 leaves the combo selection unchanged; the input box is cleared in
                // both cases.
                if (i != -1)
                {
                    cboMitarbeiter.SelectedIndex = i;
                }
                txtMitarbeiter.Text = string.Empty;
            }
        }

        private void cboMitarbeiter_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The action buttons are enabled only while the employee combo shows text.
            if (string.IsNullOrEmpty(cboMitarbeiter.Text))
            {
                knopfeAktivieren(false);
            }
            else
            {
                knopfeAktivieren(true);
            }
        }

        private void tabEnde_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The order list on the second tab is reloaded each time that tab is selected.
            if (tabEnde.SelectedIndex == 1)
            {
                initTab2Auftraege();
            }
        }
    }
}
