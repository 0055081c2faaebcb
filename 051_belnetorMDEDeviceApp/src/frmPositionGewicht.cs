/*
 * Collects colli weights for one document position. Each Enter in the scan field turns the
 * keystrokes buffered in _barCode into a weight, adds it as a row to lstView, and empties the
 * buffer. A barcode can also arrive through the constructor, and collis already stored on the
 * position are loaded into the list when the form opens. lstView is the only store of scanned
 * weights: InitPositionenInfo recomputes the totals from its row texts after every change, and
 * AddCollis4Position writes the rows back onto the position when OK is pressed. Server event
 * scripts can veto a scan, and a user-entered colli count can be stored on the position in place
 * of the row count.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Drawing;
using System.Text;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// frmPositionGewicht: Ausgang -> Auftrag -> [F10]Neue Position
    /// </summary>
    public partial class frmPositionGewicht : Form
    {
        /// <summary>
        /// Sum of all parseable weights in lstView. InitPositionenInfo sets it, and
        /// AddCollis4Position uses it as the amount when it has to create the first pallet
        /// reference.
        /// </summary>
        public decimal Gesamtgewicht;
        /// <summary>
        /// Number of rows in lstView, set by InitPositionenInfo and compared with the typed colli
        /// count in colliAnzahlPruefen.
        /// </summary>
        public int PositionenAnzahl;
        private BarCodeParser _barcodeParser;
        private Tools _tools;
        private const string _constColumn0Caption = "Gewicht";
        private const int _constColumn0width = 160;
        /// <summary>
        /// Keystroke buffer. txtScanFeld_KeyPress appends to it and ParseBarCode empties it on
        /// every path, so the buffer, not the text box contents, is what gets parsed.
        /// </summary>
        private StringBuilder _barCode;
        private BelegPosition _belPos;
        private Belegart _belegart;
        private Session _session;

        /// <summary>
        /// The order matters: the list columns must exist before a passed-in barcode is parsed.
        /// That weight is added before the stored collis are loaded, so it is numbered 1. Because
        /// ParseBarCode clears _barCode, which then refers to the caller's builder, the caller's
        /// StringBuilder is also emptied.
        /// </summary>
        public frmPositionGewicht(Session session, Belegart belegart, BelegPosition belpos, Tools Tools, StringBuilder BarCode)
        {
            InitializeComponent();
            initPictureButtons();
            this.Size = new System.Drawing.Size(240, 320);
            this.Location = Konfigurator.FormLocation;
            _session = session;
            _belPos = belpos;
            _barCode = new StringBuilder();
            _tools = Tools;
            _barcodeParser = new BarCodeParser(_tools);
            _belegart = belegart;

            InitListView();
            InitPositionenInfo();
            txtScanFeld.Focus();
            txtScanFeld.SelectAll();

            // Wenn im FormFrmAuftragspositon Barcode enter gedrückt wurde -> dann Gewicht verarbeiten!
            if (BarCode != null && BarCode.Length > 0)
            {
                _barCode = BarCode;
                ParseBarCode();
            }

            // Stored collis of the main position and of each sub-position are shown only when
            // SaveZulassig is set on them.
            if (belpos.SaveZulassig)
            {
                LadenCllisPositionInListView(belpos);
            }

            foreach (BelegPosition pos in belpos.BelPosSubPosListe)
            {
                if (pos.SaveZulassig)
                {
                    LadenCllisPositionInListView(pos);
                }
            }

            // Run again so the totals include the collis loaded above, not only the pre-scanned
            // weight.
            InitPositionenInfo();

            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
            txtScanFeld.Focus();
            txtScanFeld.SelectAll();

            // InitPositionenInfo leaves the field alone when a differing count is allowed, so the
            // stored user count is shown here instead of the row count.
            if (_belPos.IstAbweichendeColliAnzahlZulassig)
            {
                txtColliAnzahl.Text = _belPos.USER_ColliAnzahl.ToString();
            }
        }

        /// <summary>
        /// Führt das Event "Event_Script_frmPositionGewicht" und "Event_Script_frmAuftragsposition" aus
        /// </summary>
        /// <param name="pos">Position</param>
        /// <param name="controlEvent">Event</param>
        /// <param name="externParameter">Übergabewert</param>
        private bool executeEvents(BelegPosition pos, string controlEvent, SqlParameter externParameter)
        {
            // Each guard returns true, so offline, without a current document or without session
            // events, a scan is accepted without running any script.
            if (_session == null) return true;
            if (!_session.DbManager.Konfiguration.Settings.Online) return true;
            if (_session.aktuellerBeleg == null) return true;
            if (_session.SessionEvents == null) return true;

            // A false result makes ParseBarCode discard the scanned weight.
            bool res = _session.SessionEvents.ExecuteEvents(pos, controlEvent, externParameter);

            return res;
        }

        #region Graphic Functions

        /// <summary>
        /// Released and pressed image per picture button, filled once by initPictureButtons and
        /// read by clickImage on mouse down and up.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        void initPictureButtons()
        {
            // A working area wider than 300 pixels selects the VGA image set; otherwise the QVGA
            // set is used.
            if (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width > 300)
                initVGAPictureButtons();
            else
                initQVGAPictureButtons();
            foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
            {
                kvp.Key.Image = kvp.Value;
            }

            // On Win32NT the images are stretched unless the box's Tag is "1". The designer sets
            // all three Tags to "", so all three are stretched.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
                {
                    if (kvp.Key.Tag == null || kvp.Key.Tag.ToString() != "1")
                        kvp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        void initQVGAPictureButtons()
        {
            _upImages.Add(this.imgOK, Properties.QVGAResources.ok);
            _downImages.Add(this.imgOK, Properties.QVGAResources.ok_f);

            _upImages.Add(this.imgAbbrechen, Properties.QVGAResources.abbrechen);
            _downImages.Add(this.imgAbbrechen, Properties.QVGAResources.abbrechen_f);

            _upImages.Add(this.imgLoeschen, Properties.QVGAResources.papierkorb);
            _downImages.Add(this.imgLoeschen, Properties.QVGAResources.papierkorb_f);
        }

        void initVGAPictureButtons()
        {
            _upImages.Add(this.imgOK, Properties.VGAResources.ok);
            _downImages.Add(this.imgOK, Properties.VGAResources.ok_f);

            _upImages.Add(this.imgAbbrechen, Properties.VGAResources.abbrechen);
            _downImages.Add(this.imgAbbrechen, Properties.VGAResources.abbrechen_f);

            _upImages.Add(this.imgLoeschen, Properties.VGAResources.papierkorb);
            _downImages.Add(this.imgLoeschen, Properties.VGAResources.papierkorb_f);
        }

        /// <summary>
        /// sender must be one of the three registered picture boxes, because the lookup uses the
        /// dictionary indexer.
        /// </summary>
        void clickImage(Object sender, bool down)
        {
            Image img = null;
            if (down)
                img = _downImages[sender as PictureBox];
            else
                img = _upImages[sender as PictureBox];
            if (img != null)
            {
                ((PictureBox)sender).Image = img;
            }
        }

        #endregion

        /// <summary>
        /// Caption Setzen
        /// </summary>
        private void CaptionsInit()
        {
            this.Text           = Strings.String(this.GetType().Name, 138).String;
            this.lblScan.Text   = Strings.String(this.GetType().Name, 139).String;
            this.lblPositionenAnzahlInfo.Text = Strings.String(this.GetType().Name, 140).String;
            this.lblGesamtGewichtInfo.Text = Strings.String(this.GetType().Name, 141).String;
        }

        /// <summary>
        /// Walks reference, then pallet, then colli, and adds each colli Menge as a row. Since
        /// AddItem4lstView inserts at the top, the last colli visited ends up first in the list.
        /// </summary>
        private void LadenCllisPositionInListView(BelegPosition belPos)
        {
            for (int i = 0; i < belPos.BelPosReferenzListe.Count; i++)
            {
                for (int p = 0; p < belPos.BelPosReferenzListe[i].BelPosReferenzPalettenList.Count; p++)
                {
                    for (int k = 0; k < belPos.BelPosReferenzListe[i].BelPosReferenzPalettenList[p].PalettenReferenzCollisList.Count; k++)
                    {
                        AddItem4lstView(belPos.BelPosReferenzListe[i].BelPosReferenzPalettenList[p].PalettenReferenzCollisList[k].Menge);
                    }
                }
            }
        }

        private void ParseBarCode()
        {
            decimal gewicht = 0;

            BarCode.Parse(_barCode);
            AiSchemaDetails eanDetails = BarCode.GetEan("28");
            // The previous scan's weight is cleared first, so a rejected or unparseable scan
            // leaves ColliGewicht at 0.
            _belPos.ColliGewicht = 0;

            if (eanDetails != null)
            {
                try
                {
                    string gewichtString = eanDetails.Inhalt;
                    // Only 11-character AI 28 content is used. Characters 5 to 9 are the weight,
                    // and the decimal separator goes after the first two of them. With a comma
                    // culture, "00000012345" gives "01234", then "01,234", which parses as 1.234.
                    if (gewichtString != string.Empty && gewichtString.Length == 11)
                    {
                        string decsep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator;

                        gewichtString = gewichtString.Substring(5, 5);
                        gewichtString = gewichtString.Insert(2, decsep);
                        gewicht = decimal.Parse(gewichtString);
                    }
                }
                catch { }
            }
            else
            {
                // Inputs shorter than 10 characters are handed to the parser and then cleared
                // without adding any weight.
                if (_barCode.Length < 10)
                {
                    _barcodeParser.ParseBarCode(_barCode);
                    txtScanFeld.Text = "";
                    txtScanFeld.Focus();
                    _barCode.Remove(0, _barCode.Length);
                    InitPositionenInfo();
                    return;
                }
                // The first two characters must be an AI identifier; the weight then comes from
                // the parser's Nettogewicht.
                if (_barcodeParser.IsAIIdentifikator(_barCode.ToString(0, 2)))
                {
                    _barcodeParser.ParseBarCode(_barCode);
                    if (_barcodeParser.Nettogewicht != string.Empty)
                    {
                        try
                        {
                            gewicht = decimal.Parse(_barcodeParser.Nettogewicht);
                        }
                        catch { }
                    }
                }
            }
            // Only positive weights reach the event and the list; a zero or negative weight is
            // dropped without a message.
            if (gewicht > 0)
            {
                // Event_Script_frmPositionGewicht Event Server Base Script
                if (_barCode != null && _barCode.Length > 0)
                {
                    SqlParameter parm = new SqlParameter("@Input", System.Data.SqlDbType.VarChar);
                    parm.Value = _barCode.ToString();
                    // ColliGewicht is set before the event runs so the script can read the weight;
                    // a veto leaves it set.
                    _belPos.ColliGewicht = gewicht;
                    bool res = executeEvents(_belPos, "frmPositionGewicht.ParseBarCode", parm);
                    if (!res)
                    {
                        txtScanFeld.Text = "";
                        txtScanFeld.Focus();
                        _barCode.Remove(0, _barCode.Length);
                        InitPositionenInfo();
                        return;
                    }
                }

                AddItem4lstView(gewicht);
            }
            txtScanFeld.Text = "";
            txtScanFeld.Focus();
            _barCode.Remove(0, _barCode.Length);
            InitPositionenInfo();
        }

        /// <summary>
        /// The number is count + 1 and the row goes in at index 0, so the newest row is on top and
        /// has the highest number. With three rows the numbers read 3, 2, 1 from top to bottom.
        /// DoEvents repaints the list between rapid scans.
        /// </summary>
        private void AddItem4lstView(decimal gewicht)
        {
            int nr = lstView.Items.Count + 1;
            System.Windows.Forms.ListViewItem item = new System.Windows.Forms.ListViewItem();
            item.Text = nr.ToString();
            item.SubItems.Add(gewicht.ToString());
            lstView.Items.Insert(0, item);
            lstView.Refresh();
            Application.DoEvents();
        }

        /// <summary>
        /// Only the first reference and its first pallet are written. If an Artikel position has no
        /// pallet, one is created holding Gesamtgewicht; any other type without a pallet returns
        /// without writing anything.
        /// </summary>
        private void AddCollis4Position()
        {
            if (_belPos.BelPosReferenzListe.Count == 0)
            {
                return;
            }

            BelegPositionReferenz refPos = (BelegPositionReferenz)_belPos.BelPosReferenzListe[0];

            if (_belPos.Typ == Enumerations.PositionTyp.Artikel && refPos.BelPosReferenzPalettenList.Count == 0)
            {
                refPos.AddPaletteRefPos(0, 0, 0, 0, Gesamtgewicht, Gesamtgewicht, 0, true);
            }
            else if (_belPos.Typ == Enumerations.PositionTyp.Ausgang && refPos.BelPosReferenzPalettenList.Count == 0)
            {
                return;
            }
            else if (refPos.BelPosReferenzPalettenList.Count == 0)
            {
                return;
            }

            BelegPositionReferenzPal refPalPos = (BelegPositionReferenzPal)refPos.BelPosReferenzPalettenList[0];
            // The pallet's colli list is rebuilt from scratch, so deleted rows disappear and no
            // row is added twice.
            refPalPos.PalettenReferenzCollisList.Clear();

            decimal menge = 0;
            foreach (System.Windows.Forms.ListViewItem item in lstView.Items)
            {
                try
                {
                    // Rows are parsed in list order, newest first; a row that fails to parse is
                    // skipped.
                    menge = decimal.Parse(item.SubItems[1].Text);
                    refPalPos.NewPalettePosRefColli(0, 0, menge, string.Empty);
                }
                catch { }
            }

        }

        private void InitListView()
        {
            this.lstView.View = System.Windows.Forms.View.Details;
            this.lstView.CheckBoxes = false;
            this.lstView.FullRowSelect = true;
            this.lstView.Columns.Add("Nr", 40, System.Windows.Forms.HorizontalAlignment.Left);
            this.lstView.Columns.Add(_constColumn0Caption, Tools.ScaleWidth(this, _constColumn0width), System.Windows.Forms.HorizontalAlignment.Left);
        }

        /// <summary>
        /// Totals are recomputed from the row texts with the current culture, the same culture
        /// AddItem4lstView used to format them. Unparseable rows add nothing to the weight but
        /// still count as colli.
        /// </summary>
        private void InitPositionenInfo()
        {
            decimal Gewicht = 0;
            this.PositionenAnzahl = this.lstView.Items.Count;

            foreach (System.Windows.Forms.ListViewItem lvItem in this.lstView.Items)
            {
                try
                {
                    Gewicht += decimal.Parse(lvItem.SubItems[1].Text);
                }
                catch { }
            }
            this.lblGesamtGewicht.Text = Gewicht.ToString();
            // The colli field follows the row count only while a differing count is not allowed.
            if (!_belPos.IstAbweichendeColliAnzahlZulassig)
            {
                this.txtColliAnzahl.Text = PositionenAnzahl.ToString();
            }
            this.Gesamtgewicht = Gewicht;
            return;
        }

        /// <summary>
        /// Text that is not an integer shows message 407 and returns false. A valid count that
        /// differs from the row count is stored on the position only when a differing count is
        /// allowed.
        /// </summary>
        private bool colliAnzahlPruefen()
        {
            bool res = true;
            int anzahl = 0;
            try
            {
                string anzahlText = this.txtColliAnzahl.Text.Trim();
                anzahl = int.Parse(anzahlText);
            }
            catch (Exception)
            {
                Messages.ZeigeMeldung(407);
                res = false;
            }

            if (res && PositionenAnzahl != anzahl && _belPos.IstAbweichendeColliAnzahlZulassig)
            {
                _belPos.USER_ColliAnzahl = anzahl;

                // Irgendwo muss der Wert hoch gefahren werden, 
                // weil FormAuftragspostion.doResumPositionProtokoll das nicht macht!
                _belPos.UserFeldes.SetValue("USER_ColliAnzahl", anzahl);
            }

            return res;
        }

        /// <summary>
        /// Removes exactly one selected row. Unlike imgLoeschen_Click, it neither checks the colli
        /// count nor renumbers the rows.
        /// </summary>
        private void btnLoeschen_Click(object sender, EventArgs e)
        {
            if ((lstView.SelectedIndices.Count > 1) || (lstView.SelectedIndices.Count == 0))
            {
                return;
            }
            int index = lstView.SelectedIndices[0];

            lstView.Items.RemoveAt(index);
            InitPositionenInfo();
        }

        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Unlike imgOK_Click, it does not check the colli count or the MitColli rule before
        /// writing the collis.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            AddCollis4Position();
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void txtScanFeld_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Every character except Enter (13), backspace included, is appended to the buffer;
            // Enter starts parsing without adding a character.
            if (e.KeyChar != (char)13)
            {
                _barCode.Append(e.KeyChar);
            }

            if (e.KeyChar == (char)13)
            {
                ParseBarCode();
            }
        }

        private void frmPositionGewicht_Deactivate(object sender, EventArgs e)
        {
            // The position is shared through Konfigurator, so the next form that is activated
            // opens at the same place.
            Konfigurator.FormLocation = this.Location;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void frmPositionGewicht_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            // On Win32NT the previously remembered form is hidden, unless it is this form, so only
            // one form is visible at a time.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
            {
                Konfigurator.FormParent.Visible = false;
            }
        }

        private void frmPositionGewicht_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;

            // On Win32NT any resize is undone by restoring the configured form size.
            this.Size = Konfigurator.FormSize;
        }

        private void imgLoeschen_Click(object sender, EventArgs e)
        {
            // An invalid colli count blocks the delete and resets the field to the row count.
            if (!colliAnzahlPruefen())
            {
                txtColliAnzahl.Text = PositionenAnzahl.ToString();
                txtColliAnzahl.SelectAll();
                txtColliAnzahl.Focus();
                return;
            }

            if ((lstView.SelectedIndices.Count > 1) || (lstView.SelectedIndices.Count == 0))
            {
                return;
            }
            int index = lstView.SelectedIndices[0];

            lstView.Items.RemoveAt(index);
            reindexCollisInListView();
            InitPositionenInfo();
        }

        /// <summary>
        /// After a delete, the top row is numbered with the row count and the numbers fall to 1 at
        /// the bottom. After one of four rows is removed, the rows read 3, 2, 1.
        /// </summary>
        void reindexCollisInListView()
        {
            int i = lstView.Items.Count;
            for (int z = 0; z < lstView.Items.Count; z++)
            {
                System.Windows.Forms.ListViewItem li = lstView.Items[z];
                li.Text = (i--).ToString();
            }
            lstView.Refresh();
        }

        private void imgLoeschen_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgLoeschen_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void imgOK_Click(object sender, EventArgs e)
        {
            if (!colliAnzahlPruefen())
            {
                txtColliAnzahl.Text = PositionenAnzahl.ToString();
                txtColliAnzahl.SelectAll();
                txtColliAnzahl.Focus();
                return;
            }

            // When MitColli is 2, at least one scanned row is required before OK; otherwise
            // message 5321 is shown and the form stays open.
            if (_belegart.MitColli == 2 && lstView.Items.Count == 0)
            {
                Messages.ZeigeMeldung(5321);
                return;
            }

            AddCollis4Position();
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        /// <summary>
        /// Set while the GotFocus prompt runs, because the message box and the Focus calls can
        /// raise GotFocus again; the flag keeps the prompt from appearing twice.
        /// </summary>
        private bool _txtColliAnzahl_inBearbeitung = false;

        private void txtColliAnzahl_GotFocus(object sender, EventArgs e)
        {
            txtColliAnzahl.SelectAll();
            txtColliAnzahl.Focus();

            if (_txtColliAnzahl_inBearbeitung) return;

            _txtColliAnzahl_inBearbeitung = true;

            // Once a differing count is allowed, the field is entered without any prompt.
            if (_belPos.IstAbweichendeColliAnzahlZulassig)
            {
                _txtColliAnzahl_inBearbeitung = false;
                return;
            }

            string msgText = "Achtung! \nMöchten Sie die Collianzahl manuell ändern ohne den Gewichtsbarcode zu scannen?";
            DialogResult res = MessageBox.Show(msgText, "Lagerscan", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);

            if (res == System.Windows.Forms.DialogResult.Yes)
            {
                // Yes allows a differing count on the position from now on, so InitPositionenInfo
                // no longer overwrites the field and colliAnzahlPruefen stores the typed count.
                _belPos.IstAbweichendeColliAnzahlZulassig = true;
                txtColliAnzahl.Focus();
                txtColliAnzahl.SelectAll();
            }
            else
            {
                txtScanFeld.Focus();
            }

            _txtColliAnzahl_inBearbeitung = false;
        }

        private void txtColliAnzahl_TextChanged(object sender, EventArgs e)
        {
            // Refocuses the field only while the prompt is being handled; otherwise typing goes on
            // normally.
            if (!_txtColliAnzahl_inBearbeitung) return;

            txtColliAnzahl.Focus();
        }
    }
}
