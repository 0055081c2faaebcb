/*
 * Drives the input panels of a production time-recording form: starting work on an order position,
 * ending it, pauses and standstills. Scan fields act on Enter. They parse the code, fire session
 * events and hand off to the OK handlers, which save through positionSave or _ppsZeitErfassung.
 * After saving, the handlers show message 5333, switch back to panelStart and, when the
 * configuration is online, push queued SQL with _dbManager.SendSql. The handlers share form fields
 * such as _faBelID, _belPosId, _arbeitsgangMode and _arbeitsgangNummer. auftragBeendenClik sets
 * the IDs, beginOkClick zeroes them after a save, and runEvent and the OK handlers read them.
 * Validating handlers on the end panel normalise hours, minutes and quantities before OK is
 * pressed.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using NORDIC_MHL;
using static belnetor.MDE.Device.App.Structurs;
using System.Data;
using belnetor;
using static belnetor.MDE.Device.App.Enumerations;

namespace belnetor.MDE.Device.App
{
    public partial class frmPPSZeitErfassung2 : System.Windows.Forms.Form
    {
        #region "Privat Methoden"

        #region "Items erzeugen"

        /// <summary>
        /// Builds one row of the pause list from a feedback row. The text is MachineID, followed by
        /// MdeRueckmeldungID, ReferenzBelID and ReferenzBelPosID. In the two pause modes a fifth
        /// column holds a time. btnPauseOK_Click reads SubItems 1 to 3 by position, so this column
        /// order must stay as it is.
        /// </summary>
        private ListViewItem getItem2ListPause(DataRow drRueckmeldung)
        {
            string machnienID = "";
            long MdeRueckmeldungID = 0;
            int ReferenzBelID = 0;
            int ReferenzBelPosID = 0;
            // A default DateTime is DateTime.MinValue. It serves as the "no value" marker, and the
            // checks further down compare against it to write an empty column instead of a date.
            DateTime start = new DateTime();
            DateTime ende = new DateTime();

            // item erzeugen
            ListViewItem listviewitem = new ListViewItem();
            // These direct casts need the columns to be non-null and of exactly these types
            // (string, long, int, int), or they throw InvalidCastException.
            machnienID = (string)drRueckmeldung["MachineID"];
            MdeRueckmeldungID = (long)drRueckmeldung["MdeRueckmeldungID"];
            ReferenzBelID = (int)drRueckmeldung["ReferenzBelID"];
            ReferenzBelPosID = (int)drRueckmeldung["ReferenzBelPosID"];

            // Only one time is read, chosen by mode: DatumZeitStart when a pause is about to
            // begin, PauseStart (kept in ende) when a running pause is to be ended.
            if (_arbeitsgangMode == Arbeitsgang.Pausebegin)
            {
                if (!drRueckmeldung.IsNull("DatumZeitStart")) start = (DateTime)drRueckmeldung["DatumZeitStart"];
            }
            else
            {
                if (_arbeitsgangMode == Arbeitsgang.PauseEnde)
                {
                    if (!drRueckmeldung.IsNull("PauseStart")) ende = (DateTime)drRueckmeldung["PauseStart"];
                }
            }

            listviewitem.Text = machnienID;
            listviewitem.SubItems.Add(MdeRueckmeldungID.ToString());
            listviewitem.SubItems.Add(ReferenzBelID.ToString());
            listviewitem.SubItems.Add(ReferenzBelPosID.ToString());
            if (_arbeitsgangMode == Arbeitsgang.Pausebegin)
            {
                // "g" is the culture's general short date and time pattern. In any mode other than
                // Pausebegin or PauseEnde, no fifth column is added.
                if (start != new DateTime())
                    listviewitem.SubItems.Add(start.ToString("g"));
                else
                    listviewitem.SubItems.Add("");
            }
            else
            {
                if (_arbeitsgangMode == Arbeitsgang.PauseEnde)
                {
                    if (ende != new DateTime())
                        listviewitem.SubItems.Add(ende.ToString("g"));
                    else
                        listviewitem.SubItems.Add("");
                }
            }
            return listviewitem;
        }

        #endregion

        #endregion

        #region "Eingabevalidierungen"

        /// <summary>
        /// Prüt ob ein Benutzer ausgewählt wurde
        /// </summary>
        private bool istMitarbeiterAusgewehlt()
        {
            // The flag starts true and each failed check clears it. The message and the refocus
            // therefore happen once, however many checks fail.
            bool _bool = true;
            if (cboMitarbeiter == null)
                _bool = false;
            if (cboMitarbeiter.Text == "")
                _bool = false;
            // Non-empty text is still rejected unless Tools.ComboboxCompareItemWithTextValue
            // reports that it matches the combobox. Typed text that corresponds to no entry fails
            // here.
            if (!Tools.ComboboxCompareItemWithTextValue(cboMitarbeiter, cboMitarbeiter.Text))
                _bool = false;
            if (!_bool)
            {
                Messages.ZeigeMeldung(5133);
                cboMitarbeiter.Focus();
            }

            return _bool;
        }

        #endregion

        #region "Methoden"

        /// <summary>
        /// Stillstand abbrechen
        /// </summary>
        private void stillstandAbbrechen()
        {
            // Cancels the standstill panel. If the trimmed scan text parses as a code, the user is
            // asked (5131) whether to save it first. postOk starts true, so a declined dialog or
            // an unparsable code still clears the panel. Only a save that returns false keeps the
            // panel and its entries.
            bool barcode = false;
            int belID;
            int belPosID;
            string BarCode;
            bool postOk = true;
            BarCode = txtStillstandScanFeld.Text.Trim();
            if (BarCode == string.Empty)
            {
                showPanel(panelStart);
                txtMitarbeiter.Focus();
                setFocusMerken(null);
                ressetResourceNummer();
            }
            if (parseCode(BarCode, out barcode, out belID, out belPosID))
            {
                if (Messages.ZeigeMeldung(5131) == System.Windows.Forms.DialogResult.Yes)
                {
                    postOk = stillstandOkClick();
                }
            }
            if (postOk)
            {
                txtStillstandScanFeld.Text = "";
                resetLabel();
                // Resetting the reason to index 0 needs at least one entry in
                // cboStillstandbegrundung; on an empty list this assignment throws.
                cboStillstandbegrundung.SelectedIndex = 0;
                showPanel(panelStart);
                txtMitarbeiter.Focus();
                setFocusMerken(null);
                ressetResourceNummer();
            }
        }

        /// <summary>
        /// Sendet Abbrechen Event und läßt damit das Panel der Rückmelung auf dem Bildschirm andzeigen
        /// </summary>
        private void beginAbbrechen()
        {
            // Clears labels and the scan field and returns to the start panel with no selected
            // button remembered and the resource number reset. beginAbbrechenClick also calls it
            // after an optional save.
            resetLabel();
            txtBeginScanFeld.Text = "";
            txtBeginScanFeld.Focus();
            showPanel(panelStart);
            txtMitarbeiter.Focus();
            setFocusMerken(null);
            ressetResourceNummer();
        }

        #endregion

        #region "Controlevents"

        /// <summary>
        /// Überprüft die daten und sendet sie an DB
        /// Sendet OK und läßt dann das Panel der Startseite anzeigen
        /// </summary>
        private void beginOkClick()
        {
            // Saves a begin booking. At least one of _faBelID and _belPosId must be non-zero, and
            // txtZeitBegin must parse as a date or time; otherwise message 407 is shown and
            // nothing is saved.
            DateTime var = new DateTime();
            if ((_faBelID == 0) && (_belPosId == 0))
            {
                Messages.ZeigeMeldung(407);
                txtZeitBegin.SelectAll();
                return;
            }
            try
            {
                // DateTime.Parse uses the current culture. A time alone such as "07:30" yields
                // today's date at 07:30. An empty field throws and lands in the catch below.
                var = DateTime.Parse(txtZeitBegin.Text);
            }
            catch (Exception)
            {
                Messages.ZeigeMeldung(407);
                txtZeitBegin.SelectAll();
                return;
            }

            // txtBeginScanFeld_KeyPress locks the field after a successful scan. It is unlocked
            // here so the next scan can be typed.
            txtBeginScanFeld.ReadOnly = false;
            string barcode = txtBeginScanFeld.Text;
            // In setup mode the code becomes "R" plus the IDs, for example _faBelID 1234 and
            // _belPosId 5 give "R1234/5". With _faBelID 0 no IDs are appended.
            if (lblBeginRusten.Visible == true) barcode = "R";
            if (_faBelID != 0) barcode = barcode + _faBelID.ToString() + "/" + _belPosId.ToString();

            // This reads the setup label of the begin panel, so the duplicate check uses the same
            // setup state as the barcode prefix.
            bool rusten = lblBeginRusten.Visible;
            string mitarbeiter = getMitarbeiterNummer(cboMitarbeiter.Text);
            
            short answer = (short)1;
            // If a matching entry already exists for this order, position, employee and setup
            // state, message 5334 is shown with the code. The form then returns to the start panel
            // without saving and without clearing the IDs.
            bool besteht = _ppsZeitErfassung.IstPositionExist(_faBelID, _belPosId, mitarbeiter, answer, rusten, true);
            if (besteht)
            {
                Messages.ZeigeMeldung(5334, barcode);
                showPanel(panelStart);
                txtMitarbeiter.Focus();
                return;
            }
            //Bei KPG wird die Kapazitätsgruppe nicht in das Gridview geschrieben, deshalb wird anhand der Kapa_bez der entsprechende KPGRNr ausgelesen
            if (cboBeginKapazitatsgruppe.Visible && cboBeginKapazitatsgruppe.Items.Count > 0)
            {
                //es wird de KPGR_NR aus dem String extrahiert
                string kap_gr = cboBeginKapazitatsgruppe.Text;
                // Item texts must contain three spaces after the group number, for example "12
                // Abc" gives "12". Without them IndexOf returns -1 and Substring throws.
                kap_gr = kap_gr.Substring(0, kap_gr.IndexOf("   "));
                // The extracted number is stored in the label's Tag; runEvent reads this same Tag
                // as Arbeitsplatznummer in Begin mode.
                lblBeginArbeitsplatz.Tag = kap_gr;
            }
            // After the save the panel, the group combobox and both IDs are reset so the next scan
            // starts from a blank state. When offline, SendSql is not called here.
            positionSave(barcode, var);
            resetLabel();
            txtBeginScanFeld.Text = "";
            txtBeginScanFeld.Focus();
            ressetResourceNummer();
            cboBeginKapazitatsgruppe.Items.Clear();
            cboBeginKapazitatsgruppe.Refresh();
            cboBeginKapazitatsgruppe.Visible = false;
            lblBeginArbeitsplatz.Visible = true;
            Messages.ZeigeMeldung(5333);
            _faBelID = 0;
            _belPosId = 0;
            showPanel(panelStart);
            resetCboMitarbeiter();
            txtMitarbeiter.Focus();
            if (_dbManager.Konfiguration.Settings.Online)
            {
                Cursor.Current = Cursors.WaitCursor;
                _dbManager.SendSql();
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Setzt die Combobox Mitarbeiter auf den ersten Wert zurück,
        /// sofern keine Beibehaltung gesetzt ist.
        /// </summary>
        private void resetCboMitarbeiter()
        {
            // When the document type asks to keep the employee, the current selection stays for
            // the next booking; otherwise the first entry is selected.
            if (_ppsZeitErfassung._belegart.IstPPSZeitErfassungMitarbeiterBeibehalten)
                return;
            
            cboMitarbeiter.SelectedIndex = 0;
        }

        /// <summary>
        /// Sendet Abbrechen Event und läßt damit das Panel der Rückmelung auf dem Bildschirm andzeigen
        /// </summary>
        private void beginAbbrechenClick()
        {
            // Cancel on the begin panel. If the scan field holds a parsable code, the user may
            // save it first (5131). Both answers end in beginAbbrechen, which also runs after
            // beginOkClick returns early on a validation message, so the panel is always cleared.
            bool barcode = false;
            int belID;
            int belPosID;
            string BarCode = txtBeginScanFeld.Text;
            if (BarCode == string.Empty)
            {
                showPanel(panelStart);
                txtMitarbeiter.Focus();
                setFocusMerken(null);
                ressetResourceNummer();
            }
            if (parseCode(BarCode, out barcode, out belID, out belPosID))
            {
                if (Messages.ZeigeMeldung(5131) == System.Windows.Forms.DialogResult.Yes)
                {
                    beginOkClick();
                    beginAbbrechen();
                    return;
                }
                else
                {
                    beginAbbrechen();
                    return;
                }
            }
            else
            {
                beginAbbrechen();
            }
        }

        /// <summary>
        /// Stillstand OK
        /// </summary>
        private bool stillstandOkClick()
        {
            // Returns false when the standstill could not be recorded, leaving the panel open
            // without a success message. The code comes from the trimmed scan field, or else from
            // the current IDs: 1234 and 5 give "1234/5". With an empty field and _faBelID 0 an
            // empty code is passed on.
            bool _bool = true;
            string BarCode = string.Empty;
            if (txtStillstandScanFeld.Text.Trim() != string.Empty)
                BarCode = txtStillstandScanFeld.Text.Trim();
            if (BarCode == string.Empty)
                if (_faBelID != 0)
                    BarCode = _faBelID.ToString() + "/" + _belPosId.ToString();
            // Any mode other than StillstandBegin is treated as ending a standstill.
            if (_arbeitsgangMode == Arbeitsgang.StillstandBegin)
                _bool = stillstandsbegruendungBegin(BarCode);
            else
                _bool = stillstandsbegruendungEnde(BarCode);
            // The resource number is reset on both success and failure, before the result is
            // checked.
            ressetResourceNummer();
            if (!_bool)
                return _bool;

            Messages.ZeigeMeldung(5333);
            showPanel(panelStart);
            resetCboMitarbeiter();
            txtMitarbeiter.Focus();

            if (_dbManager.Konfiguration.Settings.Online)
            {
                Cursor.Current = Cursors.WaitCursor;
                _dbManager.SendSql();
                Cursor.Current = Cursors.Default;
            }

            return _bool;
        }

        /// <summary>
        /// Stillstandbegruendung beim Endrueckmelden markieren im ListView
        /// </summary>
        private void stillstandMarkieren(string BarCode)
        {
            // Preselects the reason of the employee's still-open standstill on this order position
            // when ending it. It returns quietly when the code does not parse or no open
            // standstill is found, and the combobox then keeps its current selection.
            bool barcode = false;
            int belID;
            int belPosID;
            string sql;
            string stillstandnummer = "";

            if (!parseCode(BarCode, out barcode, out belID, out belPosID)) return;

            string mitarbeiternummer = getMitarbeiterNummer(cboMitarbeiter.Text);
            //Rueckmeldung holen wo Ende = NULL und Stillstandnummer ist NOT NULL damit eine richtige Meldung herkommt
            sql = " SELECT *  FROM abaMdeRueckMeldungen WHERE Mandant = " + _manantID + " AND ReferenzBelID = " + belID + " AND ReferenzBelPosID = " + belPosID + " AND Typ = " + (short)Gridview.BelegTyp.Stillstand + " AND Mitarbeiternummer = " + Tools.Str2Sql(mitarbeiternummer) + " AND DatumZeitEnde IS NULL AND Stillstandnummer IS NOT NULL";
            DataTable rueckMeldung = _dbManager.getDataTableFromCE(sql, "abaMdeRueckMeldungen");
            if (rueckMeldung != null && rueckMeldung.Rows.Count > 0)
            {
                DataRow drRueckMeldung = rueckMeldung.Rows[0];
                stillstandnummer = (string)drRueckMeldung["Stillstandnummer"];
            }
            // finde die Stelle in der Combobox wo der Stillstand steht
            if (stillstandnummer != "")
            {
                DataRow drStillstand;
                int stillstandPos = 0;
                // The last matching row wins. If no row in _tblStillstande matches, index 0 is
                // selected. Table rows and combobox entries are treated as being in the same
                // order.
                for (int i = 0; i < _tblStillstande.Rows.Count; i++)
                {
                    drStillstand = _tblStillstande.Rows[i];

                    if ((string)drStillstand["Stillstandnummer"] == stillstandnummer)
                        stillstandPos = i;
                }
                cboStillstandbegrundung.SelectedIndex = stillstandPos;
            }
        }

        /// <summary>
        /// Auftrag beenden ausgelöst durch Kontektmenu im ListView 
        /// </summary>
        private void auftragBeendenClik()
        {
            // Runs the end booking for the selected order in lstAuftraege. Nothing happens without
            // a selection. The item text and SubItems[1] must be integers, or int.Parse throws.
            if (lstAuftraege.SelectedIndices.Count == 0)
            {
                return;
            }

            ListViewItem item;
            long ltvSelect = lstAuftraege.SelectedIndices[0];
            item = lstAuftraege.Items[(int)ltvSelect];

            int faBelID = int.Parse(item.Text);
            int belPosID = int.Parse(item.SubItems[1].Text);

            // Switches to the first end tab and writes "order/position" into the end scan field.
            // DoEvents lets the UI repaint before the simulated scan.
            tabEnde.SelectedIndex = 0;
            txtEndeScanFeld.Text = faBelID.ToString() + "/" + belPosID.ToString();
            System.Windows.Forms.Application.DoEvents();

            _faBelID = faBelID;
            _belPosId = belPosID;

            // '\r' equals (char)Keys.Enter, so calling the handler with it processes the field as
            // if a scanner had sent Enter. The sender is null.
            KeyPressEventArgs KeyChar = new KeyPressEventArgs('\r');
            txtEndeScanFeld_KeyPress(null, KeyChar);
        }

        /// <summary>
        /// Setzt die Beschriftung der Controles     
        /// </summary>
        private void captionsInit()
        {
            // Captions are loaded by text number. Equal numbers give equal captions, such as 203
            // on all three cancel buttons.
            btnBegin.Text = Strings.String("*", 69).String;
            btnEnde.Text = Strings.String("*", 70).String;
            btmPauseBegin.Text = Strings.String("*", 71).String;
            btnPauseEnde.Text = Strings.String("*", 72).String;
            btnStillstandBegin.Text = Strings.String("*", 73).String;
            btnStillstandEnde.Text = Strings.String("*", 74).String;
            btnAbbrechen.Text = Strings.String("*", 203).String;

            lblBegin.Text = Strings.String("*", 85).String;
            lblBeginFertigungsauftrag.Text = Strings.String("*", 76).String;
            lblBeginMatchcodeInfo.Text = Strings.String("*", 77).String;
            btnBeginAbbrechen.Text = Strings.String("*", 203).String;

            lblEnde.Text = Strings.String("*", 86).String;
            lblEndeFertigungsauftrag.Text = Strings.String("*", 76).String;
            lblEndeMatchcodeInfo.Text = Strings.String("*", 77).String;
            lblEndeMenge.Text = Strings.String("*", 79).String;
            lblEndeMengeGut.Text = Strings.String("*", 80).String;
            lblEndeAuftragBeendet.Text = Strings.String("*", 81).String;
            lblEndeMitarbeiter.Text = Strings.String("*", 82).String;
            btnAuswahlen.Text = Strings.String("*", 83).String;
            btnAutraegeAktualisieren.Text = Strings.String("*", 84).String;

            lblPause.Text = Strings.String("*", 87).String;
            lblPauseMitarbeiter.Text = Strings.String("*", 82).String;
            btnPauseAbbrechen.Text = Strings.String("*", 203).String;

            lblStillstand.Text = Strings.String("*", 88).String;
            lblStillstandMatchcodeInfo.Text = Strings.String("*", 77).String;
            lblStillstandFertigungsauftrag.Text = Strings.String("*", 76).String;

            ppsMenuEinstellungen.Text = Strings.String("*", 260).String;
        } 

        /// <summary>
        /// Fires the session events for the given control event with a feedback object of type
        /// Arbeitsgang built from the current IDs, employee and resource number. The workplace
        /// number is taken from the label Tag only in Begin or Ende mode, and a null Tag there
        /// throws NullReferenceException.
        /// </summary>
        private bool runEvent(string controlEvent)
        {
            // Nur Controles auf die Fertigungsauftrag Baarcode gescannt kann sind relevant
            // sonst keine Spezielebehandlung notwendig
            RueckMeldung rm = new RueckMeldung();
            short type = (short)Gridview.BelegTyp.Arbeitsgang;
            string mitarbeiter = getMitarbeiterNummer(cboMitarbeiter.Text);
            rm.ReferenzBelID = _faBelID;
            rm.ReferenzBelPosID = _belPosId;
            rm.MdeErfasserStart = _erfasser;
            rm.MdeErfasserEnde = "";
            rm.Typ = type;
            rm.Stillstandnummer = "";
            rm.Mitarbeiter = mitarbeiter;
            rm.RessourceNummer = _arbeitsgangNummer;
            if (_arbeitsgangMode == Arbeitsgang.Begin)
                rm.Arbeitsplatznummer = lblBeginArbeitsplatz.Tag.ToString();
            else if (_arbeitsgangMode == Arbeitsgang.Ende)
                rm.Arbeitsplatznummer = lblEndeArbeitsplatz.Tag.ToString();

            bool erfolg = executeEvents(rm, controlEvent, null);

            return erfolg;
        }

        private bool executeEvents(RueckMeldung rueckMeldung, string controlEvent, SqlParameter externParameter)
        {
            // When the configuration is offline no events run and true is returned, so callers
            // continue as if every event succeeded.
            if (!_konfigurator.Settings.Online)
                return true;

            bool erfolg = _ppsZeitErfassung._session.SessionEvents.ExecuteEvents(rueckMeldung, controlEvent, externParameter);
            return erfolg;
        }

        /// <summary>
        /// Remembers which button should get focus later; null clears it. Focus moves to the form
        /// itself.
        /// </summary>
        private void setFocusMerken(Button sender)
        {
            _fokusMerker = sender;
            this.Focus();
        }

        /// <summary>
        /// Exactly one panel is shown: every Panel that is a direct child of the form is hidden
        /// except the one passed. Panels nested in other containers are not touched, and passing
        /// null hides all of them.
        /// </summary>
        private void showPanel(System.Windows.Forms.Panel panel)
        {
            foreach (System.Windows.Forms.Control c in this.Controls)
            {
                if (c is System.Windows.Forms.Panel)
                {
                    if (c == panel)
                    {
                        c.Visible = true;
                    }
                    else
                    {
                        c.Visible = false;
                    }
                }
            }
        }

        #endregion

        #region "Menuaktion"

        //Daten Senden
        private void ppsMenuDatenSenden_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            Cursor.Current = Cursors.Default;
        }

        //Einstellung
        private void ppsMenuEinstellungen_Click(object sender, EventArgs e)
        {
            // The wait cursor covers only the construction of the settings form and is reset
            // before the modal dialog opens.
            Cursor.Current = Cursors.WaitCursor;
            frmEnstellungen frm = new frmEnstellungen(_konfigurator, _dbManager);
            Cursor.Current = Cursors.Default;
            frm.ShowDialog();
        }

        #endregion

        #region "Directaction"

        /// <summary>
        /// Unlike stillstandAbbrechen, this neither asks about a scanned code nor clears the scan
        /// field or the reason selection.
        /// </summary>
        private void btnStillstandAbbrechen_Click(object sender, EventArgs e)
        {
            showPanel(panelStart);
            txtMitarbeiter.Focus();
            ressetResourceNummer();
        }

        private void btnStillstanOK_Click(object sender, EventArgs e)
        {
            // The result of stillstandOkClick is ignored, so the labels are reset even when
            // recording failed and the panel stays open.
            stillstandOkClick();
            resetLabel();
        }

        #endregion

        #region "Contorlevents"

        /// <summary>
        /// Acts only on Enter. Only space characters are stripped from both ends, and an empty
        /// field does nothing. After a valid scan, ending a standstill preselects the open reason,
        /// while beginning one moves focus to the reason list. The OK button is remembered in both
        /// cases.
        /// </summary>
        private void txtStillstandScanFeld_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != (char)Keys.Enter)
            {
                return;
            }
            txtStillstandScanFeld.Text = txtStillstandScanFeld.Text.TrimStart(' ');
            txtStillstandScanFeld.Text = txtStillstandScanFeld.Text.TrimEnd(' ');

            if (string.IsNullOrEmpty(txtStillstandScanFeld.Text))
            {
                return;
            }
            bool blnError;

            scanFeldKeyPress(txtStillstandScanFeld.Text, out blnError);

            if (blnError)
            {
                txtStillstandScanFeld.Text = "";
                txtStillstandScanFeld.Focus();
            }
            else
            {
                if (_arbeitsgangMode == Arbeitsgang.StillstandEnde)
                {
                    stillstandMarkieren(txtStillstandScanFeld.Text);
                }
                else
                {
                    cboStillstandbegrundung.Focus();
                }
                setFocusMerken(btnStillstanOK);
            }
        }

        /// <summary>
        /// An empty field passes here; beginOkClick then rejects it with message 407. An unparsable
        /// entry cancels validation and is replaced with the current time in short format.
        /// </summary>
        private void txtZeitBegin_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (string.IsNullOrEmpty(txtZeitBegin.Text))
                return;

            try
            {
                System.DateTime.Parse(txtZeitBegin.Text);
            }
            catch (System.Exception)
            {
                Messages.ZeigeMeldung(407);
                e.Cancel = true;
                txtZeitBegin.Text = System.DateTime.Now.ToShortTimeString();
                return;
            }
        }

        private void btnBeginAbbrechen_Click(object sender, EventArgs e)
        {
            showPanel(panelStart);
            txtMitarbeiter.Focus();
            resetLabel();
            ressetResourceNummer();
        }

        private void btnBeginOk_Click(object sender, EventArgs e)
        {
            beginOkClick();
        }

        /// <summary>
        /// Processes a scan on the begin panel. fillBeginTab loads the data and reports errors
        /// through blnError. If the session events then fail, the order ID and resource number are
        /// cleared. On success the field is locked read-only and focus moves to OK.
        /// </summary>
        private void txtBeginScanFeld_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != (char)Keys.Enter)
            {
                return;
            }
            txtBeginScanFeld.Text = txtBeginScanFeld.Text.TrimStart(' ');
            txtBeginScanFeld.Text = txtBeginScanFeld.Text.TrimEnd(' ');

            if (string.IsNullOrEmpty(txtBeginScanFeld.Text))
            {
                return;
            }
            bool blnError;

            fillBeginTab(txtBeginScanFeld.Text, out blnError);

            if (blnError)
            {
                txtBeginScanFeld.Text = "";
                txtBeginScanFeld.Focus();
                return;
            }

            //Events auslösen im Zusammenhang mit der Barcodeeingabe
            if (!runEvent("txtBeginScanFeld_KeyPress"))
            {
                txtBeginScanFeld.Text = "";
                txtBeginScanFeld.Focus();
                _faBelID = 0;
                _arbeitsgangNummer = string.Empty;
                resetLabel();
                return;
            }
            //Wennn der verscannte barcode per Event geändert wurde
            if (_faBelID != 0 && _arbeitsgangNummer == string.Empty && _belPosId == 0)
            {
                txtBeginScanFeld.Text = "";
                txtBeginScanFeld.Focus();
                return;
            }
            txtBeginScanFeld.ReadOnly = true;
            btnBeginOk.Focus();
        }

        #endregion
        #region "Pause"

        #region "Directaction"

        private void btnPauseAbbrechen_Click(object sender, EventArgs e)
        {
            showPanel(panelStart);
            txtMitarbeiter.Focus();
            ressetResourceNummer();
        }

        /// <summary>
        /// Books a pause start or end for the selected row of lstPauseView, with message 5130 when
        /// nothing is selected. PauseBegin and PauseEnde receive the ReferenzBelID column and the
        /// employee number. The list is then rebuilt for the current mode before returning to the
        /// start panel.
        /// </summary>
        private void btnPauseOK_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;

            if (lstPauseView.SelectedIndices.Count == 0)
            {
                Cursor.Current = Cursors.Default;
                Messages.ZeigeMeldung(5130);
                return;
            }
            long mdeRueckmeldungID;
            int referenzBelID;
            ListViewItem item;
            long ltvSelect = lstPauseView.SelectedIndices[0];
            item = lstPauseView.Items[(int)ltvSelect];

            mdeRueckmeldungID = long.Parse(item.SubItems[1].Text);
            referenzBelID = int.Parse(item.SubItems[2].Text);
            int referenzBelPosID = int.Parse(item.SubItems[3].Text);

            string mitarbeiternummer = getMitarbeiterNummer(cboPauseMitarbeiter.Text);

            if (_arbeitsgangMode == Arbeitsgang.Pausebegin)
            {
                _ppsZeitErfassung.PauseBegin(referenzBelID, mitarbeiternummer);
            }
            else if (_arbeitsgangMode == Arbeitsgang.PauseEnde)
            {
                _ppsZeitErfassung.PauseEnde(referenzBelID, mitarbeiternummer);
            }

            Cursor.Current = Cursors.Default;
            if (_arbeitsgangMode == Arbeitsgang.Pausebegin)
                initTab2PauseBegin();
            else if (_arbeitsgangMode == Arbeitsgang.PauseEnde)
                initTab2PauseEnde();

            Messages.ZeigeMeldung(5333);
            showPanel(panelStart);

            resetCboMitarbeiter();

            txtMitarbeiter.Focus();
            if (_dbManager.Konfiguration.Settings.Online)
            {
                Cursor.Current = Cursors.WaitCursor;
                _dbManager.SendSql();
                Cursor.Current = Cursors.Default;
            }
        }

        #endregion

        #region "Controlevents"

        /// <summary>
        /// Changing the employee reloads the pause list for the current mode, so it always matches
        /// the selected person.
        /// </summary>
        private void cboPauseMitarbeiter_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (_arbeitsgangMode == Arbeitsgang.Pausebegin)
            {
                initTab2PauseBegin();
            }
            else if (_arbeitsgangMode == Arbeitsgang.PauseEnde)
            {
                initTab2PauseEnde();
            }
        }

        #endregion

        #endregion

        #region "Ende"
        #region "Contorlevents"
        /// <summary>
        /// Enter moves through the end panel: hours to minutes, minutes to OK, quantity to good
        /// quantity, good quantity to OK.
        /// </summary>
        private void txtEndeMin_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Enter)
            {
                btnEndeOK.Focus();
            }
        }

        /// <summary>
        /// Empty minutes become "00". Longer input is cut to its first two characters before
        /// parsing, so "075" becomes "07", which is accepted as 7. Values outside 0 to 59 or
        /// non-numbers show 407, clear the field and keep focus.
        /// </summary>
        private void txtEndeMin_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            int x = 0;

            if (txtEndeMin.Text.Trim() == string.Empty)
            {
                txtEndeMin.Text = "00";
            }
            if (txtEndeMin.Text.Length > 2)
            {
                txtEndeMin.Text = txtEndeMin.Text.Substring(0, 2);
            }

            try
            {
                x = int.Parse(txtEndeMin.Text.Trim());
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                txtEndeMin.Text = "";
                e.Cancel = true;
                return;
            }

            if (x >= 0 && x <= 59)
            {
                return;
            }
            Messages.ZeigeMeldung(407);
            txtEndeMin.Text = "";
            e.Cancel = true;
        }

        private void txtEndeStd_GotFocus(object sender, EventArgs e)
        {
            txtEndeStd.SelectAll();
        }
        private void txtEndeStd_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Enter)
            {
                txtEndeMin.Focus();
            }
        }

        /// <summary>
        /// Hours accept 0 to 24 inclusive. The empty check here does not trim, so two spaces stay
        /// as they are, fail int.Parse after trimming and are rejected with 407.
        /// </summary>
        private void txtEndeStd_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            int x = 0;

            if (txtEndeStd.Text == string.Empty)
            {
                txtEndeStd.Text = "00";
            }
            if (txtEndeStd.Text.Length > 2)
            {
                txtEndeStd.Text = txtEndeStd.Text.Substring(0, 2);
            }

            try
            {
                x = int.Parse(txtEndeStd.Text.Trim());
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                txtEndeStd.Text = "";
                e.Cancel = true;
                return;
            }
            if (x >= 0 && x <= 24)
            {
                return;
            }
            Messages.ZeigeMeldung(407);
            txtEndeStd.Text = "";
            e.Cancel = true;
        }

        private void txtEndeZeitEnd_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Enter)
            {
                btnEndeOK.Focus();
            }
        }

        /// <summary>
        /// Validates txtEndeZeitEnd. An empty value passes; an unparsable one is replaced with the
        /// current time in long format, including seconds.
        /// </summary>
        private void txtZeitEnd_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (string.IsNullOrEmpty(txtEndeZeitEnd.Text))
                return;

            try
            {
                System.DateTime.Parse(txtEndeZeitEnd.Text);
            }
            catch (System.Exception)
            {
                Messages.ZeigeMeldung(407);
                e.Cancel = true;
                txtEndeZeitEnd.Text = System.DateTime.Now.ToLongTimeString();
                return;
            }
        }

        private void txtEndeMengeGut_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Enter)
            {
                btnEndeOK.Focus();
            }
        }

        /// <summary>
        /// An empty good quantity is allowed. Otherwise the separator is adjusted, the text is
        /// converted with Convert.ToDecimal and written back in decimal.ToString form. If the total
        /// quantity is empty or exactly "0", it takes the good quantity, so total "0" and good "12"
        /// give total "12". A total of "0.00" is not replaced.
        /// </summary>
        private void txtEndeMengeGut_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            string text = txtEndeMengeGut.Text.Trim();
            text = text.TrimStart(' ');
            text = text.TrimEnd(' ');
            txtEndeMengeGut.Text = text;

            if (string.IsNullOrEmpty(txtEndeMengeGut.Text))
            {
                txtEndeMengeGut.Text = "";
                return;
            }

            try
            {
                decimal dec = 0;
                string decText = txtEndeMengeGut.Text.Trim();
                decText = Tools.ChangeDecimalSeparator(decText);
                dec = Convert.ToDecimal(decText);
                txtEndeMengeGut.Text = dec.ToString();
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                e.Cancel = true;
                txtEndeMengeGut.SelectAll();
                return;
            }

            if (!string.IsNullOrEmpty(txtEndeMengeGut.Text))
            {
                if (string.IsNullOrEmpty(txtEndeMenge.Text) || txtEndeMenge.Text == "0")
                {
                    txtEndeMenge.Text = txtEndeMengeGut.Text;
                }
            }
        }

        /// <summary>
        /// Returns true only when both quantities are non-zero and the good quantity is larger:
        /// total 10 with good 12 gives true, total 0 with good 12 gives false. A field that fails
        /// to convert is set to "0" and counts as zero.
        /// </summary>
        private bool istGutMengeKleinerAlsMenge()
        {
            decimal menge = 0;
            decimal gutMenge = 0;

            try
            {
                string t = txtEndeMenge.Text.TrimStart(' ');
                string text = t.TrimEnd(' ');
                menge = Convert.ToDecimal(Tools.ChangeDecimalSeparator(text));
            }
            catch
            {
                txtEndeMenge.Text = "0";
            }
            try
            {
                string t = txtEndeMengeGut.Text.TrimStart(' ');
                string text = t.TrimEnd(' ');
                gutMenge = Convert.ToDecimal(Tools.ChangeDecimalSeparator(text));
            }
            catch
            {
                txtEndeMengeGut.Text = "0";
            }

            if (menge != 0 && gutMenge != 0)
            {
                if (gutMenge > menge)
                {
                    return true;
                }
            }
            return false;
        }

        private void txtEndeMenge_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Enter)
            {
                txtEndeMengeGut.Focus();
            }
        }

        /// <summary>
        /// An empty or null total becomes "0" and is then normalised through decimal conversion.
        /// Unconvertible text shows 407, is selected and keeps focus.
        /// </summary>
        private void txtEndeMenge_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (txtEndeMenge.Text == null || txtEndeMenge.Text.Trim() == string.Empty)
            {
                txtEndeMenge.Text = "0";
            }

            try
            {
                decimal dec = 0;
                string decText = txtEndeMenge.Text.Trim();
                decText = Tools.ChangeDecimalSeparator(decText);
                dec = Convert.ToDecimal(decText);
                txtEndeMenge.Text = dec.ToString();
                return;
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                e.Cancel = true;
                txtEndeMenge.SelectAll();
            }
        }
        #endregion

        #region "Directaction"

        /// <summary>
        /// Returns to the start panel and resets labels and the resource number; the end panel's
        /// input fields are not cleared here.
        /// </summary>
        private void btnEndeAbbrechen_Click(object sender, EventArgs e)
        {
            showPanel(panelStart);
            txtMitarbeiter.Focus();
            resetLabel();
            ressetResourceNummer();
        }
        #endregion

        #endregion
    }
}
