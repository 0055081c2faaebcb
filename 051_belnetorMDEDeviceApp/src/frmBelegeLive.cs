/*
 * Shows open live documents of the current document type in a list, and loads the one the user
 * picks into the session's current document before closing with OK. The constructor wires session
 * objects, lays out the form and fills the list. The "meine Belege" and "alle Belege" menu entries
 * reload it with or without this device's machine filter. Picking a row caches its machine,
 * session and document keys. OK then reads that document, checks its lock state and loads its
 * positions. Any failure resets the session's current document so it is never left half loaded.
 */
namespace belnetor.MDE.Device.App
{
    using global::belnetor.MDE.Device.App;

    using System;
    using System.Windows.Forms;
    using System.Data;
    using System.Drawing;
    using System.Collections.Generic;
    using System.ComponentModel;

    public class frmBelegeLive : Form
    {
        private DBManager _dbManager;
        private Mandant _mandant;
        private Tools _tools;
        private Belegart _belegart;
        /// <summary>
        /// Rows of the last query, in the same order as the list items, so a selected index is also
        /// a row index here.
        /// </summary>
        private DataTable _dtBelege;
        private Session _session;
        /// <summary>
        /// Together with _aktuellMachineID and _aktuellBelID this keys the selected document and is
        /// passed to ReadBeleg.
        /// </summary>
        private int _aktuellSessionID;
        private IContainer components;
        public PictureBox imgLivebelegOK;
        public PictureBox imgLiveBelegAbbrechen;
        public ListView lstViewLivebelege;
        private Label lbl11;
        private Label lbl22;
        private Label lbl2;
        private Label lbl33;
        private Label lbl1;
        private Label lbl3;
        private MainMenu menuSollbelege;
        private MenuItem menuMeineBelege;
        private MenuItem menuAlleBelege;
        private Panel panel1;
        private string _aktuellMachineID = string.Empty;
        /// <summary>
        /// A value of 0 means no single row is selected and makes OK show message 5326 instead of
        /// loading.
        /// </summary>
        private long _aktuellBelID = -1;
        /// <summary>
        /// Pressed (_downImages) and released (_upImages) images per picture button, filled once by
        /// initPictureButtons and looked up by clickImage.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        public frmBelegeLive(Session session)
        {
            // InitializeComponent must run first because initPictureButtons uses the created
            // picture boxes as dictionary keys.
            this.InitializeComponent();
            this.initPictureButtons();

            // Shifts the content panel per platform so it sits below the top area on Windows CE
            // and hides the left edge on desktop Windows.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                this.panel1.Location = new Point(0, 25);
            }
            else if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                this.panel1.Location = new Point(-4, 0);
            }
            else
            {
                this.panel1.Location = new Point(0, 0);
            }
            this.Location = Konfigurator.FormLocation;

            // The session objects must be copied before the list setup and the query below, which
            // read _dbManager, _belegart and _session.
            _dbManager = session.DbManager;
            _mandant = session.Mandant;
            _tools = session.Tools;
            _belegart = session.aktuellerBeleg.Belegart;
            _session = session;

            this.initializelstViewLivebelege();
            // Starts with this device's own documents, the same list the "meine Belege" menu entry
            // shows.
            this.liveBelegeLaden(true);

            // Scaling runs after the list is filled so the added columns and items are scaled with
            // the rest of the form.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            // The height gets 24 extra pixels on top of the configured form size, with the width
            // unchanged.
            this.Size = new System.Drawing.Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }

        /// <summary>
        /// Initialisiert die Liste
        /// </summary>
        private void initializelstViewLivebelege()
        {
            this.lstViewLivebelege.Clear();
            this.lstViewLivebelege.View = View.Details;
            this.lstViewLivebelege.CheckBoxes = false;
            this.lstViewLivebelege.FullRowSelect = true;

            BrauserFields brsF = new BrauserFields(_dbManager);
            brsF.GetColumnHeaderList(_belegart.SollBelegBrowserID);

            // ID
            ColumnHeader chID = new ColumnHeader();
            chID.Text = "MdeBelID";
            chID.TextAlign = HorizontalAlignment.Left;
            // Width 0 hides the key column; the key is still kept as the item text.
            chID.Width = 0;
            this.lstViewLivebelege.Columns.Add(chID);

            // Spalteninformationen
            // Überschrift
            ColumnHeader chBelegdatum = new ColumnHeader();
            chBelegdatum.Text = "Belegdatum";
            chBelegdatum.TextAlign = HorizontalAlignment.Left;
            // A width of -2 lets the list view size the column to fit its header text.
            chBelegdatum.Width = -2;
            this.lstViewLivebelege.Columns.Add(chBelegdatum);
            ColumnHeader chEmpfaenger = new ColumnHeader();
            chEmpfaenger.Text = "Empfaenger";
            chEmpfaenger.TextAlign = HorizontalAlignment.Left;
            chEmpfaenger.Width = -2;
            this.lstViewLivebelege.Columns.Add(chEmpfaenger);
            ColumnHeader chErfasser = new ColumnHeader();
            chErfasser.Text = "MdeErfasser";
            chErfasser.TextAlign = HorizontalAlignment.Left;
            chErfasser.Width = -2;
            this.lstViewLivebelege.Columns.Add(chErfasser);
        }

        #region liveBelegeLaden()
        /// <summary>
        /// Lädt die offenen Belege für die ausgewählte Belegart
        /// </summary>
        private void liveBelegeLaden(bool eigeneBelege)
        {
            string sql = string.Empty;

            // Own documents are limited to this device's MachineID. All documents drop that filter
            // but require InBearbeitung IS NULL, so documents being worked on elsewhere are left
            // out. Both require the current type's Kennzeichen and ScanModus, not bearbeitet or
            // verarbeitet, and SperrStatus 1, sorted by Belegdatum.
            if (eigeneBelege)
            {
                sql = "SELECT Mandant, MachineID, SessionID, MdeBelID, Belegdatum, Empfaenger, MdeErfasser FROM abaMdeBelege WHERE " +
                        " MachineID = " + Tools.Str2Sql(_dbManager.Konfiguration.MachineID) +
                        " AND MdeBelegkennzeichen = " + Tools.Str2Sql(_session.aktuellerBeleg.Belegart.Kennzeichen) +
                        " AND ScanModus = " + _session.aktuellerBeleg.Belegart.ScanModus.ToString() +
                        " AND IstBearbeitet = 0" +
                        " AND IstVerarbeitet = 0" +
                        " AND abaMDEBelege.SperrStatus = 1" +
                        " ORDER BY Belegdatum"; 
            }
            else
            {
                sql = "SELECT Mandant, MachineID, SessionID, MdeBelID, Belegdatum, Empfaenger, MdeErfasser FROM abaMdeBelege WHERE " +
                        " MdeBelegkennzeichen = " + Tools.Str2Sql(_session.aktuellerBeleg.Belegart.Kennzeichen) +
                        " AND ScanModus = " + _session.aktuellerBeleg.Belegart.ScanModus.ToString() +
                        " AND IstBearbeitet = 0 " +
                        " AND IstVerarbeitet = 0" +
                        " AND abaMDEBelege.SperrStatus = 1" +
                        " AND InBearbeitung IS NULL" +
                        " ORDER BY Belegdatum"; 
            }

            // The list is cleared before the query, so a null or empty result leaves it empty
            // rather than showing the previous rows.
            this.lstViewLivebelege.Items.Clear();

            Cursor.Current = Cursors.WaitCursor;
            // _dtBelege is replaced by this result, and the selection handler later reads rows
            // from it by list index.
            _dtBelege = _dbManager.GetDataTableFromPublisher(sql, "abaMdeBelege");
            Cursor.Current = Cursors.Default;
            if (_dtBelege == null) return;
            
            if (_dtBelege.Rows.Count == 0) return;
            // Items are added in row order, which keeps list index and table row index aligned.
            for (int i = 0; i < _dtBelege.Rows.Count; i++)
            {
                DataRow dr = _dtBelege.Rows[i];
                ListViewItem lsvLivebeleg = this.getLstItemLivebeleg(dr);
                this.lstViewLivebelege.Items.Add(lsvLivebeleg);
            }
        }
        #endregion // liveBelegeLaden()

        #region getLstItemLivebeleg()
        /// <summary>
        /// Gibt ein ListViewItem aus den aktuellen Datenzeilen zurück
        /// </summary>
        /// <returns>ListViewItem</returns>
        private ListViewItem getLstItemLivebeleg(DataRow dr)
        {
            // A null row gives a null item.
            if (dr == null) return null;

            ListViewItem lsvItem = new ListViewItem();
            // The cast requires MdeBelID to be a non-null Int64 column, otherwise it throws.
            long belID = (long)dr["MdeBelID"];
            DateTime datum = dr.IsNull("Belegdatum") ? new DateTime() : (DateTime)dr["Belegdatum"];
            string empfaenger = dr.IsNull("Empfaenger") ? string.Empty : (string)dr["Empfaenger"];
            string erfasser = dr.IsNull("MdeErfasser") ? string.Empty : (string)dr["MdeErfasser"];

            lsvItem.Text = belID.ToString();
            // A missing date is turned into the default DateTime and then shown as an empty cell
            // rather than as a formatted value.
            if (datum == new DateTime())
            {
                lsvItem.SubItems.Add("");
            }
            else
            {
                // Two-digit year, month, day, then hours and minutes in 24-hour form.
                lsvItem.SubItems.Add(datum.ToString("yy.MM.dd HH:mm"));
            }
            lsvItem.SubItems.Add(empfaenger);
            lsvItem.SubItems.Add(erfasser);
            return lsvItem;
        }
        #endregion // getLstItemLivebeleg()

        #region imgOK_Click()
        /// <summary>
        /// OK Button
        /// </summary>
        private void okLiveBeleg()
        {
            // Once a document has been loaded and the result set to OK, further taps do nothing,
            // so the same document is not read twice.
            if (this.DialogResult == DialogResult.OK) return;
            try
            {
                this.liveBelegLaden();
            }
            catch (System.Exception eError)
            {
                System.Windows.Forms.MessageBox.Show(eError.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }
        }
        #endregion // imgOK_Click()

        #region liveBelegLaden()
        /// <summary>
        /// Prüft auf Sperren und lädt den gewählten Beleg
        /// </summary>
        private void liveBelegLaden()
        {
            // Loads in a fixed order: read the header, check locks, check initialisation, then
            // load positions. Every failure after the read resets the current document and clears
            // the session's Sollbeleg.
            if (this._aktuellBelID == 0)
            {
                Messages.ZeigeMeldung(5326);
                return;
            }

            bool cancel = false;

            try
            {
                // Fills aktuellerBeleg.dsBelegDataSource, which IstliveBelegGespert reads next, so
                // this call must come first.
                _session.aktuellerBeleg.ReadBeleg(this._aktuellMachineID, this._aktuellSessionID, this._aktuellBelID);
            }
            catch (System.Exception eError)
            {
                System.Windows.Forms.MessageBox.Show(eError.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                _session.aktuellerBeleg.Reset();
                return;
            }

            try
            {
                this.IstliveBelegGespert(out cancel);
            }
            catch (System.Exception eError)
            {
                System.Windows.Forms.MessageBox.Show(eError.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                _session.Sollbeleg = null;
                _session.aktuellerBeleg.Reset();
                return;
            }
            if (cancel)
            {
                _session.Sollbeleg = null;
                _session.aktuellerBeleg.Reset();
                return;
            }

            // A document that read and passed the lock check but did not initialise is reported
            // with its key through message 5037.
            if (!_session.aktuellerBeleg.IsInitialize)
            {
                Messages.ZeigeMeldung(5037, _aktuellBelID.ToString());
                _session.Sollbeleg = null;
                _session.aktuellerBeleg.Reset();
                return;
            }

            // Positionen laden
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // continued as a live document chosen with its target document (frmAuswahlSollbelegeLive): saving deletes
                // the parked one and saves it with all its positions under new keys
                _session.aktuellerBeleg.IstGeparkteBeleg = true;
                // Positions are loaded only after the parked flag is set, and SetSaveZullasig must
                // follow because it uses the list that has just been loaded.
                _session.aktuellerBeleg.BelegPositionenLaden();
                _session.aktuellerBeleg.SetSaveZullasig(_session.aktuellerBeleg.BelPosList);
                Cursor.Current = Cursors.Default;
            }
            catch (System.Exception eError)
            {
                System.Windows.Forms.MessageBox.Show(eError.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                _session.Sollbeleg = null;
                _session.aktuellerBeleg.Reset();
                return;
            }
            // Setting OK is the only success path and tells the caller that aktuellerBeleg now
            // holds the chosen document with its positions.
            this.DialogResult = DialogResult.OK;
        }
        #endregion // liveBelegLaden()

        #region IstBelegGespert()
        /// <summary>
        /// Prüft auf Sperre
        /// </summary>
        /// <param name="cancel">Bei einer Sperre: true</param>
        private void IstliveBelegGespert(out bool cancel)
        {
            // cancel is true for offline mode, no loaded data, no header row, SperrStatus 0,
            // IstBearbeitet -1, IstVerarbeitet -1, or another machine holding the document. Each
            // of the last five cases also shows a message.
            cancel = false;

            // wenn nicht online gearbeitet wird, dann true zurueck
            if (!_dbManager.Konfiguration.Settings.Online)
            {
                cancel = true;
                return;
            }

            // wenn keine Daten geladen zurueck an den Aufrufer
            if (_session.aktuellerBeleg.dsBelegDataSource == null)
            {
                cancel = true;
                return;
            }
            
            // Only the first row of the first table is checked, which is the header ReadBeleg
            // loaded.
            DataTable dt = _session.aktuellerBeleg.dsBelegDataSource.Tables[0];
            if (dt.Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5327);
                cancel = true;
                return;
            }

            // The short casts require these columns to be Int16, and a null counts as 0. Any other
            // type throws, and liveBelegLaden shows and handles that.
            short istBearbeitet = dt.Rows[0].IsNull("IstBearbeitet") ? (short)0 : (short)dt.Rows[0]["IstBearbeitet"];
            short istVerarbeitet = dt.Rows[0].IsNull("IstVerarbeitet") ? (short)0 : (short)dt.Rows[0]["IstVerarbeitet"];
            short sperreStatus = dt.Rows[0].IsNull("SperrStatus") ? (short)0 : (short)dt.Rows[0]["SperrStatus"];
            if (sperreStatus == 0)
            {
                // Gesperrt
                Messages.ZeigeMeldung(5328);
                cancel = true;
                return;
            }
            if (istBearbeitet == -1)
            {
                // wurde bereits bearbeitet
                Messages.ZeigeMeldung(5177);
                cancel = true;
                return;
            }
            if (istVerarbeitet == -1)
            {
                // wurde bereits verarbeitet
                Messages.ZeigeMeldung(5178);
                cancel = true;
                return;
            }

            // Beleg lokal geladen.
            // Ist er in Bearbeitung anderer MachineID
            string _inBearbeitung = dt.Rows[0].IsNull("InBearbeitung") ? string.Empty : (string)dt.Rows[0]["InBearbeitung"];
            // An empty InBearbeitung means nobody holds the document, so loading may go on.
            if (_inBearbeitung == string.Empty)
            {
                return;
            }

            if (_inBearbeitung == _dbManager.Konfiguration.MachineID)
            {
                return;
            }

            // The owner may also be stored in braces: with MachineID "ABC", both "ABC" and "{ABC}"
            // count as this device.
            if (_inBearbeitung == "{" + _dbManager.Konfiguration.MachineID + "}")
            {
                return;
            }
            Messages.ZeigeMeldung(5163);
            cancel = true;
        }
        #endregion // IstBelegGespert()

        #region Bilder

        /// <summary>
        /// Picks the image set by screen width. A working area 240 wide gets the QVGA images and
        /// one 480 wide gets the VGA images. Then it shows the released image on each button.
        /// Dictionary.Add would throw on a second call, so this runs once, from the constructor.
        /// </summary>
        private void initPictureButtons()
        {
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                this.initVGAPictureButtons();
            }
            else
            {
                this.initQVGAPictureButtons();
            }

            foreach (var item in _upImages)
            {
                item.Key.Image = item.Value;
            }

            // On desktop Windows the images are stretched to the picture box size instead of drawn
            // at their own size.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (var item in _upImages)
                {
                    item.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        private void initQVGAPictureButtons()
        {
            #region Neue Belege

            this._upImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok);
            this._downImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok_f);

            this._upImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen);
            this._downImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen_f);

            #endregion
        }

        private void initVGAPictureButtons()
        {
            #region Neue Belege
            this._upImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok);
            this._downImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok_f);

            this._upImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen);
            this._downImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen_f);
            #endregion
        }

        /// <summary>
        /// Swaps a button between its pressed and released image on mouse down and up. The sender
        /// must be one of the two registered picture boxes, or the dictionary lookup throws.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            Image imgToShow = null;

            if (down)
            {
                imgToShow = _downImages[sender as PictureBox];
            }
            else
            {
                imgToShow = _upImages[sender as PictureBox];
            }

            if (imgToShow != null)
            {
                (sender as PictureBox).Image = imgToShow;
            }
        }

        #endregion

        #region Events

        #region imgOK
        /// <summary>
        /// Button OK 
        /// </summary>
        private void imgOK_Click(object sender, EventArgs e)
        {
            this.okLiveBeleg();
        }

        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }
        #endregion
        #region imgAbbrechen
        /// <summary>
        /// Button Abbrechen
        /// </summary>
        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            // Cancel leaves the session's current document untouched and closes the form.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }
        #endregion

        #endregion // Events

        #region Menu Events

        /// <summary>
        /// Reloads without the machine filter.
        /// </summary>
        private void menuAlleBelege_Click(object sender, EventArgs e)
        {
            this.liveBelegeLaden(false);
        }

        private void menuMeineBelege_Click(object sender, EventArgs e)
        {
            this.liveBelegeLaden(true);
        }

        #endregion // Menu Events

        #region lstView
        /// <summary>
        /// Zeigt die Daten der gewählten Zeile aus lstViewLivebelege in den 3 Labels an
        /// </summary>
        private void lstView_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Anything other than exactly one selected row clears the labels and sets the key to
            // 0, which blocks OK.
            if (this.lstViewLivebelege.SelectedIndices.Count > 1 || this.lstViewLivebelege.SelectedIndices.Count == 0)
            {
                this._aktuellBelID = 0;
                this.lbl11.Text = "";
                this.lbl22.Text = "";
                this.lbl33.Text = "";
                return;
            }
            int itemNb = this.lstViewLivebelege.SelectedIndices[0];
            // Exits without changing the cached keys or labels when the table is empty or the
            // index lies beyond its row count.
            if (_dtBelege.Rows.Count == 0 || itemNb > this._dtBelege.Rows.Count) return;

            // The selected index is used directly as a row index, which relies on liveBelegeLaden
            // adding items in row order.
            DataRow dr = this._dtBelege.Rows[itemNb];
            this._aktuellMachineID = dr.IsNull("MachineID") ? "" : (string)dr["MachineID"];
            // SessionID is cast to int and MdeBelID to long, so the columns must have those types.
            // A null becomes 0, and for MdeBelID that 0 then blocks OK.
            this._aktuellSessionID = dr.IsNull("SessionID") ? 0 : (int)dr["SessionID"];
            this._aktuellBelID = dr.IsNull("MdeBelID") ? 0 : (long)dr["MdeBelID"];

            this.lbl11.Text = this._aktuellBelID.ToString();

            DateTime datum = dr.IsNull("Belegdatum") ? new DateTime() : (DateTime)dr["Belegdatum"];
            // Unlike the list, a missing date is not blanked here: the label shows the formatted
            // default DateTime.
            this.lbl22.Text = datum.ToString("yy.MM.dd HH:mm");

            this.lbl33.Text = dr.IsNull("MdeErfasser") ? "" : (string)dr["MdeErfasser"];
        }
        #endregion // lstView

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out the form for a 238 by 270 client area at 96 DPI and hooks every click, mouse
        /// and selection handler. The constructor later moves the panel, rescales the form and
        /// changes its size.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmBelegeLive));
            this.imgLivebelegOK = new System.Windows.Forms.PictureBox();
            this.imgLiveBelegAbbrechen = new System.Windows.Forms.PictureBox();
            this.lstViewLivebelege = new System.Windows.Forms.ListView();
            this.lbl11 = new System.Windows.Forms.Label();
            this.lbl22 = new System.Windows.Forms.Label();
            this.lbl2 = new System.Windows.Forms.Label();
            this.lbl33 = new System.Windows.Forms.Label();
            this.lbl1 = new System.Windows.Forms.Label();
            this.lbl3 = new System.Windows.Forms.Label();
            this.menuSollbelege = new System.Windows.Forms.MainMenu();
            this.menuMeineBelege = new System.Windows.Forms.MenuItem();
            this.menuAlleBelege = new System.Windows.Forms.MenuItem();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // imgLivebelegOK
            // 
            this.imgLivebelegOK.BackColor = System.Drawing.Color.White;
            this.imgLivebelegOK.Location = new System.Drawing.Point(2, 222);
            this.imgLivebelegOK.Name = "imgLivebelegOK";
            this.imgLivebelegOK.Size = new System.Drawing.Size(114, 30);
            this.imgLivebelegOK.Tag = "";
            this.imgLivebelegOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgLivebelegOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgLivebelegOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgLiveBelegAbbrechen
            // 
            this.imgLiveBelegAbbrechen.Location = new System.Drawing.Point(122, 222);
            this.imgLiveBelegAbbrechen.Name = "imgLiveBelegAbbrechen";
            this.imgLiveBelegAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgLiveBelegAbbrechen.Tag = "";
            this.imgLiveBelegAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgLiveBelegAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgLiveBelegAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // lstViewLivebelege
            // 
            this.lstViewLivebelege.Location = new System.Drawing.Point(2, 4);
            this.lstViewLivebelege.Name = "lstViewLivebelege";
            this.lstViewLivebelege.Size = new System.Drawing.Size(234, 165);
            this.lstViewLivebelege.TabIndex = 24;
            this.lstViewLivebelege.View = System.Windows.Forms.View.Details;
            this.lstViewLivebelege.SelectedIndexChanged += new System.EventHandler(this.lstView_SelectedIndexChanged);
            // 
            // lbl11
            // 
            this.lbl11.BackColor = System.Drawing.SystemColors.Info;
            this.lbl11.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl11.ForeColor = System.Drawing.Color.Black;
            this.lbl11.Location = new System.Drawing.Point(77, 172);
            this.lbl11.Name = "lbl11";
            this.lbl11.Size = new System.Drawing.Size(158, 14);
            // 
            // lbl22
            // 
            this.lbl22.BackColor = System.Drawing.SystemColors.Info;
            this.lbl22.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl22.ForeColor = System.Drawing.Color.Black;
            this.lbl22.Location = new System.Drawing.Point(77, 188);
            this.lbl22.Name = "lbl22";
            this.lbl22.Size = new System.Drawing.Size(158, 14);
            // 
            // lbl2
            // 
            this.lbl2.BackColor = System.Drawing.SystemColors.Info;
            this.lbl2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl2.ForeColor = System.Drawing.Color.Black;
            this.lbl2.Location = new System.Drawing.Point(2, 188);
            this.lbl2.Name = "lbl2";
            this.lbl2.Size = new System.Drawing.Size(72, 14);
            this.lbl2.Text = "Datum :";
            // 
            // lbl33
            // 
            this.lbl33.BackColor = System.Drawing.SystemColors.Info;
            this.lbl33.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl33.ForeColor = System.Drawing.Color.Black;
            this.lbl33.Location = new System.Drawing.Point(77, 204);
            this.lbl33.Name = "lbl33";
            this.lbl33.Size = new System.Drawing.Size(158, 14);
            // 
            // lbl1
            // 
            this.lbl1.BackColor = System.Drawing.SystemColors.Info;
            this.lbl1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl1.ForeColor = System.Drawing.Color.Black;
            this.lbl1.Location = new System.Drawing.Point(2, 172);
            this.lbl1.Name = "lbl1";
            this.lbl1.Size = new System.Drawing.Size(72, 14);
            this.lbl1.Text = "BelID :";
            // 
            // lbl3
            // 
            this.lbl3.BackColor = System.Drawing.SystemColors.Info;
            this.lbl3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl3.ForeColor = System.Drawing.Color.Black;
            this.lbl3.Location = new System.Drawing.Point(2, 204);
            this.lbl3.Name = "lbl3";
            this.lbl3.Size = new System.Drawing.Size(72, 14);
            this.lbl3.Text = "Erfasser :";
            // 
            // menuSollbelege
            // 
            this.menuSollbelege.MenuItems.Add(this.menuMeineBelege);
            this.menuSollbelege.MenuItems.Add(this.menuAlleBelege);
            // 
            // menuMeineBelege
            // 
            this.menuMeineBelege.Text = "meine Belege";
            this.menuMeineBelege.Click += new System.EventHandler(this.menuMeineBelege_Click);
            // 
            // menuAlleBelege
            // 
            this.menuAlleBelege.Text = "alle Belege";
            this.menuAlleBelege.Click += new System.EventHandler(this.menuAlleBelege_Click);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.White;
            this.panel1.Controls.Add(this.lstViewLivebelege);
            this.panel1.Controls.Add(this.lbl11);
            this.panel1.Controls.Add(this.imgLiveBelegAbbrechen);
            this.panel1.Controls.Add(this.lbl22);
            this.panel1.Controls.Add(this.imgLivebelegOK);
            this.panel1.Controls.Add(this.lbl2);
            this.panel1.Controls.Add(this.lbl3);
            this.panel1.Controls.Add(this.lbl33);
            this.panel1.Controls.Add(this.lbl1);
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(238, 267);
            // 
            // frmBelegeLive
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(238, 270);
            this.Controls.Add(this.panel1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.menuSollbelege;
            this.Name = "frmBelegeLive";
            this.Text = "Belege Live";
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
