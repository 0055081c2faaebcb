/*
 * Shows the open Sollbelege of the current Belegart in a list, lets the user pick one by tapping a
 * row or by typing or scanning a value, and loads the chosen one into the shared Session. The
 * constructor copies database and session objects and releases this Erfasser's locks. It then
 * builds the list columns and fills the list from a query that configuration entries can replace.
 * A selection stores the row's key in the _aktuell fields. Both the OK button and the search paths
 * then call sollBelegLaden, which reads, checks, validates and publishes the Sollbeleg. Row i of
 * _dtBelege and item i of lstView must stay aligned, because selection and search map between them
 * by index alone.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using static belnetor.MDE.Device.App.Structurs;
using System.Data;
using belnetor.MDE.Device.App.Properties;
using belnetor.MDE.Device.App;
using belnetor.MDE.Shared;
using System.Data.SqlClient;
using belnetor.MDE.Shared.Customizing;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Selection dialog for Sollbelege. On success it sets DialogResult to OK and leaves the loaded
    /// object in Sollbeleg and in the session; on any failure both are null.
    /// </summary>
    public class frmAuswahlSollbelege : Form
    {
        
        #region Private Felder

        /// <summary>
        /// Pressed-state images keyed by their PictureBox, filled once by initPictureButtons;
        /// clickImage indexes this map, so every PictureBox wired to clickImage must be registered
        /// here.
        /// </summary>
        private Dictionary<PictureBox, System.Drawing.Image> _downImages 
            = new Dictionary<PictureBox, System.Drawing.Image>();
        /// <summary>
        /// Released-state images with the same keys as _downImages; initPictureButtons also uses
        /// them as the initial image of each button.
        /// </summary>
        private Dictionary<PictureBox, System.Drawing.Image> _upImages
            = new Dictionary<PictureBox, System.Drawing.Image>();

        private const string constColumn0Caption2 = "";
        private const string constColumn1Caption2 = "";

        #region Datenbankzugriff
        /// <summary>
        /// Database access taken from the session; it runs every query, procedure and lock release
        /// in this form.
        /// </summary>
        private DBManager _dbManager;
        private Mandant _mandant;
        private Tools _tools;
        private Belegarten _belegarten;
        private Belegart _belegart;
        /// <summary>
        /// Result of the last list query. Its row order must equal the item order of lstView,
        /// because selection and search map a row index straight to a list item index.
        /// </summary>
        private DataTable _dtBelege;
        /// <summary>
        /// Position-to-Beleg reference rows, loaded only when configuration entry 1007 holds 3;
        /// suchenSollBelegPosition searches it.
        /// </summary>
        private DataTable _dtBelegePositionenReferenz;
        #endregion
        #region Session
        private Session _session;
        /// <summary>
        /// Key of the selected row, set by lstView_SelectedIndexChanged; 0 means nothing is
        /// selected, and sollBelegLaden then refuses to load.
        /// </summary>
        private long _aktuellBelID;
        /// <summary>
        /// Taken from the selected row as well; together with _aktuellMachineID and
        /// _aktuellSessionID it identifies the Beleg passed to ReadBeleg.
        /// </summary>
        private int _aktuellReferenzBelID;
        private int _aktuellSessionID;
        private string _aktuellMachineID;
        #endregion

        private Engine _engine;

        #endregion

        #region Steuerelemente
        private System.ComponentModel.IContainer components;
        private TextBox txtEingabe;
        private Label lbl22;
        private Label lbl2;
        private Label lbl33;
        private Label lbl3;
        private Label lbl1;
        private Label lbl11;
        private MenuItem menuAktualisieren;
        private MainMenu menuSollbelege;
        /// <summary>
        /// Its Tag holds the List&lt;myColumnHeader&gt; set by InitializelstView, which
        /// addSollBeleg2ListView reads to decide which row field fills each cell.
        /// </summary>
        public ListView lstView;
        private Panel panel1;
        private MenuItem menuAlleFreigaben;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;
        #endregion

        #region Formatvorlagen

        #endregion

        #region Oeffendlich Felder
        /// <summary>
        /// Result object for the caller: replaced by a fresh instance on each load attempt, and set
        /// to null on every cancel or error path.
        /// </summary>
        public SollBeleg Sollbeleg;
        #endregion

        #region Dispose
        /// <summary>
        /// Releases the designer components before the base form disposes itself.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if(disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region InitializeComponent
        /// <summary>
        /// Designer layout: creates the controls, positions them inside panel1 and wires every
        /// event handler used below. Captions set here for the form and lbl1 to lbl3 are
        /// overwritten later by CaptionsInit, the constructor and InitLabels.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAuswahlSollbelege));
            this.menuSollbelege = new MainMenu();
            this.menuAktualisieren = new MenuItem();
            this.menuAlleFreigaben = new MenuItem();
            this.txtEingabe = new TextBox();
            this.lbl22 = new Label();
            this.lbl2 = new Label();
            this.lbl33 = new Label();
            this.lbl3 = new Label();
            this.lbl1 = new Label();
            this.lbl11 = new Label();
            this.lstView = new ListView();
            this.panel1 = new Panel();
            this.imgOK = new PictureBox();
            this.imgAbbrechen = new PictureBox();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuSollbelege
            // 
            this.menuSollbelege.MenuItems.Add(this.menuAktualisieren);
            this.menuSollbelege.MenuItems.Add(this.menuAlleFreigaben);
            // 
            // menuAktualisieren
            // 
            this.menuAktualisieren.Text = "Aktualisieren";
            this.menuAktualisieren.Click += new System.EventHandler(this.menuAktualisieren_Click);
            // 
            // menuAlleFreigaben
            // 
            this.menuAlleFreigaben.Text = "alle Freigaben";
            this.menuAlleFreigaben.Click += new System.EventHandler(this.menuAlleFreigaben_Click);
            // 
            // txtEingabe
            // 
            this.txtEingabe.Location = new System.Drawing.Point(5, 4);
            this.txtEingabe.Name = "txtEingabe";
            this.txtEingabe.Size = new System.Drawing.Size(231, 21);
            this.txtEingabe.TabIndex = 12;
            this.txtEingabe.KeyPress += new KeyPressEventHandler(this.txtScanFeld_KeyPress);
            // 
            // lbl22
            // 
            this.lbl22.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl22.ForeColor = System.Drawing.Color.Black;
            this.lbl22.Location = new System.Drawing.Point(121, 188);
            this.lbl22.Name = "lbl22";
            this.lbl22.Size = new System.Drawing.Size(114, 14);
            // 
            // lbl2
            // 
            this.lbl2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl2.ForeColor = System.Drawing.Color.Black;
            this.lbl2.Location = new System.Drawing.Point(5, 188);
            this.lbl2.Name = "lbl2";
            this.lbl2.Size = new System.Drawing.Size(109, 14);
            this.lbl2.Text = "Liefertermin:";
            // 
            // lbl33
            // 
            this.lbl33.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl33.ForeColor = System.Drawing.Color.Black;
            this.lbl33.Location = new System.Drawing.Point(105, 204);
            this.lbl33.Name = "lbl33";
            this.lbl33.Size = new System.Drawing.Size(130, 14);
            // 
            // lbl3
            // 
            this.lbl3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl3.ForeColor = System.Drawing.Color.Black;
            this.lbl3.Location = new System.Drawing.Point(5, 204);
            this.lbl3.Name = "lbl3";
            this.lbl3.Size = new System.Drawing.Size(96, 14);
            this.lbl3.Text = "Empfaenger :";
            // 
            // lbl1
            // 
            this.lbl1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl1.ForeColor = System.Drawing.Color.Black;
            this.lbl1.Location = new System.Drawing.Point(5, 172);
            this.lbl1.Name = "lbl1";
            this.lbl1.Size = new System.Drawing.Size(109, 14);
            this.lbl1.Text = "Belegnummer :";
            // 
            // lbl11
            // 
            this.lbl11.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl11.ForeColor = System.Drawing.Color.Black;
            this.lbl11.Location = new System.Drawing.Point(121, 172);
            this.lbl11.Name = "lbl11";
            this.lbl11.Size = new System.Drawing.Size(114, 14);
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(5, 27);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(231, 144);
            this.lstView.TabIndex = 21;
            this.lstView.View = System.Windows.Forms.View.Details;
            this.lstView.SelectedIndexChanged += new System.EventHandler(this.lstView_SelectedIndexChanged);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.White;
            this.panel1.Controls.Add(this.imgOK);
            this.panel1.Controls.Add(this.imgAbbrechen);
            this.panel1.Controls.Add(this.txtEingabe);
            this.panel1.Controls.Add(this.lstView);
            this.panel1.Controls.Add(this.lbl11);
            this.panel1.Controls.Add(this.lbl22);
            this.panel1.Controls.Add(this.lbl2);
            this.panel1.Controls.Add(this.lbl33);
            this.panel1.Controls.Add(this.lbl1);
            this.panel1.Controls.Add(this.lbl3);
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(238, 267);
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(2, 222);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(122, 222);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // frmAuswahlSollbelege
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(238, 270);
            this.Controls.Add(this.panel1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.menuSollbelege;
            this.MinimizeBox = false;
            this.Name = "frmAuswahlSollbelege";
            this.Text = "frmAuswahlSollbelege";
            this.Deactivate += new System.EventHandler(this.frmAuswahlSollbelege_Deactivate);
            this.Activated += new System.EventHandler(this.frmAuswahlSollbelege_Activated);
            this.Resize += new System.EventHandler(this.frmAuswahlSollbelege_Resize);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion

        #region Constructor
        /// <summary>
        /// The order of steps matters. Controls must exist before anything touches them. _belegart
        /// must be set before InitLabels, InitializelstView and the list query read it. The columns
        /// must be stored in lstView.Tag before rows are added. The list must be filled before
        /// loadEinzelnenSollBeleg can auto-select its only row.
        /// </summary>
        public frmAuswahlSollbelege(Session session, Engine engine)
        {
            InitializeComponent();
            InitializeComponent2();
            // The title set here is replaced a few lines later by the Belegart description.
            CaptionsInit();           
            initPictureButtons();
            
            // On desktop Windows the panel is shifted 4 pixels left to line up with the window
            // frame.
            if(Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                panel1.Location = new System.Drawing.Point(-4, 0);                
            }
            
            this.Location = Konfigurator.FormLocation;
            
            #region Datenbankzugriff
            _dbManager = session.DbManager;
            _mandant = session.Mandant;
            _tools = session.Tools;
            _belegarten = session.BelegArten;
            // The Belegart of the Beleg currently being edited drives captions, columns, queries
            // and the load steps for the whole dialog.
            _belegart = session.aktuellerBeleg.Belegart;
            #endregion
            // Takes the session's current Sollbeleg only until InitializeSollbeleg replaces it
            // with a fresh instance.
            Sollbeleg = session.Sollbeleg;
            this._session = session;
            this._engine = engine;

            this.Text = _belegart.Bezeichnung;
            
            InitLabels();
            InitializelstView();
            // Releases locks this Erfasser still holds before the list is queried.
            entschperrenMeineSollBelege();
            // The first load uses the additional filter; menuAlleFreigaben later reloads without
            // it.
            LoadBelegeInList(true);
            
            InitializeSollbeleg();
            txtEingabe.Focus();

            // With exactly one listed row this may load it right away and set DialogResult to OK
            // before the form is even shown.
            loadEinzelnenSollBeleg();
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            // The configured size and window state take effect after scaling, so they win over
            // both scaled and designer sizes.
            this.Size = Konfigurator.FormSize;
            this.WindowState = Konfigurator.WindowState;
            
            // The unfiltered reload only returns something different when the additional filter
            // entry exists. Both query builders fall back to the same chain with or without it, so
            // the menu stays disabled otherwise.
            this.menuAlleFreigaben.Enabled = false;
            if(_session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter != 0)
            {
                if(_tools.Grundlage(_session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter).Exist)
                {
                    menuAlleFreigaben.Enabled = true;
                }  
            }
            loadFormFarbe();
            loadFormMandantKuerzel();
            ActivityLog.SollBelegeForm(this._belegart.Kennzeichen);
        }
        #endregion
        
        #region Methoden
        #region AppDefaults
        /// <summary>
        /// Calls the unlock procedure with the Erfasser as argument. When the online setting is on
        /// and the server answers, the call goes through the publisher connection; otherwise it
        /// goes through the local ExecuteNonQuery.
        /// </summary>
        private void entschperrenMeineSollBelege()
        {
            string query = "exec abaMDEsp_entschperrenSollBelege" + Tools.Str2Sql(this._dbManager.Konfiguration.Settings.Erfasser)+ ";" ;
            if(this._dbManager.Konfiguration.Settings.Online && this._dbManager.IstOnline())
            {
                this._dbManager.ExecuteNonQueryPublisher(query);
            }
            else
            {
                this._dbManager.ExecuteNonQuery(query);
            }            
        }
        /// <summary>
        /// A stored colour of 0 means plain white. Any other value is split into red, green and
        /// blue by Tools.ParseRgb and applied to both the form and the panel, because the panel
        /// covers the form.
        /// </summary>
        private void loadFormFarbe()
        {
            int colorInt = this._dbManager.Konfiguration.Settings.Form_Farbe;
            if(colorInt == 0)
            {
                this.BackColor = System.Drawing.Color.White;
                this.panel1.BackColor = System.Drawing.Color.White;
                return;
            }
            int r, g, b; 
            Tools.ParseRgb(colorInt, out r, out g, out b);
            
            this.BackColor = System.Drawing.Color.FromArgb(r, g, b);
            this.panel1.BackColor = this.BackColor;
        }
        /// <summary>
        /// Prefixes the title with the configured short name. For example, short name "M1" and
        /// description "Lager" give "M1: Lager"; an empty short name leaves the title as set by the
        /// constructor.
        /// </summary>
        private void loadFormMandantKuerzel()
        {
            string kuerzel = this._dbManager.Konfiguration.Settings.Form_Kuerzel;   
            if(kuerzel == string.Empty)
            {
                return;
            }
            this.Text = this._dbManager.Konfiguration.Settings.Form_Kuerzel + ": " + this._belegart.Bezeichnung;
        }
        #endregion
        #region InitializeComponent2
        /// <summary>
        /// Placement that must happen right after the designer layout: Windows CE moves the panel
        /// down 25 pixels, and every platform starts from a 240x320 size.
        /// </summary>
        private void InitializeComponent2()
        {
            if(Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                this.panel1.Location = new System.Drawing.Point(0, 25);
            }
            this.Size = new System.Drawing.Size(240, 320);
        }
        #endregion
        #region PictureButtonsInit
        /// <summary>
        /// Picks the captions for the three detail labels by Belegart kind. This matches
        /// lstView_SelectedIndexChanged, which fills the value labels from different fields for PPS
        /// Verladung VK. The third caption is the same in both cases.
        /// </summary>
        private void InitLabels()
        {
            if(_belegart.IstPpsVerladungVK)
            {
                this.lbl1.Text = Strings.String("*", 108).String;
                this.lbl2.Text = Strings.String("*", 109).String;
                this.lbl3.Text = Strings.String("*", 110).String;
            }
            else
            {
                this.lbl1.Text = Strings.String("*", 111).String;
                this.lbl2.Text = Strings.String("*", 112).String;
                this.lbl3.Text = Strings.String("*", 110).String;
            }
        }
        /// <summary>
        /// Screens wider than 300 pixels get the VGA images, smaller ones the QVGA images. Every
        /// button then shows its released image; on desktop Windows the images are stretched to the
        /// button size.
        /// </summary>
        private void initPictureButtons()
        {
            if(Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }       
            foreach(KeyValuePair<PictureBox, System.Drawing.Image> kvp in _upImages)
            {
                kvp.Key.Image = kvp.Value;
            }
            if(Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach(KeyValuePair<PictureBox, System.Drawing.Image> kvp in _upImages)
                {
                    kvp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
                return;
            }
        }
        /// <summary>
        /// Registers the small-screen images. It must run only once per form, since Dictionary.Add
        /// throws on a key that already exists.
        /// </summary>
        private void initQVGAPictureButtons()
        {            
            _upImages.Add(imgOK,  QVGAResources.ok);
            _downImages.Add(imgOK,  QVGAResources.ok_f);
            
            _upImages.Add(imgAbbrechen,  QVGAResources.abbrechen);
            _downImages.Add(imgAbbrechen,  QVGAResources.abbrechen_f);
        }
        /// <summary>
        /// Registers the large-screen images, with the same once-only rule as
        /// initQVGAPictureButtons.
        /// </summary>
        private void initVGAPictureButtons()
        {
            _upImages.Add(imgOK,  VGAResources.ok);
            _downImages.Add(imgOK,  VGAResources.ok_f);
            
            _upImages.Add(imgAbbrechen,  VGAResources.abbrechen);
            _downImages.Add(imgAbbrechen,  VGAResources.abbrechen_f);
        }
        /// <summary>
        /// Swaps the button image on mouse down and up. The sender must be a PictureBox registered
        /// in both maps, because the dictionary indexer throws KeyNotFoundException for any other
        /// key. A null image leaves the current one in place.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            System.Drawing.Image image = null;
            if(down)
            {
                image = _downImages[sender as PictureBox];               
            }
            else
            {
                image = _upImages[sender as PictureBox];
            }
            if(image != null)
            {
                (sender as PictureBox).Image = image;
            }
        }
        #endregion
        #region InitializelstView
        /// <summary>
        /// Clear removes both columns and items, so the list is rebuilt from scratch. The column
        /// set comes from the browser definition of the Belegart and is kept in Tag, where row
        /// filling reads it.
        /// </summary>
        private void InitializelstView()
        {
            lstView.Clear();
            lstView.View = System.Windows.Forms.View.Details;
            lstView.CheckBoxes = false;
            lstView.FullRowSelect = true;

            // Each myColumnHeader carries the FieldName that addSollBeleg2ListView looks up in the
            // query result.
            BrauserFields brauserFields = new BrauserFields(_dbManager);
            List<myColumnHeader> COLS = brauserFields.GetColumnHeaderList(_belegart.SollBelegBrowserID);
            for(int i = 0; i < COLS.Count; i++)
            {
                lstView.Columns.Add(COLS[i]);
            }
            lstView.Tag = COLS;
        }
        #endregion
        #region InitializeLists
        /// <summary>
        /// Creates an empty Sollbeleg and makes it the session's current one. Belegart comes from
        /// _session.Belegart, which sollBelegLaden sets again after reading.
        /// </summary>
        private void InitializeSollbeleg()
        {
            Sollbeleg = new SollBeleg(_session, _dbManager, _mandant, _belegarten, null);
            _session.Sollbeleg = Sollbeleg;
            _session.Sollbeleg.Belegart = this._session.Belegart;
        }
        #endregion
        #region addSollBeleg2ListView
        /// <summary>
        /// Builds one list item per data row, with exactly one cell per configured column so the
        /// columns stay aligned. A column the query does not return, or a null value, gives an
        /// empty cell. The first column fills the item text and the rest become subitems.
        /// </summary>
        private void addSollBeleg2ListView(DataRow drBeleg)
        {
            int col = 0;
            ListViewItem lvItem = new ListViewItem();

            List<myColumnHeader> COLS = (List<myColumnHeader>)lstView.Tag;
            for(int i = 0; i < COLS.Count; i++)
            {
                string fieldName = COLS[i].FieldName;
                object dataValue = null;
                if(drBeleg.Table.Columns.Contains(COLS[i].FieldName))
                {
                    dataValue = drBeleg.IsNull(fieldName) ? null : drBeleg[fieldName];
                }

                if(i == 0)
                {
                    if(dataValue != null)
                    {
                        lvItem.Text = dataValue.ToString();
                    }
                    else
                    {
                        lvItem.Text = string.Empty;
                    }
                }
                else
                {
                    if(dataValue != null)
                    {
                        lvItem.SubItems.Add(dataValue.ToString());                 
                    }
                    else
                    {
                        lvItem.SubItems.Add(string.Empty);
                    }
                }
            }
            
            // The query result must contain a FarbeID column, since IsNull throws for an unknown
            // column. Null, 0 or negative values keep the default row colour; positive values are
            // split into RGB by Tools.ParseRgb.
            col = drBeleg.IsNull("FarbeID") ? 0 : (int)drBeleg["FarbeID"];
            if(col > 0)
            {
                int r, g, b;
                Tools.ParseRgb(col, out r, out g, out b);
                lvItem.BackColor = System.Drawing.Color.FromArgb(r, g, b);
            }
            lstView.Items.Add(lvItem);
        }
        #endregion
        #region LoadBelegeInList
        /// <summary>
        /// Public-facing name used by the constructor and the menu handlers. Callers must clear
        /// lstView.Items first, because loading only appends.
        /// </summary>
        private void LoadBelegeInList(bool mitZusatzFilter)
        {
            loadBelegeInList(mitZusatzFilter);
        }
        /// <summary>
        /// Replaces _dtBelege with a fresh query result and appends one list item per row in table
        /// order, which keeps the row and item indexes aligned. If adding a row throws, a message
        /// is shown and the remaining rows are not listed. A null table leaves the list empty.
        /// </summary>
        private void loadBelegeInList(bool mitZusatzFilter)
        {
            Cursor.Current = Cursors.WaitCursor;
            string strQuery = GetQuery(mitZusatzFilter);
            _dtBelege = _dbManager.GetDataTable(strQuery, "abaMdeBelege");

            if(_dtBelege != null)
            {
                try
                {
                    for (int i = 0; i < _dtBelege.Rows.Count; i++)
                    {
                        DataRow drBeleg = _dtBelege.Rows[i];
                        addSollBeleg2ListView(drBeleg);
                    }
                }
                catch(System.Exception ex)
                {
                    MessageBox.Show("addSollBeleg2ListView\n" +  ex.Message 
                                    + "\n" 
                                    + ex.StackTrace,
                                    "belnetor MDE", 
                                    MessageBoxButtons.OK, 
                                    MessageBoxIcon.Error, 
                                    MessageBoxDefaultButton.Button1);
                }
            }

            // Configuration entry 1007 selects the search mode of the input field. Its text is
            // stored in txtEingabe.Tag and must parse as an integer, since int.Parse throws
            // otherwise. Only mode 3 needs the position reference table, so it is loaded only
            // then.
            Grundlage grSollPositionSuche = _tools.Grundlage(1007);
            if(grSollPositionSuche.Exist)
            {
                txtEingabe.Tag = _tools.Grundlage(1007).Wert;
                string strSollPositionSuche = _tools.Grundlage(1007).Wert;
                int selektion = int.Parse(strSollPositionSuche);
                if(selektion == 3)
                {
                    LoadBelegePositionen();
                }
            }
            Cursor.Current = Cursors.Default;
        }
        #endregion
        #region LoadBelegePositionen
        /// <summary>
        /// Loads the position references for every Beleg that passes the same filter as the list,
        /// so that a position search can map back to a listed row.
        /// </summary>
        private void LoadBelegePositionen()
        {
            string strQuery = GetQuery2SollBelegePositionenReferenz();
            Cursor.Current = Cursors.WaitCursor;
            _dtBelegePositionenReferenz = _dbManager.GetDataTable(strQuery, "abaMdeBelegePositionen");
            Cursor.Current = Cursors.Default;
        }
        #endregion
        #region loadEinzelnenSollBeleg
        /// <summary>
        /// Auto-loads when the list holds exactly one row, unless the Belegart asks for a details
        /// preview first. The selection handler is called directly so the _aktuell key is set
        /// before sollBelegLaden reads it.
        /// </summary>
        private void loadEinzelnenSollBeleg()
        {
            if(this._belegart.MitSollBelegeDetailsVorschau)
            {
                return;
            }
            if(lstView.Items.Count != 1)
            {
                return;
            }
            lstView.Items[0].Selected = true;
            this.lstView_SelectedIndexChanged(null, null);
            sollBelegLaden();
        }
        #endregion
        #region SQL ABfragen

        #region GetQuery
        /// <summary>
        /// PPS Verladung VK and Kommissionierung use their own query chain; all other Belegarten
        /// use the Sollbeleg chain.
        /// </summary>
        private string GetQuery(bool mitZusatzFilter)
        {
            string result;
            if(_belegart.IstPpsVerladungVK || _belegart.IstKommissionierung)
            {
                result = this.GetQuery2PPSFertigungsauftrageKommissionierung(mitZusatzFilter);
            }
            else
            {
                result = this.GetQuery2SollBelege(mitZusatzFilter);
            }
            return result;
        }
        #endregion
        #region GetQuery2SollBelege
        /// <summary>
        /// Builds the WHERE conditions shared by the default queries. It keeps rows of this Mandant
        /// and Belegkennzeichen that are Sollbelege, not processed and not finished. Rows must also
        /// be unlocked or locked by this Erfasser, and free or assigned to this Erfasser. The LIKE
        /// patterns treat InBearbeitung as a comma-separated list: Erfasser "A" matches "A", "A,B",
        /// "B,A,C" and "B,A".
        /// </summary>
        private string GetQueryFilter2SollBelege()
        {
            string strFilter = string.Empty;          
                        
            strFilter = " abaMDEBelege.Mandant = " + _mandant.MandantID.ToString() 
                    + " AND (abaMDEBelege.IstSollBeleg = -1) " 
                    + " AND ((abaMDEBelege.SperrStatus = 0)" 
                    + " OR (abaMDEBelege.SperrStatus = 1 AND abaMDEBelege.InBearbeitung = " + Tools.Str2Sql(this._dbManager.Konfiguration.Settings.Erfasser)+ "))" 
                    + " AND (abaMDEBelege.IstVerarbeitet <> -1)" 
                    + " AND (abaMDEBelege.IstBearbeitet <> -1)" 
                    + " AND (abaMDEBelege.MdeBelegkennzeichen = " + Tools.Str2Sql(_belegart.Kennzeichen) + ")" 
                    + " AND (abaMDEBelege.InBearbeitung IS NULL " 
                    + " OR abaMDEBelege.InBearbeitung = '' " 
                    + " OR (  abaMDEBelege.InBearbeitung = " + Tools.Str2Sql(this._dbManager.Konfiguration.Settings.Erfasser)+ " " 
                    + " OR abaMDEBelege.InBearbeitung = " + Tools.Str2Sql(this._dbManager.Konfiguration.Settings.Erfasser)+ " " 
                    + " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql(this._dbManager.Konfiguration.Settings.Erfasser +",%")+ " " 
                    + " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql("%," + this._dbManager.Konfiguration.Settings.Erfasser +",%")+ " " 
                    + " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql("%," + this._dbManager.Konfiguration.Settings.Erfasser)+ " " 
                    + " )) ";
            
            return strFilter;
        }
        
        /// <summary>
        /// Picks the query by precedence. With the additional filter: its configuration entry, then
        /// the SelektionSollBelege entry if the id is not 0, then entry 1008, then the built-in
        /// query. Without it, the first step is skipped. Configured texts are format strings: {0}
        /// gets the MandantID, {1} the MachineID wrapped in percent signs (for example MachineID
        /// "X" gives "%X%") and {2} the Belegkennzeichen, the last two passed through
        /// Tools.Str2Sql.
        /// </summary>
        private string GetQuery2SollBelege(bool mitZusatzFilter)
        {
            string query;
            int id_SQLAbfrage = _session.aktuellerBeleg.Belegart.SelektionSollBelege;
            int id_SQLZusatzFilter = _session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter;
            
            if(mitZusatzFilter == true)
            {
                if(_tools.Grundlage(id_SQLZusatzFilter).Exist)
                {
                    query = string.Format(_tools.Grundlage(id_SQLZusatzFilter).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                }
                else
                {
                    if(id_SQLAbfrage != 0 && _tools.Grundlage(id_SQLAbfrage).Exist)
                    {
                        query = string.Format(_tools.Grundlage(id_SQLAbfrage).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                    }
                    else
                    {
                        if(_tools.Grundlage(1008).Exist)
                        {
                            query = string.Format(_tools.Grundlage(1008).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                        }
                        else
                        {
                            // Built-in fallback: Belege joined to KHKKontokorrent for the display
                            // Matchcode, falling back to the Beleg's own Matchcode when no account
                            // matches, and ordered by Referenznummer.
                            string strQuery = "SELECT abaMDEBelege.Mandant ,abaMDEBelege.MachineID ,abaMDEBelege.SessionID ,abaMDEBelege.MdeBelID ,abaMDEBelege.ReferenzBelID ,abaMDEBelege.Referenznummer ,abaMDEBelege.Liefertermin ,abaMDEBelege.VorgangID ,abaMDEBelege.FABelID ,abaMDEBelege.BelIdKHK ,abaMDEBelege.Projektnummer ,abaMDEBelege.ProjektMatchcode ,abaMDEBelege.Bestellnummer ,abaMDEBelege.FarbeID ,COALESCE(KHKKontokorrent.Matchcode, abaMDEBelege.Matchcode) as Matchcode " 
                                            + "FROM abaMDEBelege " 
                                            + "LEFT JOIN KHKKontokorrent ON (abaMDEBelege.Mandant = KHKKontokorrent.Mandant AND KHKKontokorrent.Kto = abaMDEBelege.Empfaenger)";

                            string strFilter = " WHERE" + GetQueryFilter2SollBelege();
                            strFilter = strFilter + " ORDER BY abaMDEBelege.Referenznummer,KHKKontokorrent.Matchcode";
                            query = strQuery + strFilter;
                        }
                    }
                }
            }
            else
            {
                if(id_SQLAbfrage != 0 && _tools.Grundlage(id_SQLAbfrage).Exist)
                {
                    query = string.Format(_tools.Grundlage(id_SQLAbfrage).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                }
                else
                {
                    if(_tools.Grundlage(1008).Exist)
                    {
                        query = string.Format(_tools.Grundlage(1008).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                    }
                    else
                    {
                        string strQuery = "SELECT abaMDEBelege.Mandant ,abaMDEBelege.MachineID ,abaMDEBelege.SessionID ,abaMDEBelege.MdeBelID ,abaMDEBelege.ReferenzBelID ,abaMDEBelege.Referenznummer ,abaMDEBelege.Liefertermin ,abaMDEBelege.VorgangID ,abaMDEBelege.FABelID ,abaMDEBelege.BelIdKHK ,abaMDEBelege.Projektnummer ,abaMDEBelege.ProjektMatchcode ,abaMDEBelege.Bestellnummer ,abaMDEBelege.FarbeID ,COALESCE(KHKKontokorrent.Matchcode, abaMDEBelege.Matchcode) as Matchcode " 
                                            + "FROM abaMDEBelege " 
                                            + "LEFT JOIN KHKKontokorrent ON (abaMDEBelege.Mandant = KHKKontokorrent.Mandant AND KHKKontokorrent.Kto = abaMDEBelege.Empfaenger)";
                       
                        string strFilter = " WHERE" + GetQueryFilter2SollBelege();
                        strFilter = strFilter + " ORDER BY abaMDEBelege.Referenznummer,KHKKontokorrent.Matchcode";
                        query = strQuery + strFilter;
                    }
                }
            }
            return query;
        }
        #endregion
        #region GetQuery2PPSFertigungsauftrageKommissionierung
        /// <summary>
        /// Same precedence as GetQuery2SollBelege but with entry 1009 as the configured default.
        /// The built-in query also returns Endtermin and FaBelId, which the selection handler reads
        /// for PPS Verladung VK.
        /// </summary>
        private string GetQuery2PPSFertigungsauftrageKommissionierung(bool mitZusatzFilter)
        {
            string query;
            int id_SQLZusatzFilter = _session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter;

            if(mitZusatzFilter == true)
            {
                if(_tools.Grundlage(id_SQLZusatzFilter).Exist)
                {
                    query = string.Format(_tools.Grundlage(id_SQLZusatzFilter).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                }
                else
                {
                    if(_tools.Grundlage(1009).Exist)
                    {
                        query = string.Format(_tools.Grundlage(1009).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                    }
                    else
                    {
                        string strQuery = "SELECT Mandant ,MachineID ,SessionID ,MdeBelID ,ReferenzBelID ,VorgangID ,Referenznummer ,Liefertermin ,FaBelId ,BelIdKHK ,Projektnummer ,ProjektMatchcode ,Bestellnummer ,Endtermin ,FarbeID ,Matchcode " 
                                            + "FROM abaMDEBelege"; 
                        string strFilter = " WHERE " + GetQueryFilter2SollBelege();
                        strFilter = strFilter + " ORDER BY abaMDEBelege.ReferenzBelID,abaMDEBelege.FABelID ,abaMDEBelege.BelIdKHK,abaMDEBelege.Projektnummer ,abaMDEBelege.ProjektMatchcode,abaMDEBelege.Referenznummer,abaMDEBelege.Bestellnummer";
                        query = strQuery + strFilter;
                    }
                }
            }
            else
            {
                if(_tools.Grundlage(1009).Exist)
                {
                    query = string.Format(_tools.Grundlage(1009).Wert, _mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
                }
                else
                {
                    string strQuery = "SELECT Mandant ,MachineID ,SessionID ,MdeBelID ,ReferenzBelID ,VorgangID ,Referenznummer ,Liefertermin ,FaBelId ,BelIdKHK ,Projektnummer ,ProjektMatchcode ,Bestellnummer ,Endtermin ,FarbeID ,Matchcode " 
                                        + "FROM abaMDEBelege"; 
                    string strFilter = " WHERE " + GetQueryFilter2SollBelege();
                    strFilter = strFilter + " ORDER BY abaMDEBelege.ReferenzBelID,abaMDEBelege.FABelID ,abaMDEBelege.BelIdKHK,abaMDEBelege.Projektnummer ,abaMDEBelege.ProjektMatchcode,abaMDEBelege.Referenznummer,abaMDEBelege.Bestellnummer";
                    query = strQuery + strFilter;
                }
            }
            return query;
        }
        #endregion
        #region GetQuery2SollBelegePositionenReferenz
        /// <summary>
        /// Selects the position references of all Belege passing the shared filter. The INNER JOIN
        /// on the four-part key (Mandant, MachineID, SessionID, MdeBelID) restricts them to listed
        /// Belege, and rows come sorted by that key and MdeBelPosID.
        /// </summary>
        private string GetQuery2SollBelegePositionenReferenz()
        {
            string strQuery = "SELECT abaMdeBelegePositionenReferenz.Mandant ,abaMdeBelegePositionenReferenz.MachineID ,abaMdeBelegePositionenReferenz.SessionID ,abaMdeBelegePositionenReferenz.MdeBelID ,abaMdeBelegePositionenReferenz.MdeBelPosID ,abaMdeBelegePositionenReferenz.ReferenzBelPosID " 
                            +"FROM abaMdeBelegePositionenReferenz " 
                            +"INNER JOIN abaMdeBelege ON ( abaMdeBelege.Mandant = abaMdeBelegePositionenReferenz.Mandant " 
                            +"AND abaMdeBelege.MachineID = abaMdeBelegePositionenReferenz.MachineID "
                            +"AND abaMdeBelege.SessionID = abaMdeBelegePositionenReferenz.SessionID "
                            +"AND abaMdeBelege.MdeBelID = abaMdeBelegePositionenReferenz.MdeBelID )";
            string strFilter = " WHERE " + GetQueryFilter2SollBelege();                     
            strFilter = strFilter + " ORDER BY abaMdeBelegePositionenReferenz.Mandant ,abaMdeBelegePositionenReferenz.MachineID ,abaMdeBelegePositionenReferenz.SessionID ,abaMdeBelegePositionenReferenz.MdeBelID ,abaMdeBelegePositionenReferenz.MdeBelPosID";
            strQuery = strQuery + strFilter;
            return strQuery;
        }
        #endregion
        #endregion
        #region Sollbeleg IstGespert
        /// <summary>
        /// Sets cancel to true when the loaded Beleg must not be taken. The checks run in order: no
        /// lock mode accepts at once; offline or missing data cancels silently. A missing row, a
        /// set SperrStatus, IstBearbeitet of -1 or IstVerarbeitet of -1 cancel with a message.
        /// Otherwise the InBearbeitung owner decides. The data is read from the Sollbeleg field,
        /// which sollBelegLaden sets to the same object it passes in.
        /// </summary>
        private void IstSollBelegGespert(SollBeleg sollBeleg, ref bool cancel)
        {
            cancel = false;
            
            if(sollBeleg.Belegart.SollbelegSperrModus == (int)belnetor.MDE.Device.App.Sollbeleg.EnumSollbelegSperrmodus.keine_Sperrung)
            {
                return;
            }
            if(!_dbManager.Konfiguration.Settings.Online)
            {
                cancel = true;
                return;
            }
            
            if(Sollbeleg.dsSollBelegDataSource == null)
            {
                cancel = true;
                return;
            }
            DataTable dtSollBeleg = Sollbeleg.dsSollBelegDataSource.Tables[0];
            if(dtSollBeleg.Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5162);
                cancel = true;
                return;
            }
            short istBearbeitet = dtSollBeleg.Rows[0].IsNull("IstBearbeitet") ? (short)0 : (short)dtSollBeleg.Rows[0]["IstBearbeitet"];
            short IstVerarbeitet = dtSollBeleg.Rows[0].IsNull("IstVerarbeitet") ? (short)0 : (short)dtSollBeleg.Rows[0]["IstVerarbeitet"];
            short sperrStatus = dtSollBeleg.Rows[0].IsNull("SperrStatus") ? (short)0 : (short)dtSollBeleg.Rows[0]["SperrStatus"];
            if(sperrStatus != 0)
            {
                Messages.ZeigeMeldung(5163);
                cancel = true;
                return;
            }
            if(istBearbeitet == -1)
            {
                Messages.ZeigeMeldung(5177);
                cancel = true;
                return;
            }
            if(IstVerarbeitet == -1)
            {
                Messages.ZeigeMeldung(5178);
                cancel = true;
                return;
            }
            // Accepts an empty owner, an owner equal to this Erfasser or to "{Erfasser}", or an
            // owner text that contains the Erfasser and is not the MachineID. For example, with
            // Erfasser "A", owner "B,A" is accepted and owner "B" is rejected with a message.
            string erfasserOld = dtSollBeleg.Rows[0].IsNull("InBearbeitung") ? string.Empty : (string)dtSollBeleg.Rows[0]["InBearbeitung"];
            if(erfasserOld == string.Empty)
            {
                return;
            }
            if(erfasserOld == this._dbManager.Konfiguration.Settings.Erfasser)
            {
                return;
            }
            if(erfasserOld == "{" + this._dbManager.Konfiguration.Settings.Erfasser + "}")
            {
                return;
            }
            if(erfasserOld != this._dbManager.Konfiguration.MachineID && erfasserOld.IndexOf(this._dbManager.Konfiguration.Settings.Erfasser) != -1)
            {
                return;
            }

            Messages.ZeigeMeldung(5163);
            cancel = true;
        }
        #endregion
        #region SollBelegSuche
        /// <summary>
        /// Optional server-side lookup, used only when online and when the Belegart names a search
        /// procedure. The procedure gets Mandant, MachineID, Belegkennzeichen and the typed text.
        /// The MdeBelID of the first result row (read as Int64) is then selected in the local list
        /// through the id overload of suchenSollBeleg.
        /// </summary>
        private void suchenSollBelegOnlineMitEigenschaft(string eingabe)
        {
            if(!this._dbManager.Konfiguration.Settings.Online)
            {
                return;
            }
            if(_session.aktuellerBeleg.Belegart.SollBelegSuche == string.Empty)
            {
                return;
            }
            
            Cursor.Current = Cursors.WaitCursor;
            // Lets the wait cursor appear before the blocking procedure call.
            Application.DoEvents();
                        
            DataSet ds = new DataSet("SollBeleg");
            List<SqlParameter> parameters = new List<SqlParameter>();
            
            SqlParameter spMandant = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            spMandant.Value = this._mandant.MandantID;
            parameters.Add(spMandant);

            SqlParameter spMachineID = new SqlParameter("@MachineID", SqlDbType.NVarChar);
            spMachineID.Value = this._dbManager.Konfiguration.MachineID;
            parameters.Add(spMachineID);

            SqlParameter spMdeBelegkennzeichen = new SqlParameter("@MdeBelegkennzeichen", SqlDbType.NVarChar);
            spMdeBelegkennzeichen.Value = this._session.aktuellerBeleg.Belegart.Kennzeichen;
            parameters.Add(spMdeBelegkennzeichen);
            
            SqlParameter spParameter = new SqlParameter("@Parameter", SqlDbType.NVarChar);
            spParameter.Value = eingabe;
            parameters.Add(spParameter);            
            
            string procedureName = this._session.aktuellerBeleg.Belegart.SollBelegSuche;
            ds = _dbManager.ExecuteProcedure(procedureName, parameters);
            
            Cursor.Current = Cursors.Default;
            if(ds == null)
            {
                return;
            }
            ds.DataSetName = "SollBeleg";
            if(ds.Tables.Count == 0)
            {
                return;
            }
            if(ds.Tables[0].Rows.Count == 0)
            {
                return;
            }
            Int64 id = (Int64)ds.Tables[0].Rows[0]["MdeBelID"];
            this.suchenSollBeleg(string.Empty, string.Empty, id);
        }
        /// <summary>
        /// Entry point for typed or scanned input. It clears the current selection so the later
        /// check can tell whether a search selected a row, then tries the server lookup first. Only
        /// if that left no single selection does it fall back to a local search mode chosen by
        /// entry 1007.
        /// </summary>
        private void suchenSollBeleg(string eingabe)
        {
            if(lstView.SelectedIndices.Count > 0)
            {
                int index = lstView.SelectedIndices[0];
                this.lstView.Items[index].Selected = false;
                this.lstView.Update();
            }
            
            suchenSollBelegOnlineMitEigenschaft(eingabe);
            if(lstView.SelectedIndices.Count == 1)
            {
                return;
            }
            
            // Mode 1, or a missing entry, matches the input against several fields; mode 2 matches
            // Referenznummer only; mode 3 treats the input as a position id. Any other mode value
            // does nothing further.
            Grundlage grSollPositionSuche = _tools.Grundlage(1007);
            if(grSollPositionSuche.Exist)
            {
                int selektion = int.Parse(_tools.Grundlage(1007).Wert);
                if(selektion == 1)
                {
                    suchenSollBeleg(eingabe, string.Empty, 0);
                    return;
                }
                if(selektion == 2)
                {
                    suchenSollBeleg(string.Empty, eingabe, 0);
                    return;
                }
                if(selektion == 3)
                {
                    // In mode 3, a non-numeric input makes int.Parse throw and shows message 407.
                    // The catch also covers any exception raised while the position search loads a
                    // Beleg.
                    try
                    {
                        int mdeBelPosID = int.Parse(eingabe);
                        suchenSollBelegPosition(mdeBelPosID);                        
                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                    }
                    return;
                }
            }
            else
            {
                suchenSollBeleg(eingabe, string.Empty, 0);
            }
        }
        /// <summary>
        /// Scans _dtBelege and loads the first matching row, selecting the list item with the same
        /// index. Only one criterion is used: a non-empty eingabe wins, then a non-empty
        /// referenznummer, then a non-zero mdeBelID. With none of them set nothing matches and no
        /// message appears.
        /// </summary>
        private void suchenSollBeleg(string eingabe, string referenznummer, long mdeBelID)
        {            
            int iEingabe = 0;
            bool gefunden = false;
            string sEingabe = "";

            if(_dtBelege == null || _dtBelege.Rows.Count == 0)
            {
                ((System.Windows.Forms.TextBox)this.txtEingabe).Text = "";
                return;
            }
            Cursor.Current = Cursors.WaitCursor;
            for(int i = 0; _dtBelege.Rows.Count > i; i++)
            {
                DataRow drBeleg = _dtBelege.Rows[i];
                try
                {
                    // eingabe is compared with VorgangID, FaBelId, Referenznummer and MdeBelID in
                    // that order; numbers are compared as text. Referenznummer ignores case, so
                    // input "ab12" finds "AB12".
                    if(eingabe != string.Empty)
                    {
                        iEingabe = drBeleg.IsNull("VorgangID") ? 0 : (int)drBeleg["VorgangID"];
                        if(iEingabe.ToString() == eingabe)
                        {
                            gefunden = true;
                        }
                        if(gefunden == false)
                        {
                            iEingabe = drBeleg.IsNull("FaBelId") ? 0 : (int)drBeleg["FaBelId"];
                            if(iEingabe.ToString() == eingabe)
                            {
                                gefunden = true;
                            }
                        }
                        if(gefunden == false)
                        {
                            sEingabe = drBeleg.IsNull("Referenznummer") ? "" : (string)drBeleg["Referenznummer"];
                            if(sEingabe.ToUpper() == eingabe.ToUpper())
                            {
                                gefunden = true;
                            }
                        }
                        if(gefunden == false)
                        {
                            Int64 lEingabe = drBeleg.IsNull("MdeBelID") ? 0 : (Int64)drBeleg["MdeBelID"];
                            if(lEingabe.ToString() == eingabe)
                            {
                                gefunden = true;
                            }
                        }
                    }
                    else if(referenznummer != null  && referenznummer != string.Empty)
                    {
                        sEingabe = drBeleg.IsNull("Referenznummer") ? "" : (string)drBeleg["Referenznummer"];
                        if(sEingabe.ToUpper() == referenznummer.ToUpper())
                        {
                            gefunden = true;
                        }
                    }
                    else if(mdeBelID != 0)
                    {
                        Int64 belID = drBeleg.IsNull("MdeBelID") ? 0 : (Int64)drBeleg["MdeBelID"];
                        if(belID == mdeBelID)
                        {
                            gefunden = true;
                        }
                    }
                    // On a match the row is selected, the key fields are updated directly, pending
                    // UI events are processed and the Beleg is loaded; the scan then stops at this
                    // first hit.
                    if(gefunden)
                    {
                        this.lstView.Items[i].Selected = true;
                        this.lstView_SelectedIndexChanged(null, null);
                        Application.DoEvents();
                        sollBelegLaden();                        
                        break;
                    }
                }
                catch
                {
                    this.Sollbeleg = null;
                    if(gefunden)
                    {
                        break;
                    }
                }
            }
            Cursor.Current = Cursors.Default;
            
            // The input field is always cleared. A not-found message appears only for text or
            // Referenznummer searches, so a failed server-side id lookup stays silent and the
            // caller's local search can follow.
            txtEingabe.Text = "";
            if(!gefunden)
            {
                if(eingabe != string.Empty)
                {
                    Messages.ZeigeMeldung(5141, "VorgangID,FaBelId,Referenznummer: '" + eingabe + "'|");
                }
                else if(referenznummer != null  && referenznummer != string.Empty)
                {
                    Messages.ZeigeMeldung(5141, "Referenznummer " + referenznummer + "|");
                }
                txtEingabe.Focus();
            }
        }
        /// <summary>
        /// Finds the first reference row whose ReferenzBelPosID equals the input, and takes its
        /// four-part Beleg key. It then looks for the listed row with the same key and loads it.
        /// When no reference matches, a message is shown; when the reference matches but the Beleg
        /// is not listed, nothing happens.
        /// </summary>
        private void suchenSollBelegPosition(int mdeBelPosId)
        {
            bool gefunden = false;
            short mandant = 0;
            string machineID = string.Empty;
            int sessionID = 0;
            Int64 mdeBelID = -1;
            if(_dtBelegePositionenReferenz.Rows.Count == 0)
            {
                this.txtEingabe.Text = "";
                return;
            }
            DataRow drBelegePositionenReferenz = null;
            for(int i = 0; _dtBelegePositionenReferenz.Rows.Count > i; i++)
            {
                drBelegePositionenReferenz = _dtBelegePositionenReferenz.Rows[i];
                if((int)drBelegePositionenReferenz["ReferenzBelPosID"] == mdeBelPosId)
                {
                    mandant = (short)drBelegePositionenReferenz["Mandant"];
                    machineID = (string)drBelegePositionenReferenz["MachineID"];
                    sessionID = (int)drBelegePositionenReferenz["SessionID"];
                    mdeBelID = (Int64)drBelegePositionenReferenz["MdeBelID"];
                    gefunden = true;
                    break;
                }
            }
            this.txtEingabe.Text = "";
            
            if(gefunden)
            {
                int indexBeleg = -1;
                for(int i = 0; i < _dtBelege.Rows.Count; i++)
                {
                    // The column casts assume Mandant is smallint, SessionID int and MdeBelID
                    // bigint, matching the types read from the reference table above.
                    if(   (short)_dtBelege.Rows[i]["Mandant"] == mandant
                       && (string)_dtBelege.Rows[i]["MachineID"] == machineID
                       && (int)_dtBelege.Rows[i]["SessionID"] == sessionID
                       && (Int64)_dtBelege.Rows[i]["MdeBelID"] == mdeBelID)
                    {
                        indexBeleg = i;
                        break;
                    }
                }
                if(indexBeleg >= 0)
                {
                    this.lstView.Items[indexBeleg].Selected = true;
                    this.lstView_SelectedIndexChanged(null, null);
                    Application.DoEvents();
                    sollBelegLaden();
                }
            }
            else
            {
                Messages.ZeigeMeldung(5141, "BelegPositionID " + mdeBelPosId.ToString() + "|");
                txtEingabe.Focus();
            }
        }              
        #endregion
        #region SollBeleg
        /// <summary>
        /// Loads the selected Beleg and decides whether the dialog can close with OK. On every
        /// rejection or error, both _session.Sollbeleg and Sollbeleg are set to null before
        /// returning, so the caller never sees a half-checked object. DialogResult becomes OK only
        /// after every check and the session copy have passed.
        /// </summary>
        private void sollBelegLaden()
        {
            if(this._aktuellBelID == 0)
            {
                Messages.ZeigeMeldung(5035);
                return;
            }
            // A fresh Sollbeleg is created on each attempt so nothing from an earlier selection
            // carries over.
            this.Sollbeleg = null;
            this.InitializeSollbeleg();
            DialogResult gewaehlt = DialogResult.None;
            string strMessage = string.Empty;
            bool cancel = false;
            try
            {
                Sollbeleg.ReadBeleg(_aktuellMachineID, _aktuellSessionID, _aktuellBelID);
            }
            catch(System.Exception ex)
            {
                MessageBox.Show(ex.Message, "belnetor MDE", 
                                MessageBoxButtons.OK, MessageBoxIcon.Warning, 
                                MessageBoxDefaultButton.Button1);
                _session.Sollbeleg = null;
                Sollbeleg = null;
                return;
            }
            try
            {
                // Belegart must be set before the lock check, because IstSollBelegGespert reads
                // the lock mode from it.
                Sollbeleg.Belegart = _session.Belegart;
                IstSollBelegGespert(Sollbeleg, ref cancel);
            }
            catch(System.Exception ex)
            {
                MessageBox.Show(ex.Message, "belnetor MDE", 
                                MessageBoxButtons.OK, MessageBoxIcon.Warning, 
                                MessageBoxDefaultButton.Button1);
                _session.Sollbeleg = null;
                Sollbeleg = null;
                string message = "frmAuswahlSollbelege.sollBelegLaden - " + ex.Message + "\n" +
                                 " Exception.StackTrace-" + ex.StackTrace;
                Log.Save(message);
                return;
            } 
            if(cancel)
            {
                _session.Sollbeleg = null;
                Sollbeleg = null;
                return;
            }
            // With a positions preview, cancelling that dialog releases the lock again before
            // dropping the object.
            if(_belegart.MitSollBelegPositionenDetailsVorschau)
            {
                Cursor.Current = Cursors.WaitCursor;
                gewaehlt = Sollbeleg.OpenBelegdetailsForm();
                Cursor.Current = Cursors.Default;
                if(gewaehlt == DialogResult.Cancel)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    Sollbeleg.BelegEntsperren();
                    Cursor.Current = Cursors.Default;
                    _session.Sollbeleg = null;
                    Sollbeleg = null;
                    return;
                }
            }
            // Outside desktop Windows, an already initialized Beleg goes through the DCM hook with
            // connection, Erfasser, Mandant, ReferenzBelID and the VK flag. An exception reported
            // by the hook, or a cancel, rejects the Beleg.
            if(Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                if(Sollbeleg.IsInitialize)
                {
                    DcmContextSollBeleg dcmContext = new DcmContextSollBeleg(DCMDefinitionList.NONE,
                                        this._dbManager.GetServerConnectionString(),
                                        this._mandant.Erfasser,
                                        this._mandant.MandantID,
                                        Sollbeleg.ReferenzBelID,
                                        Sollbeleg.Belegart.IstVKBeleg);
                    DcmManager.Instance.ExecuteDcm(dcmContext);
                    if(dcmContext.Exception != null)
                    {
                        MessageBox.Show(dcmContext.Exception.Message, "belnetor MDE",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning,
                                        MessageBoxDefaultButton.Button1);
                        _session.Sollbeleg = null;
                        Sollbeleg = null;
                        return;
                    }
                    Sollbeleg.IsInitialize = (dcmContext.Cancel ? false : true);
                    if(dcmContext.Cancel)
                    {
                        _session.Sollbeleg = null;
                        Sollbeleg = null;
                        return;
                    }
                }
            }
            // Whatever initialization path ran, a Beleg that is still not initialized is rejected
            // with a message naming its MdeBelID.
            if(!Sollbeleg.IsInitialize)
            {
                Messages.ZeigeMeldung(5037, this._aktuellBelID.ToString());
                _session.Sollbeleg = null;
                Sollbeleg = null;
                return;
            }
            // Position validation happens after all lock and hook checks, so its message is shown
            // only for a Beleg that could otherwise be taken.
            Sollbeleg.ValidateSollPositionen(out strMessage, ref cancel);
            if(cancel)
            {
                MessageBox.Show(strMessage, "MDE Belege", 
                                MessageBoxButtons.OK, MessageBoxIcon.Warning, 
                                MessageBoxDefaultButton.Button1);
                _session.Sollbeleg = null;
                Sollbeleg = null;
                return;
            }
            
            // The Sollbeleg values are copied into the session only now, after every rejection
            // path; the memo dialog and the suggestion setup afterwards work on the updated
            // current Beleg.
            this._session.CopyValues();
            if(string.IsNullOrEmpty(Sollbeleg.Memo) == false || this._belegart.MitDialogBelegMemo == 1)
            {
                _session.aktuellerBeleg.OpenMemoDialog();
            }
            // Suggested positions are prepared only when the Belegart asks for them and the online
            // setting is on.
            if(this._belegart.VorschlagSollPosition != 0 && _dbManager.Konfiguration.Settings.Online)
            {
                Sollbeleg.InitSollBelegZuVorschlagPosition(this._session.aktuellerBeleg);
            }
            ActivityLog.SollBeleg(Sollbeleg);
            this.DialogResult = DialogResult.OK;
        }
        #endregion

        #region CaptionsInit
        /// <summary>
        /// Localized captions for the form title and the refresh menu item; the constructor
        /// replaces the title afterwards.
        /// </summary>
        private void CaptionsInit()
        {            
            this.Text = Strings.String("*", 243).String;
            menuAktualisieren.Text = Strings.String("*", 84).String;
        }
        #endregion
        
        #region Events
        /// <summary>
        /// Starts a search only on Enter (carriage return) and only for non-empty input. Leading
        /// and trailing blanks are trimmed before searching.
        /// </summary>
        private void txtScanFeld_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if(e.KeyChar != '\r')
            {
                return;
            }
            if(this.txtEingabe.Text == null)
            {
                return;
            }
            if(this.txtEingabe.Text == string.Empty)
            {
                return;
            }
            this.suchenSollBeleg(this.txtEingabe.Text.Trim());
        }
        #endregion
        #region ok
        /// <summary>
        /// Skips loading when a Beleg was already accepted, for example by the auto-load in the
        /// constructor. Otherwise it loads the current selection, showing any exception and
        /// clearing Sollbeleg.
        /// </summary>
        private void ok()
        {
            if(this.DialogResult == DialogResult.OK)
            {
                return;
            }
            try
            {
                sollBelegLaden();
            }
            catch(System.Exception ex)
            {
                MessageBox.Show(ex.Message, "belnetor MDE", 
                                MessageBoxButtons.OK, MessageBoxIcon.Warning, 
                                MessageBoxDefaultButton.Button1);
                this.Sollbeleg = null;
            }
        }
        #endregion
        
        #region lstView Ereignisse
        /// <summary>
        /// Maps the single selected list index to the row of _dtBelege at the same index and stores
        /// its key. Zero or several selected items reset the key to 0 and blank the value labels,
        /// which makes sollBelegLaden refuse. A null date shows as the default DateTime in the
        /// configured format.
        /// </summary>
        private void lstView_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if(lstView.SelectedIndices.Count > 1 || lstView.SelectedIndices.Count == 0)
            {
                _aktuellBelID = 0;
                this.lbl11.Text = "";
                this.lbl22.Text = "";
                this.lbl33.Text = "";
                return;
            }
            int n = lstView.SelectedIndices[0];
            if(_dtBelege.Rows.Count == 0 || n > _dtBelege.Rows.Count)
            {
                return;
            }
            #region Datenzeile
            DataRow drBeleg = _dtBelege.Rows[n];
            _aktuellMachineID = drBeleg.IsNull("MachineID") ? "" : (string)drBeleg["MachineID"];
            _aktuellSessionID = drBeleg.IsNull("SessionID") ? 0 : (int)drBeleg["SessionID"];
            _aktuellBelID = drBeleg.IsNull("MdeBelID") ? 0 : (Int64)drBeleg["MdeBelID"];
            _aktuellReferenzBelID = drBeleg.IsNull("ReferenzBelID") ? 0 : (int)drBeleg["ReferenzBelID"];
            #endregion
            #region Ausgabe
            // PPS Verladung VK shows FaBelId, Endtermin and ProjektMatchcode, which only its query
            // chain returns; all other kinds show Referenznummer, Liefertermin and Matchcode.
            if(_belegart.IstPpsVerladungVK)
            {
                DateTime endterminDate = drBeleg.IsNull("Endtermin") ? new DateTime() : (DateTime)drBeleg["Endtermin"];
                int iProjekt = drBeleg.IsNull("FaBelId") ? 0 : (int)drBeleg["FaBelId"];
                this.lbl11.Text = iProjekt.ToString();
                this.lbl22.Text = endterminDate.ToString(belnetor.MDE.Device.App.Common.Tools.CurrentDateFormat);
                this.lbl33.Text = drBeleg.IsNull("ProjektMatchcode") ? "" : (string)drBeleg["ProjektMatchcode"];
                return;
            }
            DateTime refNummerDate = drBeleg.IsNull("Liefertermin") ? new DateTime() : (DateTime)drBeleg["Liefertermin"];
            this.lbl11.Text = drBeleg.IsNull("Referenznummer") ? "" : (string)drBeleg["Referenznummer"];
            this.lbl22.Text = refNummerDate.ToString(belnetor.MDE.Device.App.Common.Tools.CurrentDateFormat);
            this.lbl33.Text = drBeleg.IsNull("Matchcode") ? "" : (string)drBeleg["Matchcode"];
            #endregion
        }
        #endregion
        #region Menu-Ereignisse
        /// <summary>
        /// Clears only the items (the columns stay) and reloads with the additional filter.
        /// </summary>
        private void menuAktualisieren_Click(object sender, System.EventArgs e)
        {
            lstView.Items.Clear();
            LoadBelegeInList(true);
        }
        /// <summary>
        /// Reloads without the additional filter; the constructor enables this menu only when that
        /// filter entry exists.
        /// </summary>
        private void menuAlleFreigaben_Click(object sender, System.EventArgs e)
        {
            lstView.Items.Clear();
            LoadBelegeInList(false);
        }        
        #endregion
        #region Form Events
        /// <summary>
        /// Remembers the position for the next activated form. On desktop Windows it also registers
        /// this form as FormParent so the next activated form can hide it.
        /// </summary>
        private void frmAuswahlSollbelege_Deactivate(object sender, System.EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;
            if(Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }
        /// <summary>
        /// Restores the shared position. On desktop Windows it hides a different registered parent
        /// form, so only one form shows at a time.
        /// </summary>
        private void frmAuswahlSollbelege_Activated(object sender, System.EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;
            
            if(Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
            {
                Konfigurator.FormParent.Visible = false;
            }
        }
        /// <summary>
        /// On desktop Windows every resize is reset to the configured size; other platforms keep
        /// what the system sets.
        /// </summary>
        private void frmAuswahlSollbelege_Resize(object sender, System.EventArgs e)
        {
            if(Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }
            this.Size =  Konfigurator.FormSize;
        }
        #endregion
        #region PictureButton Events
        /// <summary>
        /// Loads the selected Beleg; success sets DialogResult to OK, which closes a form shown
        /// with ShowDialog.
        /// </summary>
        void imgOK_Click(object sender, System.EventArgs e)
        {
            this.ok();
        }
        void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }
        void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        /// <summary>
        /// Closes a form shown with ShowDialog with Cancel; Sollbeleg keeps whatever the last load
        /// attempt left in it.
        /// </summary>
        void imgAbbrechen_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }
        void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }
        void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }
        #endregion
        #endregion
    }
}
