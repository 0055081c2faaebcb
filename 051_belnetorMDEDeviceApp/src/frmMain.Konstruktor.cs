/*
 * Sets up the main form and holds the helpers it shares across its panels. The constructor wires
 * the configuration, database manager and engine, loads the language resources and captions, and
 * colours and titles the form from per-Mandant values read through the database manager. It then
 * scales the form and shows the login panel. The login routine opens the database, reloads the
 * configuration and repeats the colour and title lookups so they match the loaded settings. One
 * click handler serves all document-type images, filtering types by group and by include and
 * exclude code lists. Navigation helpers move the current position through the document's position
 * list, or through the sub-position list of its ResourcePosition, keeping the IstSollBeleg
 * reference in step.
 */
namespace belnetor.MDE.Device.App
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using System.Data.SqlServerCe;
    using System.Drawing;
    using System.IO;
    using System.Threading;
    using System.Reflection;
    using System.Text;
    using System.Data;
    using static belnetor.MDE.Device.App.Konfigurator;

    /// <summary>
    /// Das Hauptfenster des Systems
    /// </summary>
    public partial class frmMain : System.Windows.Forms.Form
    {
        private string _benutzer = string.Empty;
        private string _nveCaption = string.Empty;
        private string _artikelCaption = string.Empty;

        #region Properties
        /// <summary>
        /// Each of these four properties looks up its caption once and caches it in the backing
        /// field. The cache test is against string.Empty, so a lookup that returns an empty string
        /// is repeated on every access.
        /// </summary>
        private string bezeichnungArtikel
        {
            get
            {
                if (_bezeichnungArtikel == string.Empty)
                {
                    _bezeichnungArtikel = Strings.String("*", 194).String;
                }
                return _bezeichnungArtikel;
            }
        }
        private string bezeichnungVE
        {
            get
            {
                if (_bezeichnungVE == string.Empty)
                {
                    _bezeichnungVE = Strings.String("*", 7).String;
                }
                return _bezeichnungVE;
            }
        }
        private string bezeichnungFMArtikel
        {
            get 
            {
                if (_bezeichnungFMArtikel == string.Empty)
                {
                    _bezeichnungFMArtikel = Strings.String("*", 347).String;
                }
                return _bezeichnungFMArtikel;
            }
        }
        private string bezeichnungMAArtVE
        { 
            get
            {
                if (_bezeichnungMAArtVE == string.Empty)
                {
                    _bezeichnungMAArtVE = Strings.String("*", 348).String;
                }
                return _bezeichnungMAArtVE;
            }
        }

        /// <summary>
        /// All backing fields start as string.Empty, which the properties above read as "not loaded
        /// yet".
        /// </summary>
        private string _bezeichnungArtikel = string.Empty ;
        private string _bezeichnungVE = string.Empty;
        private string _bezeichnungFMArtikel = string.Empty;
        private string _bezeichnungFMVE = string.Empty;
        private string _bezeichnungMAArtVE = string.Empty;

        #endregion

        #region Constructor

        private System.Collections.Generic.Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private System.Collections.Generic.Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        public frmMain(Konfigurator konfigurator)
        {
            Cursor.Current = Cursors.WaitCursor;

            // Setzen des Captionsfarbe
            this.captionBrash = new SolidBrush(Color.White);

            //
            // Erforderlich für die Windows Form-Designerunterstützung
            //
            InitializeComponent();

            // Der Konfigurator
            this._konfigurator = konfigurator;

            // The database manager must exist before loadPanelFarbe and loadMandantKuerzel run
            // below; otherwise both skip the database query and fall back to the values held in
            // the settings.
            this._dbManager = new DBManager(this._konfigurator);
            this._engine = new Engine(this._dbManager);

            this._artikelBarCode = new StringBuilder();
            this._mengeBarCode = new StringBuilder();

            // The scale factor and size are captured here and written back after scaling and the
            // login screen, so any change made to these three settings in between is overwritten
            // before the configuration is saved.
            float x = this._konfigurator.Settings.Form_Scale_Factor;
            int Height = this._konfigurator.Settings.Form_Size_Height;
            int Width = this._konfigurator.Settings.Form_Size_Width;

            //Resourcen setzen
            this.initResources();

            //Caption's laden
            captionsInit(false);
            initPictureButtons();

            this.loadPanelFarbe();

            // An empty argument means the title becomes the bare Kuerzel, without a ": " suffix.
            this.loadMandantKuerzel(string.Empty);

            // Panel offsets depend on the platform. Windows CE moves the login and position panels
            // 25 pixels down, Win32NT shifts all four panels a few pixels left, and any other
            // platform puts all four at the origin.
            if(Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                //Mobil
                this.panelAnmeldung.Location = new Point(0, 25);
                this.panelMain.Location = new Point(0, 0);
                this.panelBelegartAuswahl.Location = new Point(0, 0);
                this.panelBelegPosition.Location = new Point(0, 25);
            }
            else if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                this.panelAnmeldung.Location = new Point(-2, 0);
                this.panelMain.Location = new Point(-4, 0);
                this.panelBelegartAuswahl.Location = new Point(-3, 0);
                this.panelBelegPosition.Location = new Point(-4, 0);
            }
            else
            {
                //WM
                this.panelAnmeldung.Location = new Point(0, 0);
                this.panelMain.Location = new Point(0, 0);
                this.panelBelegartAuswahl.Location = new Point(0, 0);
                this.panelBelegPosition.Location = new Point(0, 0);
            }

            // The version label joins the four parts of the executing assembly's version with
            // dots.
            System.Reflection.AssemblyName oAs = System.Reflection.Assembly.GetExecutingAssembly().GetName();

            lblVersion.Text = "Version " + oAs.Version.Major + "." + oAs.Version.Minor + "." + oAs.Version.Build + "." + oAs.Version.Revision;

            Cursor.Current = Cursors.Default;

            // The fixed size and window state from the Konfigurator are assigned after scaling, so
            // they take precedence over whatever size the scaler produced.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            this.Size = Konfigurator.FormSize;
            this.WindowState = Konfigurator.WindowState;

            // Lets queued window messages such as repaints run before the login screen is
            // prepared.
            System.Windows.Forms.Application.DoEvents();
            // This reaches zeigenIP before the IP timer exists, because setTimerIntervalHostIP
            // runs further down, so that first call returns at its null check. The IP label is
            // filled from the first timer tick on.
            zeige_Anmeldungsbildschirm();

            this._konfigurator.Settings.Form_Scale_Factor = x;
            this._konfigurator.Settings.Form_Size_Height = Height;
            this._konfigurator.Settings.Form_Size_Width = Width;
            this._konfigurator.Save();

            // Makes the file-dialog image a square whose side equals the height of the path text
            // box, measured after scaling.
            this.imgAnmeldungOpenFileDialog.Size = new Size(this.txtAnmeldungDBPath.Size.Height, this.txtAnmeldungDBPath.Size.Height);

            this.setTimerIntervalHostIP();

            System.Windows.Forms.Application.DoEvents();
        }

        private void initResources()
        {
            // Both resource tables are initialised and switched to the configured language before
            // captionsInit and the bezeichnung properties read strings from them.
            Messages.Init();
            Strings.Init();

            Messages.SetLanguage(this._konfigurator.ProgrammSprache.Language);
            Strings.SetLanguage(this._konfigurator.ProgrammSprache.Language);
        }
        #endregion

        #region Form Events
        #endregion
        #region Button Events
        #endregion
        #region ComboBox Events
        #endregion
        #region CheckBox Events
        #endregion
        #region MainMenu Events
        #endregion
        #region TextBox Events
        #endregion
        #region Form Methodes

        /// <summary>
        /// Replaces designer texts with strings from the resource table. Unless erzwingen is true,
        /// nothing happens when the language is "Deutsch", so the designer texts stay in place.
        /// </summary>
        private void captionsInit(bool erzwingen)
        {
            if (!erzwingen && this._konfigurator.ProgrammSprache.Language == "Deutsch")
            {
                return;
            }

            this.Text = Strings.String("*", 174).String;
            
            // Anmelde-Bildschirm - Menü
            this.anmeldungsMenuDatenSenden.Text = Strings.String("*", 191).String;

            // Hauptform Belegart-Auswah - Biltter
            this.imgMainEinkauf.Tag = Strings.String("*", 186).String;
            // Like the line above, each main-screen image receives its caption in Tag rather than
            // Text.
            this.imgMainVerkauf.Tag = Strings.String("*", 187).String;
            this.imgMainLager.Tag = Strings.String("*", 188).String;
            this.imgMainSondereBelege.Tag = Strings.String("*", 189).String;
            this.imgMainAbmelden.Tag = Strings.String("*", 190).String;
            this.imgMainDatenSenden.Tag = Strings.String("*", 191).String;
            this.imgEtikettierung.Tag = Strings.String("*", 335).String;
            this.imgProduktion.Tag = Strings.String("*", 336).String;

            // Belegpositionserfassung - Buttons
            this.lblPosLagerplatz.Text = Strings.String("*", 193).String;

            // The article label follows PalettenMode. In that mode it uses the same key as
            // bezeichnungVE, otherwise the same key as bezeichnungArtikel; without a Konfigurator
            // it takes the article key.
            if (_konfigurator == null)
            {
                this.lblPosArtikel.Text = Strings.String("*", 194).String;
            }
            else
            {
                if (this._konfigurator.Settings.PalettenMode)
                {
                    this.lblPosArtikel.Text = Strings.String("*", 7).String;
                }
                else
                {
                    this.lblPosArtikel.Text = Strings.String("*", 194).String;
                }
            }
            
            this.lblPosMenge.Text = Strings.String("*", 196).String;
            this.lblPosRestMenge.Text = Strings.String("*", 199).String;
            this.btnPosNeu.Text = Strings.String("*", 200).String;
            this.btnPosBelegSpeichern.Text = Strings.String("*", 201).String;
            this.btnPosAbbrechen.Text = Strings.String("*", 184).String;
            this.btnPosFreigegebeArt.Text = Strings.String("*", 202).String;
            this.btnPosSchliessen.Text = Strings.String("*", 205).String;
            this.btnPosPaletteStart.Text = Strings.String("*", 343).String;
            this.btnPosPaletteEnde.Text = Strings.String("*", 342).String;

            // Belegpositionserfassung - MainMenu
            this.anmeldungsMenuAnmelden.Text = Strings.String("*", 206).String;
            this.anmeldungsMenuEnstellungen.Text = Strings.String("*", 207).String;
            this.anmeldungsMenuBeenden.Text = Strings.String("*", 205).String;

            // Several menu keys are shared with the position buttons above, so a menu item and its
            // matching button show the same text.
            this.BelPosMenu.Text = Strings.String("*", 206).String;
            this.BelPosMenuNeu.Text = Strings.String("*", 200).String;
            this.BelPosMenuSpeichern.Text = Strings.String("*", 201).String;
            this.BelPosMenuAbbrechen.Text = Strings.String("*", 184).String;
            this.BelPosMenuFenster.Text = Strings.String("*", 214).String;
            this.BelPosBelegdetails.Text = Strings.String("*", 215).String;
            this.BelPosSollbelegDetails.Text = Strings.String("*", 216).String;
            this.BelPosMemo.Text = Strings.String("*", 217).String;
            this.BelPosMenuBlattern.Text = Strings.String("*", 218).String;
            this.BelPosMenuPosition.Text = Strings.String("*", 219).String;
            this.BelPosMenuLagerBestand.Text = Strings.String("*", 221).String;
            this.BelPosMenuAltestesMHD.Text = Strings.String("*", 222).String;
            this.BelPosMenuSeriennummern.Text = Strings.String("*", 315).String;
            this.BelPosMenuChargen.Text = Strings.String("*", 316).String;
            this.BelPosMenuSollpositionErsetzen.Text = Strings.String("*", 317).String;
            this.BelPosMenuEanAnlegen.Text = Strings.String("*", 318).String;
            this.BelPosMenuMischpaletteErstellen.Text = Strings.String("*", 319).String;
            this.BelPosMenuPause.Text = Strings.String("*", 320).String;
            this.BelPosMenuNechsteSollPosition.Text = Strings.String("*", 321).String;
            this.BelPosMenuNechsteLagerplatz.Text = Strings.String("*", 322).String;
            this.BelPosMenuMemo.Text = Strings.String("*", 323).String;
            this.BelPosMenuEinstellungen.Text = Strings.String("*", 223).String;
        }

        /// <summary>
        /// Decides the panel background colour from the database value, or from Form_Farbe when
        /// there is no database manager. The text is parsed as an integer, and 0 or unparsable text
        /// gives white. The final number is written back to Form_Farbe, so the settings hold the
        /// colour last applied.
        /// </summary>
        private void loadPanelFarbe()
        {
            int Color = 0;
            string strWert = string.Empty;

            if (this._dbManager != null)
            {
                string sqlCMD = string.Empty;
                // The Mandant filter is chosen in this order: _mandantId when non-zero, else
                // Settings.Mandant parsed as a short, else no Mandant filter. If Settings.Mandant
                // is set but is not a valid short, the query compares Mandant with NULL, which
                // under standard SQL matches no row.
                if (this._mandantId != 0)
                {
                    sqlCMD = "select wert from KHKMandanten where Eigenschaft = " + 250200488.ToString() + " and Mandant = " + this._mandantId.ToString();
                }
                else if (!string.IsNullOrEmpty(this._konfigurator.Settings.Mandant))
                {
                    short mandant;
                    sqlCMD = "select wert from KHKMandanten where Eigenschaft = " + 250200488.ToString() + " and Mandant = " + (short.TryParse(this._konfigurator.Settings.Mandant, out mandant) ? mandant.ToString() : "NULL");
                }
                else
                {
                    sqlCMD = "select wert from KHKMandanten where Eigenschaft = " + 250200488.ToString();
                }

                DataTable dTable = this._dbManager.getDataTableFromCE(sqlCMD, "");

                if (dTable != null && dTable.Rows.Count > 0)
                {
                    // A NULL value counts as "0", and any other value is read as a string.
                    strWert = dTable.Rows[0].IsNull("wert") ? "0" : (string)dTable.Rows[0]["wert"];
                }
            }
            else if(this._konfigurator != null)
            {
                strWert = this._konfigurator.Settings.Form_Farbe.ToString();
            }
            // Empty text, for example when no row was found, or non-numeric text makes Int32.Parse
            // throw. The catch turns that into 0, which gives white.
            try
            {
                Color = Int32.Parse(strWert);
            }
            catch
            {
                // Konvertierungsfehler, setze auf weiß
                Color = 0;
            }

            if (Color == 0)
            {
                // weiß als default
                this.panelAnmeldung.BackColor = System.Drawing.Color.White;
                this.panelMain.BackColor = System.Drawing.Color.White;
                this.panelBelegartAuswahl.BackColor = System.Drawing.Color.White;
            }
            else
            {
                int R, G, B;
                // Tools.ParseRgb splits the stored integer into red, green and blue. Only these
                // three panels are recoloured; panelBelegPosition keeps its colour.
                Tools.ParseRgb(Color, out R, out G, out B);

                this.panelAnmeldung.BackColor = System.Drawing.Color.FromArgb(R, G, B);
                this.panelMain.BackColor = System.Drawing.Color.FromArgb(R, G, B);
                this.panelBelegartAuswahl.BackColor = System.Drawing.Color.FromArgb(R, G, B);
            }
            this._konfigurator.Settings.Form_Farbe = Color;
        }

        /// <summary>
        /// Reads the Kuerzel and stores it in Form_Kuerzel, even when it is empty. The title
        /// becomes the Kuerzel alone, or "Kuerzel: defaultValue"; for example, "ZL" with "Lager"
        /// gives "ZL: Lager". An empty Kuerzel leaves the title as the caller set it.
        /// </summary>
        private void loadMandantKuerzel(string defaultValue)
        {
            string kuerzel = string.Empty;

            if (this._dbManager != null)
            {
                string sqlCMD = string.Empty;

                // Unlike loadPanelFarbe, there is no unfiltered fallback here. With no _mandantId
                // and a Settings.Mandant that is not a short, the query compares Mandant with
                // NULL, returns no row under standard SQL, and kuerzel stays empty.
                if (this._mandantId != 0)
                {
                    sqlCMD = "select wert from KHKMandanten where Eigenschaft = " + 250200489.ToString() + " and Mandant = " + this._mandantId.ToString();
                }
                else 
                {
                    short mandant;
                    sqlCMD = "select wert from KHKMandanten where Eigenschaft = " + 250200489.ToString() + " and Mandant = " + (short.TryParse(this._konfigurator.Settings.Mandant, out mandant) ? mandant.ToString() : "NULL");
                }

                DataTable dTable = this._dbManager.getDataTableFromCE(sqlCMD, "");

                if (dTable != null && dTable.Rows.Count > 0)
                {
                    kuerzel = dTable.Rows[0].IsNull("wert") ? "" : (string)dTable.Rows[0]["wert"];
                }
            }
            else if(this._konfigurator != null)
            {
                // Without a database manager, the Kuerzel already stored in the settings is
                // reused.
                kuerzel = this._konfigurator.Settings.Form_Kuerzel.ToString();
            }
            this._konfigurator.Settings.Form_Kuerzel = kuerzel;

            if(kuerzel == string.Empty)
            {
                return;
            }

            if (defaultValue == string.Empty)
            {
                this.Text = this._konfigurator.Settings.Form_Kuerzel;
            }
            else
            {
                this.Text = this._konfigurator.Settings.Form_Kuerzel + ": " + defaultValue;
            }
        }

        private void loadBenutzerBezeichnungInBelegartenFornText()
        {
            string str = this.Text.Trim();
            string strErfasser = string.Empty;

            if (this._konfigurator.Settings.Erfasser.IndexOf("\\") != -1)
            {
                strErfasser = this._konfigurator.Settings.Erfasser.Substring(this._konfigurator.Settings.Erfasser.IndexOf("\\") + 1);
            }
            else
            {
                strErfasser = this._konfigurator.Settings.Erfasser;
            }

            if (str == "belnetor MDE")
            {
                str = string.Empty;
            }

            if (str == strErfasser)
            {
                str = string.Empty;
            }

            if (string.IsNullOrEmpty(str))
            {
                this.Text = strErfasser;
            }
            else
            {
                this.Text = str + ": " + strErfasser;
            }
        }

        /// <summary>
        /// Refreshes the IP label while the login panel is visible, and keeps the timer enabled
        /// only then. When the panel is hidden the timer is disabled and the label is left
        /// unchanged. The null check covers calls made before setTimerIntervalHostIP has run.
        /// </summary>
        private void zeigenIP()
        {
            if (this._timerHostIP == null)
                return; // Noch nicht initialisert

            if (panelAnmeldung.Visible)
            {
                this._timerHostIP.Enabled = true;
            }
            else
            {
                // A disabled timer stops ticking, so it restarts only when zeigenIP is called
                // again while the login panel is visible, as zeige_Anmeldungsbildschirm does.
                this._timerHostIP.Enabled = false;
                return;
            }
            this.lblHostIP.Text = "IP  " + Konfigurator.HostIP();
        }

        private void setTimerIntervalHostIP()
        {
            // Creates a new Windows Forms timer on each call; the constructor calls this once. Its
            // Tick event runs on the UI thread every 5000 ms.
            this._timerHostIP = new System.Windows.Forms.Timer();
            this._timerHostIP.Tick += new EventHandler(timer_Tick_HostIP);
            this._timerHostIP.Interval = 5000;
            this._timerHostIP.Enabled = true;
        }

        private void timer_Tick_HostIP(object sender, System.EventArgs e)
        {
            // Anzeigen der IP-Adresse
            this.zeigenIP();
        }

        /// <summary>
        /// Shared click handler for the main-screen images. It builds a query for the active
        /// document types of the clicked image's group and hands it to fillListBox2BelegType.
        /// </summary>
        private void belegartenClic(object sender, EventArgs e)
        {
            // A wait cursor marks an operation in progress, and clicks that arrive during it are
            // ignored.
            if (System.Windows.Forms.Cursor.Current == Cursors.WaitCursor)
                return;

            StringBuilder mySqlQuery = new StringBuilder();
            // hier die auszuschliessenden Belegarten ermitteln und einbauen

            string strBelegarten = string.Empty;
            string strInBelegartenAscii = string.Empty;
            // Codes from getBelegartenKenzeichenList(0) are excluded, and when
            // getBelegartenKenzeichenList(-1) returns codes, only those are allowed. Each list
            // becomes a comma-separated run of Tools.Str2Sql results. For example, exclusions a
            // and b with no inclusions add " AND Kennzeichen NOT IN (a,b)" in their converted
            // form; an empty list adds no clause.
            System.Collections.Generic.List<string> strListBelegarten = this.getBelegartenKenzeichenList(0);
            if (strListBelegarten.Count > 0)
            {
                for (int i = 0; i < strListBelegarten.Count; i++)
                {
                    // The first code is added without a leading comma.
                    if (strInBelegartenAscii != string.Empty)
                    {
                        strInBelegartenAscii = strInBelegartenAscii + "," + Tools.Str2Sql(strListBelegarten[i]);
                    }
                    else
                    {
                        strInBelegartenAscii += Tools.Str2Sql(strListBelegarten[i]);
                    }
                }

                strBelegarten = strBelegarten + " AND Kennzeichen NOT IN (" + strInBelegartenAscii + ")";
            }

            strListBelegarten.Clear();
            strListBelegarten = this.getBelegartenKenzeichenList(-1);

            // The joined text is reset so the IN list does not carry over the codes of the NOT IN
            // list.
            strInBelegartenAscii = string.Empty;
            if (strListBelegarten.Count > 0)
            {
                for (int i = 0; i < strListBelegarten.Count; i++)
                {
                    if (strInBelegartenAscii != string.Empty)
                    {
                        strInBelegartenAscii = strInBelegartenAscii + "," + Tools.Str2Sql(strListBelegarten[i]);
                    }
                    else
                    {
                        strInBelegartenAscii += Tools.Str2Sql(strListBelegarten[i]);
                    }
                }

                strBelegarten = strBelegarten + " AND Kennzeichen IN (" + strInBelegartenAscii + ")";

            }

            this.panelBelegartAuswahl.Enabled = true;

            // Each image maps to one AnzeigeGruppe: Einkauf 1, Verkauf 2, Lager 3, Produktion 4,
            // Etikettierung 5, SondereBelege 6. Rows must have Aktiv = -1 and are ordered by
            // AnzeigeIndex. The sender matches at most one image, so the shared StringBuilder
            // receives at most one query; for any other sender nothing is filled.
            if (sender == imgMainEinkauf)
            {
                // Hier die Belegarten aus der View abfragen
                mySqlQuery.Append("SELECT Kennzeichen, Bezeichnung, IstSollBeleg FROM abaMDEBelegarten ");
                mySqlQuery.Append("WHERE abaMDEBelegarten.Aktiv = -1 AND AnzeigeGruppe = 1 " + strBelegarten + " ORDER BY AnzeigeIndex");

                this.fillListBox2BelegType(mySqlQuery.ToString());
            }
            if (sender == imgMainVerkauf)
            {
                // Hier die Belegarten aus der View abfragen
                mySqlQuery.Append("SELECT Kennzeichen, Bezeichnung, IstSollBeleg FROM abaMDEBelegarten ");
                mySqlQuery.Append("WHERE abaMDEBelegarten.Aktiv = -1 AND AnzeigeGruppe = 2 " + strBelegarten + " ORDER BY AnzeigeIndex");

                this.fillListBox2BelegType(mySqlQuery.ToString());
            }
            if (sender == imgMainLager)
            {
                // Hier die Belegarten aus der View abfragen
                mySqlQuery.Append("SELECT Kennzeichen, Bezeichnung, IstSollBeleg FROM abaMDEBelegarten ");
                mySqlQuery.Append("WHERE abaMDEBelegarten.Aktiv = -1 AND AnzeigeGruppe = 3 " + strBelegarten + " ORDER BY AnzeigeIndex");

                this.fillListBox2BelegType(mySqlQuery.ToString());
            }
            if (sender == imgProduktion)
            {
                // Hier die Belegarten aus der View abfragen
                mySqlQuery.Append("SELECT Kennzeichen, Bezeichnung, IstSollBeleg FROM abaMDEBelegarten ");
                mySqlQuery.Append("WHERE abaMDEBelegarten.Aktiv = -1 AND AnzeigeGruppe = 4 " + strBelegarten + " ORDER BY AnzeigeIndex");

                this.fillListBox2BelegType(mySqlQuery.ToString());
            }
            if(sender == imgEtikettierung)
            {
                // Hier die Belegarten aus der View abfragen
                mySqlQuery.Append("SELECT Kennzeichen, Bezeichnung, IstSollBeleg FROM abaMDEBelegarten ");
                mySqlQuery.Append("WHERE abaMDEBelegarten.Aktiv = -1 AND AnzeigeGruppe = 5 " + strBelegarten + " ORDER BY AnzeigeIndex");

                this.fillListBox2BelegType(mySqlQuery.ToString());
            }
            if (sender == imgMainSondereBelege)
            {
                // Hier die Belegarten aus der View abfragen
                mySqlQuery.Append("SELECT Kennzeichen, Bezeichnung, IstSollBeleg FROM abaMDEBelegarten ");
                mySqlQuery.Append("WHERE abaMDEBelegarten.Aktiv = -1 AND AnzeigeGruppe = 6 " + strBelegarten + " ORDER BY AnzeigeIndex");

                this.fillListBox2BelegType(mySqlQuery.ToString());
            }
        }


        // Positionsnavigation
        private void positionMoveFirst()
        {
            // Uses the sub-position list of ResourcePosition when one is set, else BelPosList. An
            // empty list leaves the selection unchanged. Any exception, such as a null current
            // document, clears the display through showTab2BelegPos(null).
            try
            {
                List<BelegPosition> myPosList = null;

                if (this._session.aktuellerBeleg.ResourcePosition == null)
                    myPosList = this._session.aktuellerBeleg.BelPosList;
                else
                    myPosList = this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe; 

                if (myPosList.Count > 0)
                {
                    this._aktuelleBelegPosition = myPosList[0];
                    // For IstSollBeleg types, the Soll reference follows the chosen position;
                    // otherwise _aktuelleBelegPositionSoll keeps its previous value.
                    if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
                    {
                        this._aktuelleBelegPositionSoll = this._aktuelleBelegPosition.ReferenzBelegPositionSoll;
                    }
                    this.showTab2BelegPos(this._aktuelleBelegPosition);
                }
            }
            catch
            {
                this.showTab2BelegPos(null);
            }
        }
        private void positionMovePrevious()
        {
            // The current position's Index is used as its place in the list, and the step goes to
            // Index - 1. For example, Index 3 selects element 2, and Index 0 leaves the selection
            // unchanged. With no current position, n is Count, so the last element is selected.
            int n = 0;
            try
            {
                if (this._session.aktuellerBeleg.ResourcePosition == null)
                {
                    if (this._session.aktuellerBeleg.BelPosList.Count > 0)
                    {
                        if (this._aktuelleBelegPosition != null)
                        {
                            n = this._aktuelleBelegPosition.Index;
                        }
                        else
                        {
                            n = this._session.aktuellerBeleg.BelPosList.Count;
                        }
                        if (n > 0)
                        {
                            this._aktuelleBelegPosition = this._session.aktuellerBeleg.BelPosList[n - 1];
                            if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
                            {
                                this._aktuelleBelegPositionSoll = this._aktuelleBelegPosition.ReferenzBelegPositionSoll;
                            }
                            this.showTab2BelegPos(this._aktuelleBelegPosition);
                        }
                    }
                }
                else if (this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe.Count > 0)
                {
                    if (this._aktuelleBelegPosition != null)
                    {
                        n = this._aktuelleBelegPosition.Index;
                    }
                    else
                    {
                        n = this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe.Count;
                    }
                    if (n > 0)
                    {
                        this._aktuelleBelegPosition = this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe[n - 1];
                        if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
                        {
                            this._aktuelleBelegPositionSoll = this._aktuelleBelegPosition.ReferenzBelegPositionSoll;
                        }
                        this.showTab2BelegPos(this._aktuelleBelegPosition);
                    }
                }
            }
            catch
            {
                this.showTab2BelegPos(null);
            }
        }
        private void positionMoveNext()
        {
            // The step goes to Index + 1 while that stays inside the list. For example, with 5
            // entries, Index 2 selects element 3, and Index 4 fails the check and stays put. With
            // no current position, n is Count, so the check fails and nothing moves.
            int n = 0;
            try
            {
                if (this._session.aktuellerBeleg.ResourcePosition == null)
                {
                    if (this._session.aktuellerBeleg.BelPosList.Count > 0)
                    {
                        if (this._aktuelleBelegPosition != null)
                        {
                            n = this._aktuelleBelegPosition.Index;
                        }
                        else
                        {
                            n = this._session.aktuellerBeleg.BelPosList.Count;
                        }

                        if (n < this._session.aktuellerBeleg.BelPosList.Count - 1)
                        {
                            this._aktuelleBelegPosition = this._session.aktuellerBeleg.BelPosList[n + 1];
                            if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
                            {
                                this._aktuelleBelegPositionSoll = this._aktuelleBelegPosition.ReferenzBelegPositionSoll;
                            }
                            this.showTab2BelegPos(this._aktuelleBelegPosition);
                        }
                    }
                }
                else if (this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe.Count > 0)
                {
                    if (this._aktuelleBelegPosition != null)
                    {
                        n = this._aktuelleBelegPosition.Index;
                    }
                    else
                    {
                        n = this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe.Count;
                    }

                    if (n < this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe.Count - 1)
                    {
                        this._aktuelleBelegPosition = this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe[n + 1];
                        if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
                        {
                            this._aktuelleBelegPositionSoll = this._aktuelleBelegPosition.ReferenzBelegPositionSoll;
                        }
                        this.showTab2BelegPos(this._aktuelleBelegPosition);
                    }
                }
            }
            catch
            {
                this.showTab2BelegPos(null);
            }
        }
        /// <summary>
        /// Same list choice and error handling as positionMoveFirst, but it selects the final
        /// entry.
        /// </summary>
        private void positionMoveLast()
        {
            try
            {
                List<BelegPosition> myPosList = null;

                if (this._session.aktuellerBeleg.ResourcePosition == null)
                    myPosList = this._session.aktuellerBeleg.BelPosList;
                else
                    myPosList = this._session.aktuellerBeleg.ResourcePosition.BelPosSubPosListe; 

                if (myPosList.Count > 0)
                {
                    this._aktuelleBelegPosition = myPosList[myPosList.Count - 1];
                    if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
                    {
                        this._aktuelleBelegPositionSoll = this._aktuelleBelegPosition.ReferenzBelegPositionSoll;
                    }
                    this.showTab2BelegPos(this._aktuelleBelegPosition);
                }
            }
            catch 
            {
                this.showTab2BelegPos(null);
            }
        }
        /// <summary>
        /// Works only for an Artikel position in a document whose type has MitArtikelAustausch and
        /// IstSollBeleg set, and that is not IstPositionAufloesen; otherwise it returns silently.
        /// </summary>
        private void positionTauschen(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }
            if (pos.Typ != Enumerations.PositionTyp.Artikel)
            {
                return;
            }
            if (!this._session.aktuellerBeleg.Belegart.MitArtikelAustausch)
            {
                return;
            }
            if (!this._session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }
            if (this._session.aktuellerBeleg.IstPositionAufloesen)
            {
                return;
            }

            try
            {
                BelegPosition newPosition = null;
                // The exchange helper gets the same database manager, Mandant, session and tools
                // that this form uses.
                AustauschArtikel austauschArt = new AustauschArtikel(this._dbManager, this._mandant, this._session, this._tools);

                newPosition = austauschArt.PositionErsetzen(pos);


                // A null result from PositionErsetzen keeps the current position. On an exception,
                // the message is shown and the current position is cleared.
                if (newPosition != null)
                {
                    this._aktuelleBelegPosition = newPosition;
                }
            }
            catch (Exception e)
            {
                MessageBox.Show("positionTauschenn\\" +e.Message, "belnetor MDE");
                this._aktuelleBelegPosition = null;
            }
        }
        /// <summary>
        /// Resets the login inputs, opens the database and loads configuration and lists, then
        /// shows the login panel with its menu. After that it checks device support, resets
        /// _autoSync and the timers, and reapplies colour and Kuerzel before saving the settings.
        /// </summary>
        private void zeige_Anmeldungsbildschirm()
        {
            this.cboAnmeldungMandant.Items.Clear();
            this.cboAnmeldungErfasser.Items.Clear();

            this.txtAnmeldungPasswort.Text = "";

            // The connection is opened only when the database file exists. On Win32NT a missing
            // file's path is still shown; on other platforms the box is cleared.
            if (System.IO.File.Exists(this._konfigurator.DataBasePath))
            {
                this.txtAnmeldungDBPath.Text = this._konfigurator.DataBasePath;
                this._dbManager.OpenConnectionCE();
            }
            else if (!System.IO.File.Exists(this._konfigurator.DataBasePath) && Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                this.txtAnmeldungDBPath.Text = this._konfigurator.DataBasePath;
            }
            else
            {
                this.txtAnmeldungDBPath.Text = "";
            }
            
            this.loadErfasserAndMandanten();
            this.loadLastDeviceSettings();

            this.showPanel(this.panelAnmeldung);
            System.Windows.Forms.Application.DoEvents();

            this.Menu = this.anmeldungsMenu;

            System.Windows.Forms.Application.DoEvents();
           
            // The default title is set before loadMandantKuerzel, so it stays when no Kuerzel is
            // found and is replaced when one is.
            this.Text = "belnetor MDE";

            this.loadMandantKuerzel(string.Empty);

            // Warnung bei TestVersion
            if( Konfigurator.IstTestVersion)
            {
                MessageBox.Show("Achtung Beta-Version!", "belnetor MDE", System.Windows.Forms.MessageBoxButtons.OK,
                System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxDefaultButton.Button1);
            }

            // Warnung bei nicht unterstütztem Gerät
            if( ! this._konfigurator.IsDviceSupported() && ! Konfigurator.IstTestVersion )
            {
                Messages.ZeigeMeldung(5120);
                System.Windows.Forms.Application.Exit();
                return;
            }

            // Configuration is loaded from the database only when a path is shown. On Win32NT this
            // includes a path whose file does not exist.
            if (this.txtAnmeldungDBPath.Text != string.Empty)
            {
                this._dbManager.LoadConfigFromDB();
            }

            // Im Anmelde Bildschirm hat dieser Wert immer auf die Config gestanden "Online Synchronisation"
            // Wird durch loadordersViaWebserice u.U. geändert, dieser Effekt hat dazu geführt, dass er bei erneutem aufruf von diesem Formular
            // geändert wurde.
            this._autoSync = this._konfigurator.Settings.Online;
            this.setTimerInterval();
            // Here the login panel is already visible, so this call enables the IP timer again if
            // a previous screen had disabled it.
            this.zeigenIP();

            // Wird nach dem Laden der neuen Belegart in der Hauptform gesetzt.
            this.loadPanelFarbe();
            // Repeated after LoadConfigFromDB so that colour and Kuerzel reflect the freshly
            // loaded configuration and replace the title set above.
            this.loadMandantKuerzel(string.Empty);

            // Persists the Form_Farbe and Form_Kuerzel values just written by the two loaders.
            this._konfigurator.Save();
        }

        /// <summary>
        /// The wait cursor covers only building the KonfiguratorManager and is reset before the
        /// form opens, positioned from the main form's location.
        /// </summary>
        private void openAdminForm()
        {
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            KonfiguratorManager konfenguratorMan = new KonfiguratorManager(this._konfigurator, this._dbManager);

            System.Windows.Forms.Cursor.Current = Cursors.Default;
            konfenguratorMan.OpenKonfiguratorForm(this.Location);
        }

        /// <summary>
        /// Copies the configured database path back into the login screen's path box.
        /// </summary>
        private void SetDeviceSettings()
        {
            this.txtAnmeldungDBPath.Text = this._konfigurator.DataBasePath;
        }
        #endregion

        public bool _fuellenBelPosTab = true;

    }
}
