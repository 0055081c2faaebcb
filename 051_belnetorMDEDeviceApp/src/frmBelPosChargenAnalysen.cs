/*
 * Lets the user enter measured values for the analysis characteristics of one batch reference of a
 * document position, then writes them back to that reference. The constructor merges the
 * reference's existing analyses with the article's analysis rows into an in-memory list. The list
 * view is cleared and rebuilt from that list, after sorting, each time it changes, so a row index
 * in the view equals an index in the list. Entering an ID and then a value runs the session's
 * position events before the value is rounded and stored, while discarding sets a value to 0. OK
 * replaces the reference's analysis list with the entries that hold a value and sets the dialog
 * result.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// The handlers and helpers all work on the in-memory entry list and find entries through the
    /// hidden MerkmalID column of the selected row.
    /// </summary>
    public class frmBelPosChargenAnalysen : Form
    {
        #region private member

        /// <summary>
        /// Batch reference whose analysis list is read in the constructor and replaced in
        /// speichern.
        /// </summary>
        private BelegPositionReferenzCh _positionrefCH;
        /// <summary>
        /// Each row is read through the columns MerkmalID, Bezeichnung, SollwertNum,
        /// ToleranzAbsolutMinNum, ToleranzAbsolutMaxNum and Nks, using direct casts to int, decimal
        /// and short, so a column of another type throws in the constructor.
        /// </summary>
        private DataTable _dtArtikelAnalysen;
        private DBManager _dbManager;
        private Session _session;

        /// <summary>
        /// Its PositionEventsFelder is filled with the entered ID and value before the session
        /// events run.
        /// </summary>
        private BelegPosition _aktuelleBelegPosition;
        private IContainer components;

        /// <summary>
        /// Value type: the List indexer returns a copy, so every change is made on a local copy and
        /// written back to the same index.
        /// </summary>
        private struct AnalyseItem
        {
            /// <summary>
            /// Count of entries at insertion time (0, 1, 2, ...), used only to order entries whose
            /// value is 0.
            /// </summary>
            public int id;
            public int MerkmalID;
            public string Bezeichnung;
            /// <summary>
            /// null means no value entered yet; 0 marks an entry that was discarded.
            /// </summary>
            public decimal? IstwertNum;
            /// <summary>
            /// Holds a boxed decimal or null and is passed on unchanged when saving.
            /// </summary>
            public Object SollwertNum;
            public Object ToleranzAbsolutMinNum;
            public Object ToleranzAbsolutMaxNum;
            /// <summary>
            /// Number of decimal places used to round an entered value; 0 when the article row has
            /// none.
            /// </summary>
            public short Nks;
        }
        /// <summary>
        /// Working copy of all entries; edits stay here until speichern writes them to the
        /// reference.
        /// </summary>
        List<AnalyseItem> _ChargenAnalysenItemList = new List<AnalyseItem>();

        #endregion

        #region Constructor
        /// <summary>
        /// The list must be filled before loadListView sorts and shows it, and scaling runs only
        /// after InitializeComponent has created the controls; the final size is the configured
        /// size with 24 added to the height.
        /// </summary>
        public frmBelPosChargenAnalysen(DBManager dbManager, Session sesion, BelegPosition belPos,
            BelegPositionReferenzCh positionrefCH, DataTable dtArtikelAnalysen)
        {
            InitializeComponent();

            _dbManager = dbManager;
            _session = sesion;
            _aktuelleBelegPosition = belPos;

            _positionrefCH = positionrefCH;
            _dtArtikelAnalysen = dtArtikelAnalysen;

            fillChargenAnalysenItemList();

            initListView();
            loadListView();

            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }


        #endregion

        #region private functions
        /// <summary>
        /// Existing analyses from the reference come first, keeping their values. Article rows
        /// follow, without a value, and a row is skipped when the reference already holds its
        /// MerkmalID.
        /// </summary>
        private void fillChargenAnalysenItemList()
        {
            // aus der Beleg Chargen Analysen Liste holen
            for (int i = 0; i < _positionrefCH.BelegPositionReferenzChAnalysenList.Count; i++)
            {
                BelegPositionReferenzChAnalysen chAnalyse = _positionrefCH.BelegPositionReferenzChAnalysenList[i];

                AnalyseItem item = new AnalyseItem();

                // Taking the count before adding makes ids run 0, 1, 2, ... across both loops.
                item.id = _ChargenAnalysenItemList.Count;

                item.MerkmalID = chAnalyse.MerkmalID;
                item.Bezeichnung = chAnalyse.Bezeichnung;
                item.IstwertNum = chAnalyse.IstwertNum;
                item.SollwertNum = chAnalyse.SollwertNum;
                item.ToleranzAbsolutMinNum = chAnalyse.ToleranzAbsolutMinNum;
                item.ToleranzAbsolutMaxNum = chAnalyse.ToleranzAbsolutMaxNum;
                item.Nks = chAnalyse.Nks;
                _ChargenAnalysenItemList.Add(item);
            }

            // aus der Artikel-Analysen-Referenz holen
            for (int i = 0; i < _dtArtikelAnalysen.Rows.Count; i++)
            {
                int merkmalID = (int)_dtArtikelAnalysen.Rows[i]["MerkmalID"];

                if (!_positionrefCH.IsBelegPositionReferenzChAnalysenMermalIdExist(merkmalID))
                {
                    AnalyseItem item = new AnalyseItem();

                    item.id = _ChargenAnalysenItemList.Count;

                    item.MerkmalID = merkmalID;
                    item.Bezeichnung = _dtArtikelAnalysen.Rows[i].IsNull("Bezeichnung") ? "" : (string)_dtArtikelAnalysen.Rows[i]["Bezeichnung"];
                    item.IstwertNum = null;
                    if (_dtArtikelAnalysen.Rows[i].IsNull("SollwertNum"))
                        item.SollwertNum = null;
                    else
                        item.SollwertNum = (decimal)_dtArtikelAnalysen.Rows[i]["SollwertNum"];

                    if (_dtArtikelAnalysen.Rows[i].IsNull("ToleranzAbsolutMinNum"))
                        item.ToleranzAbsolutMinNum = null;
                    else
                        item.ToleranzAbsolutMinNum = (decimal)_dtArtikelAnalysen.Rows[i]["ToleranzAbsolutMinNum"];

                    if (_dtArtikelAnalysen.Rows[i].IsNull("ToleranzAbsolutMaxNum"))
                        item.ToleranzAbsolutMaxNum = null;
                    else
                        item.ToleranzAbsolutMaxNum = (decimal)_dtArtikelAnalysen.Rows[i]["ToleranzAbsolutMaxNum"];

                    item.Nks = _dtArtikelAnalysen.Rows[i].IsNull("Nks") ? (short)0 : (short)_dtArtikelAnalysen.Rows[i]["Nks"];
                    _ChargenAnalysenItemList.Add(item);
                }
            }
        }
        /// <summary>
        /// Two passes of full nested loops that swap entries in place. The first pass swaps
        /// whenever the entry at meIn holds 0 and the one at meOut holds anything else, null
        /// included, since the lifted comparison null == 0 is false. Example: [A=0, B=5, C=null]
        /// becomes [C, B, A], which moves the discarded A to the end.
        /// </summary>
        private void sortChargenAnalysenItemList()
        {
            // sorting by IstwertNum 
            for (int meIn = _ChargenAnalysenItemList.Count - 1; meIn >= 0; meIn--)
            {
                for (int meOut = _ChargenAnalysenItemList.Count - 1; meOut >= 0; meOut--)
                {
                    if (_ChargenAnalysenItemList[meIn].IstwertNum == 0 && _ChargenAnalysenItemList[meOut].IstwertNum != 0)
                    {
                        AnalyseItem tempItem = _ChargenAnalysenItemList[meIn];
                        AnalyseItem tempItem1 = _ChargenAnalysenItemList[meOut];
                        _ChargenAnalysenItemList[meIn] = tempItem1;
                        _ChargenAnalysenItemList[meOut] = tempItem;
                    }
                }
            }
            // sorting by Item-id
            for (int meIn = _ChargenAnalysenItemList.Count - 1; meIn >= 0; meIn--)
            {
                for (int meOut = _ChargenAnalysenItemList.Count - 1; meOut >= 0; meOut--)
                {
                    // Only pairs that both hold 0 are swapped here, when meIn has the larger id;
                    // for two such entries, with ids 2 and 1 at positions 0 and 1, one swap leaves
                    // them in id order 1, 2.
                    if (_ChargenAnalysenItemList[meIn].IstwertNum == 0 && _ChargenAnalysenItemList[meOut].IstwertNum == 0 &&
                        _ChargenAnalysenItemList[meIn].id > _ChargenAnalysenItemList[meOut].id)
                    {
                        AnalyseItem tempItem = _ChargenAnalysenItemList[meIn];
                        AnalyseItem tempItem1 = _ChargenAnalysenItemList[meOut];
                        _ChargenAnalysenItemList[meIn] = tempItem1;
                        _ChargenAnalysenItemList[meOut] = tempItem;
                    }
                }
            }
        }

        /// <summary>
        /// Column 0 holds the MerkmalID with width 0, so it is hidden but still readable as the
        /// item's Text, which the selection and discard handlers parse.
        /// </summary>
        private void initListView()
        {
            lstView.View = View.Details;
            lstView.CheckBoxes = false;
            lstView.FullRowSelect = true; // als Zeilenbasis


            // Spalte Merkmal-ID
            ColumnHeader column = new ColumnHeader();
            column.Text = "MerkmalID"; // ID
            column.TextAlign = HorizontalAlignment.Left;
            column.Width = 0; // unsichtbare Spalte
            lstView.Columns.Add(column);

            // Spalte Bezeichnung
            ColumnHeader column1 = new ColumnHeader();
            column1.Text = Strings.String("*", 195).String;
            column1.TextAlign = HorizontalAlignment.Left;
            column1.Width = 150; // Text-Länge
            lstView.Columns.Add(column1);

            // Spalte Ist-Wert
            ColumnHeader column5 = new ColumnHeader();
            column5.Text = "Wert";
            column5.TextAlign = HorizontalAlignment.Left;
            column5.Width = 80; // Text-Länge
            lstView.Columns.Add(column5);
        }
        /// <summary>
        /// Row i shows list entry i after the sort, which enableVerwerfenKnopf relies on when it
        /// indexes the list with the view's index.
        /// </summary>
        private void loadListView()
        {
            lstView.Items.Clear();

            sortChargenAnalysenItemList();

            //Artikel-Analysen in liste laden
            for (int i = 0; i < _ChargenAnalysenItemList.Count; i++)
            {
                ListViewItem lstItem = new ListViewItem();
                lstItem.Text = _ChargenAnalysenItemList[i].MerkmalID.ToString();
                lstItem.SubItems.Add(_ChargenAnalysenItemList[i].Bezeichnung);
                // A null value shows an empty cell; a discarded entry shows 0.
                if (!_ChargenAnalysenItemList[i].IstwertNum.HasValue)
                    lstItem.SubItems.Add(string.Empty);
                else
                    lstItem.SubItems.Add(_ChargenAnalysenItemList[i].IstwertNum.ToString());
                lstView.Items.Add(lstItem);
            }
        }

        /// <summary>
        /// Leaves the button unchanged when the hidden ID cell cannot be parsed. Otherwise the
        /// button is enabled for any value other than 0, including no value at all, because null !=
        /// 0 is true.
        /// </summary>
        private void enableVerwerfenKnopf(int ItemIndex)
        {
            bool success = true;

            try
            {
                int.Parse(lstView.Items[ItemIndex].Text);
            }
            catch
            {
                success = false;
            }

            if (!success)
                return;

            if (_ChargenAnalysenItemList[ItemIndex].IstwertNum != 0)
            {
                btnVerwerfen.Enabled = true;
            }
            else
            {
                btnVerwerfen.Enabled = false;
            }
        }
        /// <summary>
        /// Finds the first entry with the MerkmalID of the given row, sets its value to 0 and
        /// rebuilds the view, which re-sorts the list; the text boxes are cleared even when no
        /// entry matched.
        /// </summary>
        private void verwerfen(int ItemIndex)
        {
            int merkmalID = 0;
            bool success = true;
            try
            {
                merkmalID = int.Parse(lstView.Items[ItemIndex].Text);
            }
            catch
            {
                success = false;
            }

            if (!success)
                return;

            bool flagMerkmalIdFound = false;

            for (int i = 0; i < _ChargenAnalysenItemList.Count; i++)
            {
                if (_ChargenAnalysenItemList[i].MerkmalID == merkmalID)
                {
                    AnalyseItem tempItem = _ChargenAnalysenItemList[i];
                    tempItem.IstwertNum = 0;
                    _ChargenAnalysenItemList[i] = tempItem;

                    flagMerkmalIdFound = true;
                    break;
                }
            }

            if (flagMerkmalIdFound)
                loadListView();

            resetTextBoxes();
        }
        /// <summary>
        /// Empties the reference's analysis list and rebuilds it from every entry that has a value,
        /// 0 included, so discarded entries are kept with 0. Entries without a value are dropped,
        /// even ones that came from the reference. Setting DialogResult to OK closes the form when
        /// it was shown with ShowDialog.
        /// </summary>
        private void speichern()
        {
            _positionrefCH.BelegPositionReferenzChAnalysenList.Clear();

            for (int i = 0; i < _ChargenAnalysenItemList.Count; i++)
            {
                AnalyseItem item = _ChargenAnalysenItemList[i];
                if (item.IstwertNum.HasValue)
                {
                    // neue Referenz-Analysen Liste erstellen
                    _positionrefCH.NewBelPosRefChAnalysen(item.MerkmalID, item.Bezeichnung, item.SollwertNum,
                        item.ToleranzAbsolutMinNum, item.ToleranzAbsolutMaxNum, item.Nks, item.IstwertNum.Value);
                }

            }
            this.DialogResult = DialogResult.OK;
        }
        /// <summary>
        /// Does nothing when the ID box is empty. Any exception, from the parse or from the
        /// overload, such as a rounding error, shows message 407.
        /// </summary>
        private void setIstWert(decimal istWert)
        {
            if (txtMerkmalID.Text != string.Empty)
            {
                int merkmalID = 0;
                try
                {
                    merkmalID = System.Int32.Parse(txtMerkmalID.Text);

                    setIstWert(merkmalID, istWert);
                }
                catch
                {
                    Messages.ZeigeMeldung(407);
                }
            }
        }
        /// <summary>
        /// Rounds to Nks places before storing, and Decimal.Round rounds halves to even: with Nks
        /// 2, 2.345 becomes 2.34 and 2.355 becomes 2.36. An ID not in the list changes nothing, and
        /// an Nks outside 0 to 28 throws.
        /// </summary>
        private void setIstWert(int merkmalID, decimal istWert)
        {
            for (int i = 0; i < _ChargenAnalysenItemList.Count; i++)
            {
                if (_ChargenAnalysenItemList[i].MerkmalID == merkmalID)
                {
                    AnalyseItem item = _ChargenAnalysenItemList[i];

                    item.IstwertNum = Decimal.Round(istWert, item.Nks);

                    _ChargenAnalysenItemList[i] = item;
                    break;
                }
            }
        }

        //Textboxen zurücksetzen
        private void resetTextBoxes()
        {
            txtMerkmalID.Text = "";
            txtIstWert.Text = "";
            // Focus returns to the ID box, so the next entry starts there.
            txtMerkmalID.Focus();
        }

        /// <summary>
        /// Returns true, letting the value through, when offline or when the session, its current
        /// document or its event handler is missing. Only otherwise does the result come from the
        /// session's events for the given event name.
        /// </summary>
        private bool executeEvents(BelegPosition pos, string controlEvent, System.Data.SqlClient.SqlParameter externParameter)
        {
            if (!_dbManager.Konfiguration.Settings.Online)
                return true;

            if (_session == null)
                return true;

            if (_session.aktuellerBeleg == null)
                return true;

            if (_session.SessionEvents == null)
                return true;

            bool success = _session.SessionEvents.ExecuteEvents(pos, controlEvent, externParameter);

            return success;
        }
        #endregion

        #region events
        /// <summary>
        /// Acts only when exactly one row is selected: it updates the discard button, copies the
        /// row's MerkmalID into the ID box and moves focus to the value box. A row whose hidden ID
        /// is not a number is ignored.
        /// </summary>
        private void lstView_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstView.SelectedIndices.Count > 1 || lstView.SelectedIndices.Count == 0)
                return;

            int selectedIndex = lstView.SelectedIndices[0];

            enableVerwerfenKnopf(selectedIndex);

            try
            {
                int merkmalID = int.Parse(lstView.Items[selectedIndex].Text);
                txtMerkmalID.Text = merkmalID.ToString();
                txtIstWert.Focus();
            }
            catch
            {
            }
        }
        private void btnVerwerfen_Click(object sender, EventArgs e)
        {
            if (lstView.SelectedIndices.Count > 1 || lstView.SelectedIndices.Count == 0)
                return;

            int selectedIndex = lstView.SelectedIndices[0];

            verwerfen(selectedIndex);
        }
        private void btnOk_Click(object sender, EventArgs e)
        {
            speichern();
        }
        /// <summary>
        /// Moving focus out of the ID box raises txtMerkmalID_Validating, which can cancel the
        /// move.
        /// </summary>
        private void txtMerkmalID_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != '\r')
                return;

            if (txtMerkmalID.Text != string.Empty)
                txtIstWert.Focus();
        }
        /// <summary>
        /// Cancelling keeps focus in the now cleared ID box. An ID that is not a number shows
        /// message 407, and a number not in the list shows message 5290 with that ID.
        /// </summary>
        private void txtMerkmalID_Validating(object sender, CancelEventArgs e)
        {
            if (txtMerkmalID.Text == null)
                return;

            if (txtMerkmalID.Text == string.Empty)
                return;

            try
            {
                string merkmalID = txtMerkmalID.Text;
                int inputMerkmalID = System.Int32.Parse(merkmalID);

                bool flagMerkmalIdFound = false;

                for (int i = 0; i < _ChargenAnalysenItemList.Count; i++)
                {
                    if (_ChargenAnalysenItemList[i].MerkmalID == inputMerkmalID)
                    {
                        flagMerkmalIdFound = true;
                        break;
                    }
                }

                if (!flagMerkmalIdFound)
                {
                    Messages.ZeigeMeldung(5290, inputMerkmalID.ToString());
                    txtMerkmalID.Text = string.Empty;
                    e.Cancel = true;
                }
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                txtMerkmalID.Text = string.Empty;

                e.Cancel = true;
            }
        }
        /// <summary>
        /// On Enter both boxes must parse, or message 407 is shown and only the value box is
        /// cleared. The ID and value go into PositionEventsFelder so the session events can check
        /// them under the name txtIstWert_Validating; on failure the fields are replaced by a new
        /// empty instance and both boxes are cleared without storing anything.
        /// </summary>
        private void txtIstWert_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != '\r')
                return;

            try
            {
                // alle Textboxen sind richtig gefüllt
                String istWertString = txtIstWert.Text;
                int merkmalID = Convert.ToInt32(txtMerkmalID.Text.Trim());
                // The separator is adjusted by Tools.ChangeDecimalSeparator before
                // Convert.ToDecimal parses the text with the current culture.
                Decimal istWert = Convert.ToDecimal(Tools.ChangeDecimalSeparator(istWertString));

                _aktuelleBelegPosition.PositionEventsFelder = new Structurs.PositionEventsFelder();
                _aktuelleBelegPosition.PositionEventsFelder.MerkmalID = merkmalID;
                _aktuelleBelegPosition.PositionEventsFelder.IstWert = istWert;

                bool success = executeEvents(_aktuelleBelegPosition, "txtIstWert_Validating", null);
                if (!success)
                {
                    _aktuelleBelegPosition.PositionEventsFelder = new belnetor.MDE.Device.App.Structurs.PositionEventsFelder();

                    resetTextBoxes();

                    return;
                }

                // Istwert setzen
                setIstWert(istWert);

                // Liste neu laden
                loadListView();

                resetTextBoxes();
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                txtIstWert.Text = string.Empty;
            }
        }

        /// <summary>
        /// Saves the location in the shared configuration, which the Activated handler reads back;
        /// on Win32NT this form is also recorded as FormParent.
        /// </summary>
        private void frmBelPosChargenAnalysen_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                Konfigurator.FormParent = this;
        }
        /// <summary>
        /// On Win32NT, hides the form recorded as FormParent only when its Name differs from this
        /// form's Name.
        /// </summary>
        private void frmBelPosChargenAnalysen_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
                    Konfigurator.FormParent.Visible = false;
            }
        }
        /// <summary>
        /// On Win32NT each resize is reset to the configured FormSize; on other platforms the new
        /// size is kept.
        /// </summary>
        private void frmBelPosChargenAnalysen_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;

            this.Size = Konfigurator.FormSize; ;
        }
        #endregion

        /// <summary>
        /// components is disposed only when disposing is true; base.Dispose runs in both cases.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }
        /// <summary>
        /// Creates and places the controls and wires every event handler above; btnVerwerfen starts
        /// disabled until a row selection enables it.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmBelPosChargenAnalysen));
            this.btnVerwerfen = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.lstView = new System.Windows.Forms.ListView();
            this.txtIstWert = new System.Windows.Forms.TextBox();
            this.txtMerkmalID = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // btnVerwerfen
            // 
            this.btnVerwerfen.BackColor = System.Drawing.Color.LightGray;
            this.btnVerwerfen.Enabled = false;
            this.btnVerwerfen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnVerwerfen.Location = new System.Drawing.Point(125, 247);
            this.btnVerwerfen.Name = "btnVerwerfen";
            this.btnVerwerfen.Size = new System.Drawing.Size(110, 30);
            this.btnVerwerfen.TabIndex = 17;
            this.btnVerwerfen.Text = "Verwerfen";
            this.btnVerwerfen.Click += new System.EventHandler(this.btnVerwerfen_Click);
            // 
            // btnOk
            // 
            this.btnOk.BackColor = System.Drawing.Color.LightGray;
            this.btnOk.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnOk.Location = new System.Drawing.Point(3, 247);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(110, 30);
            this.btnOk.TabIndex = 16;
            this.btnOk.Text = "OK";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(3, 27);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(232, 215);
            this.lstView.TabIndex = 6;
            this.lstView.View = System.Windows.Forms.View.Details;
            this.lstView.SelectedIndexChanged += new System.EventHandler(this.lstView_SelectedIndexChanged);
            // 
            // txtIstWert
            // 
            this.txtIstWert.Location = new System.Drawing.Point(125, 3);
            this.txtIstWert.Name = "txtIstWert";
            this.txtIstWert.Size = new System.Drawing.Size(110, 21);
            this.txtIstWert.TabIndex = 1;
            this.txtIstWert.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtIstWert_KeyPress);
            // 
            // txtMerkmalID
            // 
            this.txtMerkmalID.AcceptsReturn = true;
            this.txtMerkmalID.AcceptsTab = true;
            this.txtMerkmalID.Location = new System.Drawing.Point(3, 3);
            this.txtMerkmalID.Name = "txtMerkmalID";
            this.txtMerkmalID.Size = new System.Drawing.Size(110, 21);
            this.txtMerkmalID.TabIndex = 0;
            this.txtMerkmalID.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtMerkmalID_KeyPress);
            this.txtMerkmalID.Validating += new System.ComponentModel.CancelEventHandler(this.txtMerkmalID_Validating);
            // 
            // frmBelPosChargenAnalysen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Controls.Add(this.btnVerwerfen);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.txtMerkmalID);
            this.Controls.Add(this.lstView);
            this.Controls.Add(this.txtIstWert);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmBelPosChargenAnalysen";
            this.Text = "Chargen Analysen";
            this.Deactivate += new System.EventHandler(this.frmBelPosChargenAnalysen_Deactivate);
            this.Activated += new System.EventHandler(this.frmBelPosChargenAnalysen_Activated);
            this.Resize += new System.EventHandler(this.frmBelPosChargenAnalysen_Resize);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.TextBox txtIstWert;
        /// <summary>
        /// Public, unlike the other controls, so code outside the form can reach it.
        /// </summary>
        public System.Windows.Forms.ListView lstView;
        private System.Windows.Forms.TextBox txtMerkmalID;

        private System.Windows.Forms.Button btnOk;
        /// <summary>
        /// enableVerwerfenKnopf enables or disables it from the selected entry's value.
        /// </summary>
        private System.Windows.Forms.Button btnVerwerfen;
    }
}
