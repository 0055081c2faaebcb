/*
 * Handles the capture screens for recording production time: it lays out the panels, loads
 * employees and stoppage reasons from the database, turns scanned barcodes into order and position
 * IDs, and passes bookings to the PPSZeitErfassung object given to the constructor. The
 * constructor takes the database manager, client ID and recorder from that object before anything
 * is queried. It fills three employee combo boxes in the same order and enables the action buttons
 * only when a real employee is selected. Scans come either as one "BelID/BelPosID" code or as two
 * plain steps, an order number and then an operation number, tracked in _faBelID and
 * _arbeitsgangNummer. _arbeitsgangMode picks which panel's labels show status text and which
 * workplace label supplies the workplace number.
 */
using System;
using System.Data;
using System.Windows.Forms;
using static belnetor.MDE.Device.App.Konfigurator;

namespace belnetor.MDE.Device.App
{
    public partial class frmPPSZeitErfassung2 : Form
    {
        #region Variables
        /// <summary>
        /// Operation number from the second step of a two-step scan. Empty means none has been
        /// scanned yet. The scan handlers accept a new one only while it is empty and _faBelID is
        /// set, and ressetResourceNummer clears it.
        /// </summary>
        string _arbeitsgangNummer = string.Empty;
        #endregion

        #region Constructor
        /// <summary>
        /// Order matters here: the panels and captions are set up first, then the shared fields,
        /// and only then the employee list. ladenKhkMitarbeiter needs _dbManager, _manantID and
        /// _konfigurator to be assigned before it runs.
        /// </summary>
        public frmPPSZeitErfassung2(PPSZeitErfassung ppsZeitErfassung)
        {
            InitializeComponent();
            // All five panels get the same origin, so showPanel can swap them in place. On Windows
            // CE they are pushed down 25 pixels, on desktop Windows shifted 4 pixels left, and on
            // any other platform they sit at 0,0.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                panelStart.Location = new System.Drawing.Point(0, 25);
                panelStillstand.Location = new System.Drawing.Point(0, 25);
                panelBegin.Location = new System.Drawing.Point(0, 25);
                panelAuftragEnde.Location = new System.Drawing.Point(0, 25);
                panelPause.Location = new System.Drawing.Point(0, 25);
            }
            else if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                panelStart.Location = new System.Drawing.Point(-4, 0);
                panelStillstand.Location = new System.Drawing.Point(-4, 0);
                panelBegin.Location = new System.Drawing.Point(-4, 0);
                panelAuftragEnde.Location = new System.Drawing.Point(-4, 0);
                panelPause.Location = new System.Drawing.Point(-4, 0);
            }
            else
            {
                panelStart.Location = new System.Drawing.Point(0, 0);
                panelStillstand.Location = new System.Drawing.Point(0, 0);
                panelBegin.Location = new System.Drawing.Point(0, 0);
                panelAuftragEnde.Location = new System.Drawing.Point(0, 0);
                panelPause.Location = new System.Drawing.Point(0, 0);
            }

            //Dynamischer Text
            captionsInit();

            // Shows the start panel before any data is loaded; the focus call that follows targets
            // the employee field on that panel.
            showPanel(panelStart);
            txtMitarbeiter.Focus();

            this._dbManager = ppsZeitErfassung._dbManager;
            _manantID = ppsZeitErfassung._mandant.MandantID;
            _erfasser = ppsZeitErfassung._erfasser;
            this.Location = Konfigurator.FormLocation;
            _ppsZeitErfassung = ppsZeitErfassung;
            // Begin is the starting mode. positionSave, getFaBeleg and getArbeitsgaeng read this
            // value to decide which panel's labels to use.
            _arbeitsgangMode = Enumerations.Arbeitsgang.Begin;

            _konfigurator = _dbManager.Konfiguration;
            ladenKhkMitarbeiter();
            // Index 0 is the blank row that the query adds with a UNION, so selecting it counts as
            // no employee, the same as -1. In both cases every booking button is disabled.
            if (cboMitarbeiter.SelectedIndex == -1 || cboMitarbeiter.SelectedIndex == 0)
            {
                knopfeAktivieren(false);
            }
            else
            {
                knopfeAktivieren(true);
            }
            // Runs after the buttons are enabled, because it changes only Visible. A hidden button
            // keeps its Enabled state.
            setFormularelementeinstellungen();

            // Scaling runs after all layout is set. The size and window state stored in
            // Konfigurator are applied afterwards, so they take precedence over the scaled size.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            // Fenstergröße merken
            Size = Konfigurator.FormSize;
            WindowState = Konfigurator.WindowState;
        }
        #endregion

        /// <summary>
        /// Setzen der Formularelementeinstellungen 
        /// Sichtbarkeit der Buttons
        /// </summary>
        private void setFormularelementeinstellungen()
        {
            // An empty setting returns at once, and every button keeps the visibility it had from
            // the designer.
            if (_ppsZeitErfassung._belegart.PPSZeitErfassungFormularelementeinstellungen == string.Empty)
            {
                return;
            }
            string settings = _ppsZeitErfassung._belegart.PPSZeitErfassungFormularelementeinstellungen;
            //Beginn:{SichtbarkeitControl.Sichtbar=True}{SichtbarkeitControl2.Sichtbar=False}Ende
            try
            {
                // Splitting on "}" turns "{btnEnde.Sichtbar=False}{btnBegin.Sichtbar=True}" into
                // "{btnEnde.Sichtbar=False", "{btnBegin.Sichtbar=True" and a trailing empty
                // string. The empty string is skipped by the checks below.
                string[] setting = System.Text.RegularExpressions.Regex.Split(settings, @"}");
                foreach (string element in setting)
                {
                    string elemen = element;
                    if (!string.IsNullOrEmpty(elemen))
                    {
                        elemen = elemen.Replace("{", "").Replace("}", "");
                        elemen = elemen.Trim();
                        if (!string.IsNullOrEmpty(elemen))
                        {
                            // The value is the text after the first "=", and the control name is
                            // the text before the first ".". For example, "btnEnde.Sichtbar=False"
                            // gives the name "btnEnde" and false, so btnEnde is hidden. bool.Parse
                            // accepts "True" and "False" in any letter case.
                            string valueString = elemen.Substring(elemen.IndexOf("=") + 1);
                            bool valueBool = bool.Parse(valueString);
                            elemen = elemen.Substring(0, elemen.IndexOf("."));
                            // Only the six booking buttons are matched. Any other name is parsed
                            // but ignored.
                            if (elemen == btnBegin.Name)
                            {
                                btnBegin.Visible = valueBool;
                            }
                            else if (elemen == btnEnde.Name)
                            {
                                btnEnde.Visible = valueBool;
                            }
                            else if (elemen == btmPauseBegin.Name)
                            {
                                btmPauseBegin.Visible = valueBool;
                            }
                            else if (elemen == btnPauseEnde.Name)
                            {
                                btnPauseEnde.Visible = valueBool;
                            }
                            else if (elemen == btnStillstandBegin.Name)
                            {
                                btnStillstandBegin.Visible = valueBool;
                            }
                            else if (elemen == btnStillstandEnde.Name)
                            {
                                btnStillstandEnde.Visible = valueBool;
                            }
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                // A value that is not a boolean, or an element with no ".", throws and ends the
                // loop. Elements before the failing one are already applied, and the rest are
                // skipped.
                Log.Save("frmPPSZeitErfassung2.setFormularelementeinstellungen\n" + exception.Message + "\n" +
                                      exception.StackTrace);
                MessageBox.Show("frmPPSZeitErfassung2.\nsetFormularelementeinstellungen\n\n" + exception.Message,
                                        "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
            }

        }

        /// <summary>
        /// Sperren der Textfelder
        /// </summary>
        private void txtSperren()
        {
            // Every end field is first re-enabled and cleared, and then only the ones that the
            // document type locks are disabled again. This way a lock left over from an earlier
            // call does not carry over.
            chkEndeAuftragBeendet.Enabled = true;
            txtEndeStd.Enabled = true;
            txtEndeMin.Enabled = true;
            txtEndeSec.Enabled = true;
            txtEndeMengeGut.Enabled = true;
            txtEndeZeitEnd.Enabled = true;
            txtEndeStd.Text = string.Empty;
            txtEndeMin.Text = string.Empty;
            txtEndeSec.Text = string.Empty;
            txtEndeMengeGut.Text = string.Empty;
            txtEndeZeitEnd.Text = string.Empty;
            if (_ppsZeitErfassung._belegart.IstZeiterfassungAuftragBeendetGesperrt)
            {
                chkEndeAuftragBeendet.Enabled = false;
            }
            if (_ppsZeitErfassung._belegart.IstZeiterfassungGesamtzeitGesperrt)
            {
                txtEndeStd.Enabled = false;
                txtEndeMin.Enabled = false;
                txtEndeSec.Enabled = false;
            }
            if (_ppsZeitErfassung._belegart.IstZeiterfassungGutmengeGesperrt)
            {
                txtEndeMengeGut.Enabled = false;
            }
            if (_ppsZeitErfassung._belegart.IstZeiterfassungZeitEndeGesperrt)
            {
                txtEndeZeitEnd.Enabled = false;
            }
        }

        /// <summary>
        /// Ladet die Mitarbeiternummer der DataTable dtKHKMitarbeiter
        /// aus der Combobox
        /// </summary>
        /// <param name="Mitarbeiter"></param>
        /// <returns></returns>
        private string getMitarbeiterNummer(string Mitarbeiter)
        {
            string nummer = string.Empty;

            // With no employee table loaded, the result is an empty number.
            if (_dtKHKMitarbeiter == null)
            {
                return nummer;
            }

            //in der DataTable nummer ahc Matchcode holen
            {
                // The filter is set on the table's shared DefaultView and stays in place after
                // this method returns. An empty matchcode matches the blank UNION row, whose
                // Nummer is also empty.
                _dtKHKMitarbeiter.DefaultView.RowFilter = " Matchcode = " + Tools.Str2Sql(Mitarbeiter);
                if (_dtKHKMitarbeiter.DefaultView.Count > 0)
                {
                    // Takes the first matching row. When nothing matches, the method returns an
                    // empty string.
                    nummer = (string)_dtKHKMitarbeiter.DefaultView[0].Row["Nummer"];
                }
            }
            return nummer;
        }

        /// <summary>
        /// ladet den Index von dtKHKMitarbeiter anhand
        /// des Mitarbeiternummer
        /// </summary>
        /// <param name="inputText"></param>
        /// <returns></returns>
        private int getMitarbeiterIndex(string inputText)
        {
            // Returns the row index of the employee whose Nummer equals inputText, ignoring case,
            // or -1 if none does. The combo boxes are filled in row order, so the index can be
            // used to select a combo entry. For example, input "m01" matching Nummer "M01" in row
            // 3 returns 3.
            int index = -1;

            if (_dtKHKMitarbeiter == null)
            {
                return index;
            }
            if (_dtKHKMitarbeiter.Rows.Count == 0)
            {
                return index;
            }
            if (string.IsNullOrEmpty(inputText))
            {
                return index;
            }

            //Mitarbeiter durchsuchen
            for (int n = 0; n < _dtKHKMitarbeiter.Rows.Count; n++)
            {
                var nummer2 = (string)_dtKHKMitarbeiter.Rows[n]["Nummer"];
                nummer2 = nummer2.ToLower();
                inputText = inputText.ToLower();
                if (nummer2 == inputText)
                {
                    index = n;
                    break;
                }
            }
            return index;
        }

        /// <summary>
        /// Laden der Mitarbeiter die als KHKMitarbeiter Datensatz hinterlegt sind
        /// </summary>
        private void ladenKhkMitarbeiter()
        {
            string strSql = string.Empty;
            // The UNION adds an empty row. Under ORDER BY Nummer that empty Nummer normally sorts
            // first, which gives the constructor and ladenKhkMitarbeiter their "index 0 means no
            // employee" entry. Only active employees of the current client are loaded.
            strSql =
                    "SELECT '' as Nummer, '' as Matchcode, '' as UserName "
                    + "UNION "
                    + "SELECT Nummer, Matchcode, UserName "
                    + "FROM KHKMitarbeiter "
                    + "WHERE (Matchcode IS NOT NULL OR Matchcode = '') "
                    + "AND Aktiv = -1 "
                    + "AND KHKMitarbeiter.Mandant = " + _manantID + " "
                    + "ORDER BY Nummer";

            _dtKHKMitarbeiter = _dbManager.GetDataTable(strSql, "KHKMitarbeiter");
            cboMitarbeiter.Items.Clear();
            cboPauseMitarbeiter.Items.Clear();
            cboAuftraegeMitarbeiter.Items.Clear();
            DataRow row;
            int preselectSelectedIndex = -1;
            // All three combo boxes get the same items in the same order. Because of this,
            // showTab2Ende can copy an index from one combo box to another.
            for (int n = 0; n < _dtKHKMitarbeiter.Rows.Count; n++)
            {
                row = _dtKHKMitarbeiter.Rows[n];
                // The WHERE clause requires Matchcode to be non-null, and the blank row supplies
                // '', so the string cast does not meet a DBNull.
                cboMitarbeiter.Items.Add((string)row["Matchcode"]);
                cboPauseMitarbeiter.Items.Add((string)row["Matchcode"]);
                cboAuftraegeMitarbeiter.Items.Add((string)row["Matchcode"]);

                string username = (row.IsNull("UserName") ? string.Empty : (string)row["UserName"]);
                // The first row whose UserName matches the configured Erfasser, ignoring case, is
                // chosen for preselection. Later matches are ignored. For example, Erfasser "abc"
                // and UserName "ABC" in row 2 give preselectSelectedIndex 2.
                if (preselectSelectedIndex == -1 && !string.IsNullOrEmpty(username) && username.ToLower() == _konfigurator.Settings.Erfasser.ToString().ToLower())
                {
                    preselectSelectedIndex = n;
                }
            }
            if (cboMitarbeiter.Items.Count > 0)
            {
                cboMitarbeiter.SelectedIndex = 0;
            }
            // If no UserName matched, the fallback compares Erfasser with the matchcodes. This
            // comparison is case-sensitive. If nothing matches, the blank entry at index 0 is
            // selected.
            if (preselectSelectedIndex == -1)
            {
                bool nextStep = false;
                for (int n = 0; n < cboMitarbeiter.Items.Count; n++)
                {
                    if (_konfigurator.Settings.Erfasser.ToString() == cboMitarbeiter.Items[n].ToString())
                    {
                        cboMitarbeiter.SelectedIndex = n;
                        nextStep = true;
                        break;
                    }
                }
                if (!nextStep)
                {
                    cboMitarbeiter.SelectedIndex = 0;
                }
            }
            else
            {
                cboMitarbeiter.SelectedIndex = preselectSelectedIndex;
            }
        }

        /// <summary>
        /// Aktivieren oder Deaktiviern der Knöpfe
        /// </summary>
        /// <param name="aktivieren"></param>
        private void knopfeAktivieren(bool aktivieren)
        {
            // Sets Enabled on all six booking buttons together. Visible is controlled separately
            // by setFormularelementeinstellungen.
            btnBegin.Enabled = aktivieren;
            btnEnde.Enabled = aktivieren;
            btmPauseBegin.Enabled = aktivieren;
            btnPauseEnde.Enabled = aktivieren;
            btnStillstandBegin.Enabled = aktivieren;
            btnStillstandEnde.Enabled = aktivieren;
        }

        /// <summary>
        /// Anzeigen des "Beginn"-Panels
        /// </summary>
        private void showTab2Beginn()
        {
            // Switches to the begin panel and clears the labels before the scan field is made
            // editable and pre-filled.
            showPanel(panelBegin);

            resetLabel();

            txtBeginScanFeld.ReadOnly = false;
            // Sets lblStillstand to string resource 73 through Strings.String.
            lblStillstand.Text = Strings.String("*", 73).String;

            //Zeit_Begin mit aktueller Uhrzeit vorbelegen
            txtZeitBegin.Text = System.DateTime.Now.ToLongTimeString();

            // Focus goes to the scan field so the next barcode scan lands there; the begin time
            // was filled with the current time just before.
            txtBeginScanFeld.Focus();
        }

        /// <summary>
        /// Anzeigen des "Ende"-Panels
        /// </summary>
        private void showTab2Ende()
        {
            // Clears the inputs from the previous booking so old quantities and the order-finished
            // flag are not booked again.
            txtEndeScanFeld.Text = "";
            txtEndeScanFeld.Focus();
            txtEndeMenge.Text = "";
            txtEndeMengeGut.Text = "";
            chkEndeAuftragBeendet.Checked = false;
            resetLabel();
            // The three employee combo boxes have identical items, so the end panel can take over
            // the employee chosen on the start panel by index.
            cboAuftraegeMitarbeiter.SelectedIndex = cboMitarbeiter.SelectedIndex;
            showPanel(panelAuftragEnde);
            // txtSperren runs after the panel is shown. It clears the end fields and locks them
            // per document type, and only then is the end time filled with the current time.
            txtEndeScanFeld.Focus();
            //Textbox sperren
            txtSperren();

            //Wenn der Arbeitsgang mit Ende fertig gebucht wird, dann die aktuelle Uhrzeit in das Feld ZeitEnd schreiben
            txtEndeZeitEnd.Text = System.DateTime.Now.ToLongTimeString();
        }

        /// <summary>
        /// Anzeigen des "Stillstand Begin"-Panels
        /// </summary>
        private void showTab2StillstandBegin()
        {
            // Labels are reset and the reasons reloaded on every call, so the list follows the
            // current database contents.
            resetLabel();

            //Combobox mit den Stillstandsbegründungen füllen
            fillStillstandsbegruendungen();
            // The mode decides which status label getFaBeleg and getArbeitsgaeng write to while
            // this panel is open.
            _arbeitsgangMode = Enumerations.Arbeitsgang.StillstandBegin;
            showPanel(panelStillstand);
            txtStillstandScanFeld.Focus();
        }

        /// <summary>
        /// Anzeigen des "Stillstand Ende"-Panels
        /// </summary>
        private void ShowTab2StillstandEnde()
        {
            resetLabel();
            _arbeitsgangMode = Enumerations.Arbeitsgang.StillstandEnde;
            // fillStillstandsbegruendungen enables the reason combo box again, so the lock that
            // follows must stay after that call. Ending a stoppage does not take a reason from the
            // user.
            showPanel(panelStillstand);

            //Combobox mit den Stillstandsbegründungen füllen
            fillStillstandsbegruendungen();
            //Combobox sperren setzen
            cboStillstandbegrundung.Enabled = false;
            // Sets lblStillstand to string resource 74 through Strings.String.
            lblStillstand.Text = Strings.String("*", 74).String;
            txtStillstandScanFeld.Focus();
        }

        /// <summary>
        /// Füllen der Combobox mit den Stillstandsbegründungen
        /// </summary>
        private void fillStillstandsbegruendungen()
        {
            string strSQL = "SELECT Stillstandnummer,Bezeichnung" +
                            " FROM " +
                            "KHKPpsStillstandsbegruendungen" +
                            " WHERE Mandant = " + _manantID;
            // _tblStillstande is kept so stillstandsbegruendungBegin can map the chosen
            // description back to its Stillstandnummer. The combo box gets only the description
            // text.
            _tblStillstande = _dbManager.GetDataTable(strSQL, "KHKPpsStillstandsbegruendungen");
            cboStillstandbegrundung.Items.Clear();
            cboStillstandbegrundung.Enabled = true;
            for (int n = 0; n < _tblStillstande.Rows.Count; n++)
            {
                DataRow row = _tblStillstande.Rows[n];
                // Rows without a description are left out of the combo box but stay in the table.
                if (!row.IsNull("Bezeichnung"))
                {
                    string bezeichung = (string)row["Bezeichnung"];
                    cboStillstandbegrundung.Items.Add(bezeichung);
                }
            }
        }

        /// <summary>
        /// Auslesen des Strichcodes
        /// </summary>
        /// <param name="BarCode"></param>
        /// <param name="IstRusten"></param>
        /// <param name="ReferenzBelID"></param>
        /// <param name="ReferenzBelPosID"></param>
        /// <returns></returns>
        private bool parseCode(string BarCode,
                               out bool IstRusten,
                               out int ReferenzBelID,
                               out int ReferenzBelPosID)
        {
            int n = 0;
            int m = 0;
            ReferenzBelID = 0;
            ReferenzBelPosID = 0;
            IstRusten = false;

            // Empty input and input without "/" both return false and show no message, so a plain
            // order or operation number can go to the two-step path instead.
            if (BarCode.Length == 0)
            {
                return false;
            }
            if (BarCode.IndexOf("/") == -1)
            {
                //wenn der "/" nicht vorhanden ist, dann ist der falscher Barcode
                return false;
            }
            // An "R" anywhere in the code, in either case, marks the scan as setup (Rüsten) and
            // shows the setup label. This method never hides the label again.
            if (BarCode.ToUpper().IndexOf("R") != -1)
            {
                IstRusten = true;
                lblBeginRusten.Visible = true;
            }
            n = BarCode.IndexOf("/");
            // A leading "R" or "r" is skipped when the order ID is cut out. For example, "R123/45"
            // gives m 1 and n 4, so Substring(1, 3) is "123", ReferenzBelID becomes 123 and
            // ReferenzBelPosID becomes 45. "123/45" gives the same IDs with m 0.
            if (BarCode[0].ToString().ToUpper() == "R")
            {
                m = 1;
            }
            else
            {
                m = 0;
            }
            //Referenzbelegposition auslesen
            try
            {
                // Text that is not a number on either side of "/", such as "12/ab", "/5" or
                // "12R/5", lands in the catch.
                var txt = BarCode.Substring(m, n - m);
                ReferenzBelID = Int32.Parse(txt);
                txt = BarCode.Substring(n + 1);
                ReferenzBelPosID = Int32.Parse(txt);
            }
            catch
            {
                // On a parse failure both IDs are reset to 0, message 407 is shown and the method
                // returns false. IstRusten keeps the value it was given above.
                ReferenzBelID = 0;
                ReferenzBelPosID = 0;
                Messages.ZeigeMeldung(407);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Laden vom Fertigungsbelegkopf oder Arbeitsgänge ab ausgewertetn Strichcode 
        /// im Beginn-Panel
        /// </summary>
        /// <param name="barCode"></param>
        /// <param name="cancel"></param>
        private void fillBeginTab(string barCode, out bool cancel)
        {
            cancel = false;
            bool IstRusten;
            int ReferenzBelID;
            int ReferenzBelPosID;

            // A combined "BelID/BelPosID" code is checked for an existing order first. The
            // position is then loaded only when the configuration is online.
            if (parseCode(barCode, out IstRusten, out ReferenzBelID, out ReferenzBelPosID))
            {
                //prüfen ob der Beleg existiert
                if (!_ppsZeitErfassung.IstFaBelIdExist(ReferenzBelID))
                {
                    // On an unknown order ID, _faBelID is reset and cancel is set so the caller
                    // can reject the scan.
                    Messages.ZeigeMeldung(5227, ReferenzBelID.ToString());
                    _faBelID = 0;
                    cancel = true;
                    return;
                }

                // Detail suche
                if (_dbManager.Konfiguration.Settings.Online)
                {
                    //Fa-Belegposition laden
                    getFaBelegPosition(_manantID, ReferenzBelID, ReferenzBelPosID, IstRusten);
                }
            }
            else
            {
                //FaBelId
                if (_faBelID == 0)
                {
                    // Plain-number path, step one: while no order is held, the scan is taken as
                    // the order ID. Text that is not a number shows 407 and cancels.
                    try
                    {
                        _faBelID = Int32.Parse(barCode);
                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                        cancel = true;
                        return;
                    }
                    //prüfen ob der Beleg existiert
                    if (!_ppsZeitErfassung.IstFaBelIdExist(_faBelID))
                    {
                        Messages.ZeigeMeldung(5227, _faBelID.ToString());
                        _faBelID = 0;
                        cancel = true;
                        return;
                    }
                    else
                    {
                        //Fa-Belegkopf laden
                        getFaBeleg(_manantID, _faBelID);
                    }
                }
                else
                {
                    //Arbeitsgangnummer
                    if (_faBelID != 0
                        && _arbeitsgangNummer == string.Empty)
                    {
                        // Step two: the scan is stored as the operation number before the
                        // existence check, because the check reads the field. On failure the field
                        // and _belPosId are cleared so the next scan is accepted again. Once both
                        // steps are set, further plain scans change nothing.
                        _arbeitsgangNummer = barCode;
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                        //prüfen ob die ArbeitsgangNummer existiert
                        if (!_ppsZeitErfassung.IstArbeitsgangNummerExist(_faBelID, _arbeitsgangNummer))
                        {
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                            Messages.ZeigeMeldung(5270, _arbeitsgangNummer);
                            _arbeitsgangNummer = "";
                            _belPosId = 0;
                            cancel = true;
                            return;
                        }
                        else
                        {
                            // The wait cursor is set back before the operation is loaded;
                            // getArbeitsgaeng shows its own wait cursor around the query.
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                            getArbeitsgaeng(_manantID, _faBelID, _arbeitsgangNummer, false);
                        }

                    }
                }
            }
        }

        /// <summary>
        /// setzt von den Feldern "Fertigungsbelegnummer" 
        /// und "ArbeitsgangNummer" zurück"
        /// </summary>
        private void ressetResourceNummer()
        {
            // Clears the order ID, operation number and position ID, so the next plain scan starts
            // at step one again.
            _faBelID = 0;
            _arbeitsgangNummer = "";
            _belPosId = 0;
        }

        /// <summary>
        /// Positionsdaten in die DB speichern
        /// </summary>
        /// <param name="BarCode"></param>
        /// <param name="datumZeitStart"></param>
        private void positionSave(string BarCode, DateTime datumZeitStart)
        {
            bool IstRusten;
            int ReferenzBelID;
            int ReferenzBelPosID;
            // Start bookings are written with Typ 1; stillstandsbegruendungBegin uses Typ 5.
            Int16 Typ = 1;
            string Mitarbeiter;

            //strichcode Prüfung
            if (!parseCode(BarCode, out IstRusten, out ReferenzBelID, out ReferenzBelPosID))
            {
                // An unreadable barcode returns without saving. parseCode has already shown
                // message 407 when the number part failed to parse.
                return;
            }

            Mitarbeiter = getMitarbeiterNummer(cboMitarbeiter.Text);

            Structurs.RueckMeldung belRueckMeldung;
            // The struct starts from its default value. End time and pause times are set to
            // DateTime with 0 ticks, and start bookings have no end recorder and no stoppage
            // number.
            belRueckMeldung = default(Structurs.RueckMeldung);
            belRueckMeldung.ReferenzBelID = ReferenzBelID;
            belRueckMeldung.ReferenzBelPosID = ReferenzBelPosID;
            belRueckMeldung.MdeErfasserStart = _erfasser;
            belRueckMeldung.MdeErfasserEnde = "";
            belRueckMeldung.Typ = Typ;
            belRueckMeldung.DatumZeitStart = datumZeitStart;
            belRueckMeldung.DatumZeitEnde = new System.DateTime(0);
            belRueckMeldung.PauseStart = new System.DateTime(0);
            belRueckMeldung.PauseEnde = new System.DateTime(0);
            belRueckMeldung.Stillstandnummer = "";
            belRueckMeldung.IstRuesten = IstRusten;
            belRueckMeldung.Mitarbeiter = Mitarbeiter;
            // The workplace number comes from the Tag of the begin or end panel's workplace label,
            // depending on the mode. In any other mode Arbeitsplatznummer keeps its default value.
            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Begin)
            {
                belRueckMeldung.Arbeitsplatznummer = lblBeginArbeitsplatz.Tag.ToString();
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.Ende)
            {
                belRueckMeldung.Arbeitsplatznummer = lblEndeArbeitsplatz.Tag.ToString();
            }
            _ppsZeitErfassung.PositionSave(belRueckMeldung);
        }

        /// <summary>
        /// Tastendruckereigniss für den Scanfeld
        /// Dynamikermittlung im Beginn Panel
        /// </summary>
        /// <param name="barCode"></param>
        /// <param name="cancel"></param>
        private void scanFeldKeyPress(string barCode, out bool cancel)
        {
            cancel = false;
            bool IstRusten;
            int ReferenzBelID;
            int ReferenzBelPosID;

            // Unlike fillBeginTab, this path does not check that the order exists. A position ID
            // of 0 loads only the order header, so "123/0" calls getFaBeleg for 123. IDs of 0 or
            // below on the order side load nothing, and so does an offline configuration.
            if (parseCode(barCode, out IstRusten, out ReferenzBelID, out ReferenzBelPosID))
            {
                //Fa-Belegposition laden PPSStempeln
                if (_dbManager.Konfiguration.Settings.Online && ReferenzBelID > 0 && ReferenzBelPosID > 0)
                {
                    getFaBelegPosition(_manantID, ReferenzBelID, ReferenzBelPosID, IstRusten);
                }
                else if (_dbManager.Konfiguration.Settings.Online && ReferenzBelID > 0 && ReferenzBelPosID == 0)
                {
                    getFaBeleg(_manantID, ReferenzBelID);
                }
            }
            else
            {
                // FaBelid
                if (_faBelID == 0)
                {
                    // Step one of the plain-number path. Here an unknown order shows message 5239
                    // without a parameter, and the wait cursor covers the existence check.
                    try
                    {
                        _faBelID = Int32.Parse(barCode);
                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                        cancel = true;
                        return;
                    }
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                    //prüfen ob der Belegid existiert
                    if (!_ppsZeitErfassung.IstFaBelIdExist(_faBelID))
                    {
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                        Messages.ZeigeMeldung(5239);
                        _faBelID = 0;
                        cancel = true;
                        return;
                    }
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    //Fa-Beleg laden
                    getFaBeleg(_manantID, _faBelID);
                }
                else
                {
                    //Arbeitsgangnummer
                    if (_faBelID != 0
                        && _arbeitsgangNummer == string.Empty)
                    {
                        // Step two works as in fillBeginTab. The number is stored, checked, and on
                        // failure cleared together with _belPosId.
                        _arbeitsgangNummer = barCode;
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                        //prüfen ob die ArbeitsgangNummer existiert
                        if (!_ppsZeitErfassung.IstArbeitsgangNummerExist(_faBelID, _arbeitsgangNummer))
                        {
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                            Messages.ZeigeMeldung(5270, _arbeitsgangNummer);
                            _arbeitsgangNummer = "";
                            _belPosId = 0;
                            cancel = true;
                            return;
                        }
                        else
                        {
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                            getArbeitsgaeng(_manantID, _faBelID, _arbeitsgangNummer, false);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Stillstandsbegründung Beginn ausführen
        /// und in die DB speichern
        /// </summary>
        /// <param name="BarCode"></param>
        /// <returns></returns>
        private bool stillstandsbegruendungBegin(string BarCode)
        {
            string stillstandNummer = "";
            string filterString;
            bool IstRusten;
            int ReferenzBelID;
            int ReferenzBelPosID;
            bool istPositionExist = false;
            Int16 Typ;
            bool returnValue = true;

            //strichcode Prüfung
            if (BarCode == string.Empty)
            {
                returnValue = false;
                Messages.ZeigeMeldung(5118);
            }

            if (!parseCode(BarCode, out IstRusten, out ReferenzBelID, out ReferenzBelPosID))
            {
                return false;
            }

            // A stoppage reason has to be chosen. Without one, message 5116 is shown and nothing
            // is saved.
            if ((cboStillstandbegrundung.Text == ""))
            {
                returnValue = false;
                Messages.ZeigeMeldung(5116);
                return false;
            }
            // The description chosen in the combo box is looked up in _tblStillstande to get its
            // number. If no row matches, stillstandNummer stays empty and is saved that way.
            filterString = "Bezeichnung = " + Tools.Str2Sql(cboStillstandbegrundung.Text);
            _tblStillstande.DefaultView.RowFilter = filterString;
            if (_tblStillstande.DefaultView.Count > 0)
            {
                stillstandNummer = (string)_tblStillstande.DefaultView[0].Row["Stillstandnummer"];
            }

            Typ = 5;
            var Mitarbeiter = getMitarbeiterNummer(cboMitarbeiter.Text);

            // If a stoppage booking of Typ 5 already exists for this order, position, employee and
            // setup flag, message 5117 asks for confirmation. Any answer other than Yes aborts
            // without saving. For a setup scan the position is shown with a resource suffix.
            istPositionExist = _ppsZeitErfassung.IstPositionExist(ReferenzBelID, ReferenzBelPosID, Mitarbeiter,
                                                                Typ, IstRusten, true);
            if (istPositionExist)
            {
                string[] parameter = new[]
                    {
                        ReferenzBelID.ToString(),
                        ((IstRusten == true) ? ReferenzBelPosID + "-" + Strings.String("*", 245).String : ReferenzBelPosID.ToString())
                    };
                DialogResult dialogResult = Messages.ZeigeMeldung(5117, parameter);
                if (dialogResult != DialogResult.Yes)
                {
                    return false;
                }
            }

            // The workplace comes from the stoppage panel's label Tag. After saving, the labels
            // and scan field are cleared and focused for the next scan.
            _ppsZeitErfassung.StillstandBegin(ReferenzBelID, ReferenzBelPosID, IstRusten, Mitarbeiter, stillstandNummer,
                                              lblStillstandArbeitsplatz.Tag.ToString());
            resetLabel();
            txtStillstandScanFeld.Text = "";
            txtStillstandScanFeld.Focus();
            return returnValue;
        }

        /// <summary>
        /// Stillstandsbegründung Ende ausführen
        /// und in die DB speichern
        /// </summary>
        /// <param name="BarCode"></param>
        /// <returns></returns>
        private bool stillstandsbegruendungEnde(string BarCode)
        {
            int ReferenzBelID;
            int ReferenzBelPosID;
            bool IstRusten;
            int result;
            string Mitarbeiter;
            bool returnValue = true;

            //prüfen ob Strichcode ausgefüllt wurde
            if (BarCode == string.Empty)
            {
                returnValue = false;
                Messages.ZeigeMeldung(5118);
            }
            // On a parse failure, message 407 is shown here as well, in addition to any message
            // parseCode has already shown.
            if (!parseCode(BarCode, out IstRusten, out ReferenzBelID, out ReferenzBelPosID))
            {
                Messages.ZeigeMeldung(407);
                return false;
            }

            Mitarbeiter = getMitarbeiterNummer(cboMitarbeiter.Text);

            // A result of 0 from StillstandEnde leads to message 5115 with both IDs and a false
            // return. The scan field and reason selection are still reset in that case.
            result = _ppsZeitErfassung.StillstandEnde(ReferenzBelID, ReferenzBelPosID, IstRusten, Mitarbeiter);
            if (result == 0)
            {
                Messages.ZeigeMeldung(5115, new string[]
                    {
                        ReferenzBelID.ToString(),
                        ReferenzBelPosID.ToString()
                    });
                returnValue = false;
            }
            resetLabel();
            txtStillstandScanFeld.Text = "";
            txtStillstandScanFeld.Focus();
            // The reason selection is set back to the first entry when the list has items.
            if (cboStillstandbegrundung.Items.Count > 0)
            {
                cboStillstandbegrundung.SelectedIndex = 0;
            }
            return returnValue;
        }

        /// <summary>
        /// Ende des Arbeitsgangs buchen
        /// und in die DB speichern
        /// </summary>
        /// <param name="BarCode"></param>
        /// <param name="datumZeitEnd"></param>
        /// <returns></returns>
        private bool ende(string BarCode, DateTime datumZeitEnd)
        {
            bool IstRusten;
            int ReferenzBelID;
            int ReferenzBelPosID;
            int result;
            string Mitarbeiter;
            decimal Menge;
            decimal MengeGut;

            // An empty barcode shows 5118 and goes on; parseCode then returns false for it.
            if (BarCode == string.Empty)
            {
                Messages.ZeigeMeldung(5118);
            }
            if (!parseCode(BarCode, out IstRusten, out ReferenzBelID, out ReferenzBelPosID))
            {
                return false;
            }
            // An empty quantity shows 5114, and decimal.Parse of "" then fails below. That failure
            // shows 407, puts "0" in the field and returns false.
            if (txtEndeMenge.Text == "")
            {
                Messages.ZeigeMeldung(5114);
            }
            if (txtEndeMengeGut.Enabled == true && txtEndeMengeGut.Text == "")
            {
                Messages.ZeigeMeldung(5114);
            }
            // When the good-quantity field is locked and empty, it defaults to "0" so parsing
            // succeeds.
            if (txtEndeMengeGut.Enabled == false && txtEndeMengeGut.Text == "")
            {
                txtEndeMengeGut.Text = "0";
            }
            #region Algorithmus um Menge, Wird nur noch fehlerfrei
            try
            {
                // decimal.Parse uses the current culture, so the decimal separator follows the
                // device settings.
                Menge = decimal.Parse(txtEndeMenge.Text);
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                txtEndeMenge.Text = "0";
                txtEndeMenge.SelectAll();
                return false;
            }
            #endregion
            #region Algorithmus um MengeGut ,Wird nur noch fehlerfrei
            try
            {
                MengeGut = decimal.Parse(txtEndeMengeGut.Text);
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                txtEndeMengeGut.Text = "0";
                txtEndeMengeGut.SelectAll();
                return false;
            }
            #endregion
            Mitarbeiter = getMitarbeiterNummer(cboMitarbeiter.Text);

            // The order-finished checkbox, setup flag, both quantities and end time are passed to
            // PositionEnde. A result of 0 shows message 5115 and returns false.
            result = _ppsZeitErfassung.PositionEnde(ReferenzBelID, ReferenzBelPosID,
                                                  chkEndeAuftragBeendet.Checked, IstRusten, Mitarbeiter,
                                                  Menge, MengeGut, datumZeitEnd);
            if (result == 0)
            {
                Messages.ZeigeMeldung(5115, new string[]
                    {
                        ReferenzBelID.ToString(),
                        ((IstRusten == true) ? ReferenzBelPosID + "-" + Strings.String("*", 245).String : ReferenzBelPosID.ToString())
                    });
                return false;
            }
            return true;
        }

        /// <summary>
        /// Laden der Fertigungsbelegkopf mit der übergebenen Fertigungsbelegnummer  
        /// </summary>
        /// <param name="mandantID"></param>
        /// <param name="ReferenzBelID"></param>
        private void getFaBeleg(int mandantID, int ReferenzBelID)
        {
            // Status text from string resource 6 goes into the label of the current mode's panel.
            // Application.DoEvents lets it paint before the query blocks the UI thread.
            string strStatus = Strings.String("*", 6).String;
            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Begin)
            {
                lblBeginStatusText.Text = strStatus;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.Ende)
            {
                lblEndeStatusInfo.Text = strStatus;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.StillstandBegin)
            {
                lblStillstandStatusInfo.Text = strStatus;
            }
            Application.DoEvents();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            string strSQL;
            DataTable tbl = null;
            //Fertigungsbelegkopf, wenn keine Arbeitsgangnummer vorhanden ist und BelposId = 0
            strSQL = "SELECT BeliD, Matchcode " +
                    "FROM KHKPpsFaBelege WITH(READUNCOMMITTED) WHERE  BeliD = " + ReferenzBelID + " AND Mandant = " + mandantID;
            // READUNCOMMITTED reads without waiting for locks, so it can see rows that are not
            // committed yet. The header is read through GetDataTableFromPublisher.
            tbl = _dbManager.GetDataTableFromPublisher(strSQL, "KHKPpsFaBelege");
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            // A null or empty result resets _faBelID to 0, so the next plain scan counts as an
            // order number again. fillTabFaBelege is still called with that result.
            if (tbl == null)
            {
                _faBelID = 0;
            }
            if (tbl != null)
            {
                if (tbl.Rows.Count == 0)
                {
                    _faBelID = 0;
                }
            }

            fillTabFaBelege(tbl);

            // All three status labels are cleared, whatever the mode.
            lblBeginStatusText.Text = "";
            lblEndeStatusInfo.Text = "";
            lblStillstandStatusInfo.Text = "";
        }

        /// <summary>
        /// Laden im Arbeitsgang vom Fertigungionsbelegkopf mit der übergebenen Fertigungsbelegnummer  
        /// </summary>
        /// <param name="mandantID"></param>
        /// <param name="faBelId"></param>
        /// <param name="arbeitsgangNummer"></param>
        /// <param name="IstRusten"></param>
        private void getArbeitsgaeng(int mandantID, int faBelId, string arbeitsgangNummer, bool IstRusten)
        {
            // Shows the same status text and repaint as getFaBeleg before the query runs.
            string strStatus = Strings.String("*", 6).String;
            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Begin)
            {
                lblBeginStatusText.Text = strStatus;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.Ende)
            {
                lblEndeStatusInfo.Text = strStatus;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.StillstandBegin)
            {
                lblStillstandStatusInfo.Text = strStatus;
            }
            Application.DoEvents();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            string strSQL;
            DataTable tbl = null;
            //Arbeitsgang mit der zugehörigen Fertigungsbelegposition laden
            strSQL =
                    "SELECT KHKPpsArbeitsgaenge.Arbeitsgangnummer, " +
                     "KHKPpsArbeitsgaenge.USER_MDEStandardZeit, " +
                    "KHKPpsFaBelege.BelID, " +
                    "KHKPpsFaBelegePositionen.BelPosid, " +
                    "KHKPpsArbeitsgaenge.Arbeitsgangnummer AS RessourceNummer, " +
                    "COALESCE(KHKPpsFaBelegePositionen.Matchcode, KHKPpsFaBelege.Matchcode) AS Matchcode, " +
                    "KHKPpsFaBelegePositionen.Dimensionstext, " +
                    "KHKPpsFaBelegePositionen.RessourcenummerAg, " +
                    "KHKPpsFaBelegePositionen.RessourcenummerAp " +
                    "FROM KHKPpsArbeitsgaenge WITH(READUNCOMMITTED) " +
                    "INNER JOIN KHKPpsFaBelege WITH(READUNCOMMITTED) ON (KHKPpsFaBelege.BelID = " + faBelId + " AND KHKPpsFaBelege.Mandant = " + mandantID + ") " +
                    "LEFT JOIN KHKPpsFaBelegePositionen WITH(READUNCOMMITTED) ON (KHKPpsFaBelegePositionen.BelID = KHKPpsFaBelege.BelID " +
                    "AND KHKPpsFaBelegePositionen.Mandant = KHKPpsFaBelege.Mandant " +
                    "AND KHKPpsFaBelegePositionen.RessourceNummer = KHKPpsArbeitsgaenge.Arbeitsgangnummer " +
                    "AND KHKPpsFaBelegePositionen.RessourceTyp = 'AG') " +
                    "WHERE   " +
                    "KHKPpsArbeitsgaenge.Arbeitsgangnummer = " + Tools.Str2Sql(arbeitsgangNummer) + " " +
                    "AND KHKPpsArbeitsgaenge.Mandant = " + mandantID;
            // Loaded through GetDataTableFromPublisher with the table name
            // KHKPpsFaBelegePositionen.
            tbl = _dbManager.GetDataTableFromPublisher(strSQL, "KHKPpsFaBelegePositionen");
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            // Both callers in this code pass false for IstRusten. The two null arguments go to
            // fillTabFaBelegePositionen unchanged.
            fillTabFaBelegePositionen(tbl, null, null, IstRusten);

            lblBeginStatusText.Text = "";
            lblEndeStatusInfo.Text = "";
            lblStillstandStatusInfo.Text = "";
        }

        
    }
}
