/*
 * Lets a device user choose a target document (Sollbeleg) for the current document type, or resume
 * a parked live document that refers to one. The constructor builds the form, frees this user's
 * earlier locks, fills the target list on the first tab and the parked-document list on the second
 * tab, and loads a target at once when the list holds exactly one entry. Selecting a row in either
 * list copies its key into the _aktuellSoll* and _aktuellLiveBeleg* fields. The OK paths read
 * those keys, load and check the documents, and leave the results in session.Sollbeleg and
 * session.aktuellerBeleg. The form cannot close until some path sets a DialogResult other than
 * None.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using belnetor.MDE.Shared.Customizing;
using belnetor.Waage.Core;
using static belnetor.MDE.Device.App.Konfigurator;
using System.Data.SqlClient;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Modal selection dialog. The caller reads the chosen target from Sollbeleg or from the shared
    /// Session after it closes, and reads OK, Cancel or Retry from DialogResult.
    /// </summary>
    public class frmAuswahlSollbelegeLive : Form
    {

        private const string constColumn0Caption2 = "";
        private const string constColumn1Caption2 = "";

        /// <summary>
        /// Always mirrors _session.Sollbeleg. Every failed load sets both to null, and the OK
        /// handlers and their follow-up steps test for null to decide whether to continue.
        /// </summary>
        public SollBeleg Sollbeleg;

        private DBManager _dbManager;
        private Mandant _mandant;
        private Tools _tools;
        private Belegarten _belegarten;
        private Belegart _belegart;
        /// <summary>
        /// Rows here line up one-to-one with lstViewSollBelege items because addSollBeleg2ListView
        /// adds one item per row in table order. The selection handler, the search methods and the
        /// position lookup turn a list index into a table row through this match.
        /// </summary>
        private DataTable _dtSollBelege;
        /// <summary>
        /// Matches lstViewLivebelege item by item in the same way, since liveBelegeLaden adds one
        /// item per row in order.
        /// </summary>
        private DataTable _dtLiveBelege;
        /// <summary>
        /// Loaded only when search mode entry 1007 equals 3. suchenSollBelegPosition, the only
        /// reader, is reached only in that mode.
        /// </summary>
        private DataTable _dtBelegePositionenReferenz;
        private Session _session;
        /// <summary>
        /// Key of the target document that is selected now. A value of 0 means nothing is selected,
        /// and sollBelegLaden refuses to run in that state. Either list's selection handler may set
        /// these fields.
        /// </summary>
        private Int64 _aktuellSollBelID;
        private Int32 _aktuellSollReferenzBelID;
        private Int32 _aktuellSollSessionID;
        private String _aktuellSollMachineID;
        /// <summary>
        /// Key of the selected parked live document. It is set from the live list, or from the
        /// single match found by istLivebelegZuSollBelegExistiert. liveBelegLaden refuses to run
        /// while the MdeBelID part is 0.
        /// </summary>
        private Int64 _aktuellLiveBelegBelID;
        private Int32 _aktuellLiveBelegReferenzBelID;
        private Int32 _aktuellLiveBelegSessionID;
        private String _aktuellLiveBelegMachineID;
        private Engine _engine;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TabControl tabMain;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.Panel panel1;
        public System.Windows.Forms.PictureBox imgOK;
        public System.Windows.Forms.PictureBox imgAbbrechen;
        private System.Windows.Forms.TextBox txtEingabe;
        public System.Windows.Forms.ListView lstViewSollBelege;
        private System.Windows.Forms.Label lbl11;
        private System.Windows.Forms.Label lbl22;
        private System.Windows.Forms.Label lbl2;
        private System.Windows.Forms.Label lbl33;
        private System.Windows.Forms.Label lbl1;
        private System.Windows.Forms.Label lbl3;
        private System.Windows.Forms.Panel panel2;
        public System.Windows.Forms.ListView lstViewLivebelege;
        private System.Windows.Forms.Label lblLiveBelID;
        public System.Windows.Forms.PictureBox imgLiveBelegAbbrechen;
        private System.Windows.Forms.Label lblLiveBelegdatum;
        public System.Windows.Forms.PictureBox imgLivebelegOK;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblLiveBelegErfasser;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.MainMenu menuSollbelege;
        private System.Windows.Forms.MenuItem menuAktualisieren;
        private System.Windows.Forms.MenuItem menuAlleFreigaben;
        private System.Windows.Forms.MainMenu menuLivebelege;
        private System.Windows.Forms.MenuItem menuMeineBelege;
        private System.Windows.Forms.MenuItem menuAlleBelege;

        /// <summary>
        /// Reference to the downstate button image for each <see cref="PictureBox"/> object.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();

        /// <summary>
        /// Reference to the upstate button image for each <see cref="PictureBox"/> object.
        /// </summary>
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        /// <summary>
        /// The steps run in a fixed order. Layout and images come first, then the session
        /// references. Locks are freed before the target list is queried, so documents this user
        /// had held become selectable again. The empty SollBeleg must exist before
        /// loadEinzelnenSollBeleg may replace it, and scaling runs only after both lists have their
        /// columns.
        /// </summary>
        public frmAuswahlSollbelegeLive(Session session, Engine engine)
        {
            InitializeComponent();

            this.InitializeComponent2();
            this.CaptionsInit();
            this.initPictureButtons();
            // On Windows CE this moves the tab control below the menu area and overrides the panel
            // positions that InitializeComponent2 set.
            if (Konfigurator.PlatformDetector.GetPlatform() == Platform.WindowsCE)
            {
                this.tabMain.Location = new Point(0, 26);
                this.panel1.Location = new Point(-4, -4);
                this.panel2.Location = new Point(-4, -4);
            }

            this.Location = Konfigurator.FormLocation;

            this._dbManager = session.DbManager;
            this._mandant = session.Mandant;
            this._tools = session.Tools;
            this._belegarten = session.BelegArten;
            this._belegart = session.aktuellerBeleg.Belegart;
            this.Sollbeleg = session.Sollbeleg;
            this._session = session;
            this._engine = engine;

            this.Text = this._belegart.Bezeichnung;

            this.InitLabels();
            this.InitializelstView();
            // Runs the unlock procedure with this user's Erfasser name, so earlier in-progress
            // claims do not hide or block entries in the query that follows.
            this.entschperrenMeineSollBelege();
            this.LoadSollBelegeInList(true);
            // Leaves a fresh, unread SollBeleg in both this form and the session, so later code
            // never finds the target from an earlier dialog.
            this.InitializeSollbeleg();
            // May complete the whole selection inside the constructor when exactly one target is
            // listed, because sollBelegLaden sets DialogResult to OK on success.
            this.loadEinzelnenSollBeleg();
            this.initializelstViewLivebelege();
            this.liveBelegeLaden(true);

            // Both scaling calls act on the finished control tree. Size, location and window state
            // are then taken from the shared Konfigurator values, so this form lines up with the
            // other forms of the app.
            FormScaler.Instance.ResizeForm(this, 10);

            FormScaler.Instance.ScaleForm(this);

            this.Size = Konfigurator.FormSize;
            this.Location = Konfigurator.FormLocation;
            this.WindowState = Konfigurator.WindowState;

            // The first tab is selected at start, so its menu goes in first.
            // tabControl1_SelectedIndexChanged swaps the menu later.
            this.Menu = this.menuSollbelege;
            menuAlleFreigaben.Enabled = false;

            // "alle Freigaben" reloads the list without the additional filter. That choice only
            // changes the result when an additional filter key is set and its Grundlage entry
            // exists, so only then is the item enabled.
            if (_session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter != 0)
            {
                if (this._tools.Grundlage(_session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter).Exist)
                {
                    menuAlleFreigaben.Enabled = true;
                }
            }

            this.loadFormFarbe();
            this.loadFormMandantKuerzel();

            if (_session.aktuellerBeleg.Belegart.ScanModus == 1)
            {
                menuAlleBelege.Enabled = true;
                menuAlleBelege.Enabled = false;
            }
            else
            {
                menuAlleBelege.Enabled = false; // bei Scanmodus 2 dürfen die anderen nicht einsehen
                menuAlleBelege.Enabled = false;
            }

            // Records in the activity log that this dialog was opened for the current document
            // type.
            ActivityLog.SollBelegeForm(_belegart.Kennzeichen);
            this.txtEingabe.Focus();

        }

        // Meine im Zustand "InBearbeitung", werden bei Formstart aus "InBearbeitung" auf "freigegeben" gesetzt.
        // Damit wird bei der Suche nicht mehr nach Mine im Zustand "InBearbeitung" gesucht
        // -> der Ganze MDE-Beleg wurde möglicherweise "anders"?! gesaved und die Meine werden hier "enthängt"
        private void entschperrenMeineSollBelege()
        {
            var query = "exec abaMDEsp_entschperrenSollBelege" + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + ";";
            // Takes the publisher route only when the settings allow online mode and the database
            // answers right now. Otherwise the same statement goes to the local database.
            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                _dbManager.ExecuteNonQueryPublisher(query);
            }
            else
            {
                _dbManager.ExecuteNonQuery(query);
            }
        }

        private void loadFormFarbe()
        {
            // 0 means no custom colour, so the form and panel1 become white. Any other value is
            // split into red, green and blue parts by Tools.ParseRgb. Only panel1 takes the custom
            // colour, and panel2 keeps the white set by InitializeComponent.
            int iColor = this._dbManager.Konfiguration.Settings.Form_Farbe;
            if (iColor == 0)
            {
                this.BackColor = Color.White;
                this.panel1.BackColor = Color.White;
            }
            else
            {
                int r, g, b;
                Tools.ParseRgb(iColor, out r, out g, out b);
                this.BackColor = Color.FromArgb(r, g, b);
                this.panel1.BackColor = this.BackColor;

            }
        }

        private void loadFormMandantKuerzel()
        {
            // Runs after the constructor set the title to the type's Bezeichnung. An empty Kuerzel
            // leaves that title as it is, and a value such as "M1" gives "M1: " followed by the
            // Bezeichnung.
            var kuerzel = this._dbManager.Konfiguration.Settings.Form_Kuerzel;
            if (kuerzel == string.Empty)
            {
                return;
            }
            this.Text = this._dbManager.Konfiguration.Settings.Form_Kuerzel + ": " + _belegart.Bezeichnung;
        }

        /// <summary>
        /// Gives the form a fixed 240 by 320 start size before scaling. The constructor later
        /// replaces it with Konfigurator.FormSize.
        /// </summary>
        private void InitializeComponent2()
        {
            if (Konfigurator.PlatformDetector.GetPlatform() == Platform.WindowsCE)
            {
                this.panel1.Location = new Point(0, 25);
                this.panel2.Location = new Point(0, 25);
            }

            this.Size = new Size(240, 320);
        }

        /// <summary>
        /// Sets the caption labels next to lbl11, lbl22 and lbl33 to match the fields that
        /// lstViewSollBelege_SelectedIndexChanged writes for each type. Outside the PPS case lbl1
        /// keeps its design-time text.
        /// </summary>
        private void InitLabels()
        {
            if (this._belegart.IstPpsVerladungVK)
            {
                this.lbl1.Text = "*".String(108).String; // "Fa.Beleg:";
                this.lbl2.Text = "*".String(109).String; // "Enddatum:";
                this.lbl3.Text = "*".String(110).String; // "Projekt:";
            }
            else
            {
                this.lbl2.Text = "*".String(112).String; // "Liefertermin:";
                this.lbl3.Text = "*".String(110).String; // "Projekt:";
            }
        }

        /// <summary>
        /// A working area wider than 300 pixels selects the VGA image set, and anything narrower
        /// selects the QVGA set. Both sets register the same four picture boxes, so the loop below
        /// shows the up image on each one.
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

            foreach (KeyValuePair<PictureBox, Image> i in this._upImages)
            {
                i.Key.Image = i.Value;
            }

            // On desktop Windows the images are stretched to fill the picture-box bounds instead
            // of keeping their native size.
            if (Konfigurator.PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> i in this._upImages)
                {
                    i.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        /// <summary>
        /// Uses Dictionary.Add, so this may run only once per form. A second call would throw on
        /// the duplicate keys. initVGAPictureButtons follows the same rule.
        /// </summary>
        private void initQVGAPictureButtons()
        {
            this._upImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok);
            this._downImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok_f);

            this._upImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen);
            this._downImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen_f);

            this._upImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok);
            this._downImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok_f);

            this._upImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen);
            this._downImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen_f);
        }

        private void initVGAPictureButtons()
        {
            this._upImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok);
            this._downImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok_f);

            this._upImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen);
            this._downImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen_f);

            this._upImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok);
            this._downImages.Add(this.imgLivebelegOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok_f);

            this._upImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen);
            this._downImages.Add(this.imgLiveBelegAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen_f);
        }

        /// <summary>
        /// Swaps a picture button between its pressed and released image. sender must be one of the
        /// four registered picture boxes, otherwise the dictionary lookup throws. A null image
        /// stored in the map leaves the current image unchanged.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            Image img = null;
            if (down)
            {
                img = this._downImages[sender as PictureBox];
            }
            else
            {
                img = this._upImages[sender as PictureBox];
            }

            if (!(img == null))
            {
                ((PictureBox)sender).Image = img;
            }

        }

        /// <summary>
        /// Clear removes columns as well as items, so the list is rebuilt from the browser
        /// definition for the type's SollBelegBrowserID.
        /// </summary>
        private void InitializelstView()
        {
            this.lstViewSollBelege.Clear();
            this.lstViewSollBelege.View = View.Details;
            this.lstViewSollBelege.CheckBoxes = false;
            this.lstViewSollBelege.FullRowSelect = true;

            BrauserFields brf = new BrauserFields(this._dbManager);
            List<myColumnHeader> myColumnHeaderList = brf.GetColumnHeaderList(this._belegart.SollBelegBrowserID);

            for (int j = 0; j < myColumnHeaderList.Count; j++)
            {
                this.lstViewSollBelege.Columns.Add(myColumnHeaderList[j]);
            }
            // The header list is kept in Tag because addSollBeleg2ListView reads each header's
            // FieldName from there to know which row column fills which list column.
            this.lstViewSollBelege.Tag = myColumnHeaderList;
        }

        /// <summary>
        /// Replaces the session's target with a new, unread SollBeleg that carries the session's
        /// Belegart. The form's field and the session then point to the same object.
        /// </summary>
        private void InitializeSollbeleg()
        {
            this.Sollbeleg = new SollBeleg(_session, this._dbManager, this._mandant, this._belegarten, null);
            this._session.Sollbeleg = this.Sollbeleg;
            this._session.Sollbeleg.Belegart = _session.Belegart;
        }

        /// <summary>
        /// Builds one list row from one table row, following the header order kept in Tag. The
        /// first header fills the item text and each later header adds a sub-item. A column missing
        /// from the table, or a DBNull value, becomes an empty string. Example: headers
        /// Referenznummer, Matchcode, Liefertermin with a row that has no Matchcode column give the
        /// text "R-12", then "" and the date text.
        /// </summary>
        private void addSollBeleg2ListView(DataRow drBeleg)
        {

            int farbe;
            ListViewItem lstItem = new ListViewItem();

            List<myColumnHeader> myColumnHeaders = (List<myColumnHeader>)this.lstViewSollBelege.Tag;
            for (int i = 0; i < myColumnHeaders.Count; i++)
            {
                myColumnHeader myColumnHeaderItem = myColumnHeaders[i];
                Object objFieldValue = null;
                if (drBeleg.Table.Columns.Contains(myColumnHeaders[i].FieldName))
                {
                    objFieldValue = drBeleg.IsNull(myColumnHeaders[i].FieldName) ? null : drBeleg[myColumnHeaders[i].FieldName];
                }

                if (i == 0)
                {
                    if (!(objFieldValue == null))
                    {
                        lstItem.Text = objFieldValue.ToString();
                    }
                    else
                    {
                        lstItem.Text = String.Empty;
                    }
                    continue;
                }
                if (!(objFieldValue == null))
                {
                    lstItem.SubItems.Add(objFieldValue.ToString());
                }
                else
                {
                    lstItem.SubItems.Add(String.Empty);
                }

            }



            // FarbeID is read without a check that the column exists, so every query, including
            // configured Grundlage templates, must return it as an int. Only values above 0 colour
            // the row, split by Tools.ParseRgb.
            farbe = drBeleg.IsNull("FarbeID") ? 0 : (int)drBeleg["FarbeID"];
            if (farbe > 0)
            {
                int r, g, b;
                Tools.ParseRgb(farbe, out r, out g, out b);
                lstItem.BackColor = Color.FromArgb(r, g, b);
            }

            this.lstViewSollBelege.Items.Add(lstItem);
        }

        /// <summary>
        /// Forwards to loadSollBelegeInList, which does the actual work.
        /// </summary>
        private void LoadSollBelegeInList(bool mitZusatzFilter)
        {
            this.loadSollBelegeInList(mitZusatzFilter);
        }

        /// <summary>
        /// Appends rows without clearing the list first. The menu handlers clear the items
        /// beforehand, and in the constructor InitializelstView has already cleared the list. A
        /// failure while adding rows shows the message and stops adding further rows.
        /// </summary>
        private void loadSollBelegeInList(bool mitZusatzFilter)
        {
            Cursor.Current = Cursors.WaitCursor;

            String sSQL = GetQuery(mitZusatzFilter);
            // Replaces _dtSollBelege with the new result, so list indices and table rows stay
            // matched after a refresh.
            this._dtSollBelege = this._dbManager.GetDataTable(sSQL, "abaMdeBelege");
            if (this._dtSollBelege != null)
            {
                try
                {
                    for (int i = 0; i < this._dtSollBelege.Rows.Count; i++)
                    {
                        DataRow drBeleg = _dtSollBelege.Rows[i];
                        this.addSollBeleg2ListView(drBeleg);
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("addSollBeleg2ListView" + "\n" + ex.Message + "\n" + ex.StackTrace, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
            }

            // Entry 1007 holds the search mode as a number. It is kept in txtEingabe.Tag, and in
            // mode 3 the position references are loaded now so that later scans of a position ID
            // can be resolved without another query.
            Structurs.Grundlage grdlg = _tools.Grundlage(1007);
            if (grdlg.Exist)
            {
                this.txtEingabe.Tag = grdlg.Wert; // hier sollen sich die Suchparameter merken werden
                int iSuchPara = Int32.Parse(_tools.Grundlage(1007).Wert);
                if (iSuchPara == 3)
                {
                    this.LoadBelegePositionen();
                }
            }
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Fills _dtBelegePositionenReferenz with the position references of every target that
        /// passes the same filter as the list.
        /// </summary>
        private void LoadBelegePositionen()
        {
            string sSQL = GetQuery2SollBelegePositionenReferenz();
            Cursor.Current = Cursors.WaitCursor;

            this._dtBelegePositionenReferenz = this._dbManager.GetDataTable(sSQL, "abaMdeBelegePositionen");
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Auto-loads only when there is no details preview for the type and the list holds exactly
        /// one entry. The selection handler is called directly with null arguments, because it
        /// fills the _aktuellSoll* fields that sollBelegLaden reads.
        /// </summary>
        private void loadEinzelnenSollBeleg()
        {
            if (_belegart.MitSollBelegeDetailsVorschau)
            {
                return;
            }

            if (lstViewSollBelege.Items.Count != 1)
            {
                return;
            }
            lstViewSollBelege.Items[0].Selected = true;

            this.lstViewSollBelege_SelectedIndexChanged(null, null);
            this.sollBelegLaden();
        }


        /// <summary>
        /// gibt den SQL String mit Filtern zurück.
        /// Pro Belegart gibt es verschiedene Filter. Siehe auch Belegart oder Erfasser -> Belegart-Sollbelegs Selektion...
        /// mitZusatzFilter bedeutet: suche unter der aktuellen beiden / erfasst unter einer anderen beliebigen Beleg
        /// </summary>
        private String GetQuery(bool mitZusatzFilter)
        {
            // PPS loading and picking types use the query variant that has the Endtermin and
            // FaBelId columns. The PPS branch of the selection handler reads those columns.
            string sSQL;
            if (this._belegart.IstPpsVerladungVK || this._belegart.IstKommissionierung)
            {
                sSQL = this.GetQuery2PPSFertigungsauftrageKommissionierung(mitZusatzFilter);
            }
            else
            {
                sSQL = GetQuery2SollBelege(mitZusatzFilter);
            }
            return sSQL;
        }

        /// <summary>
        /// Builds the WHERE part without the keyword. It keeps rows of this Mandant that are marked
        /// as targets (-1), not processed or edited, and of the current Kennzeichen. A row must
        /// also be unlocked, or locked with this Erfasser in InBearbeitung. InBearbeitung must be
        /// empty or name this Erfasser as one item of a comma list: for Erfasser "MK", the values
        /// "MK", "MK,AB", "AB,MK,CD" and "AB,MK" all match.
        /// </summary>
        private string GetQueryFilter2SollBelege()
        {
            string filter = string.Empty;
            filter = " abaMDEBelege.Mandant = " + _mandant.MandantID.ToString() +
                            " AND (abaMDEBelege.IstSollBeleg = -1)" +
                            " AND ((abaMDEBelege.SperrStatus = 0) OR (abaMDEBelege.SperrStatus = 1 AND abaMDEBelege.InBearbeitung = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + "))" +
                            " AND (abaMDEBelege.IstVerarbeitet <> -1)" +
                            " AND (abaMDEBelege.IstBearbeitet <> -1)" +
                            " AND (abaMDEBelege.MdeBelegkennzeichen = " + Tools.Str2Sql(_belegart.Kennzeichen) + ")" +
                            " AND (abaMDEBelege.InBearbeitung IS NULL " +
                                " OR abaMDEBelege.InBearbeitung = '' " +
                                " OR (  abaMDEBelege.InBearbeitung = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) +
                                        " OR abaMDEBelege.InBearbeitung = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) +
                                        " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser + ",%") +
                                        " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql("%," + _dbManager.Konfiguration.Settings.Erfasser + ",%") +
                                        " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql("%," + _dbManager.Konfiguration.Settings.Erfasser) +
                                    " )" +
                            ") ";
            return filter;
        }

        /// <summary>
        /// Picks the query in this order. First the additional filter, when it is requested and its
        /// entry exists. Then the type's own selection entry, when it is non-zero and exists. Then
        /// the general entry 1008. Last the built-in query.
        /// </summary>
        private String GetQuery2SollBelege(bool mitZusatzFilter)
        {

            String sSQL;
            int iFilter = this._session.aktuellerBeleg.Belegart.SelektionSollBelege;
            int ilFilterZusatz = this._session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter;

            // Configured entries are format templates: {0} receives the MandantID, {1} the value
            // Tools.Str2Sql gives for "%" + MachineID + "%", and {2} that of the Kennzeichen. For
            // MachineID "D7", {1} comes from "%D7%".
            if (mitZusatzFilter == true && this._tools.Grundlage(ilFilterZusatz).Exist) // selektion aus dem Grudlagen-Tabelle für Sollbelege
            {
                sSQL = String.Format(this._tools.Grundlage(ilFilterZusatz).Wert, this._mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
            }
            else if (iFilter != 0 && this._tools.Grundlage(iFilter).Exist)   // selektion aus dem Grudlagen-Tabelle für Sollbelege
            {
                sSQL = String.Format(this._tools.Grundlage(iFilter).Wert, this._mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
            }
            else if (this._tools.Grundlage(1008).Exist)
            {
                sSQL = String.Format(this._tools.Grundlage(1008).Wert, this._mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
            }
            else
            {
                // The customer matchcode from KHKKontokorrent, found through the recipient
                // account, takes precedence over the document's own Matchcode. The LEFT JOIN keeps
                // documents that have no account row.
                sSQL = "SELECT abaMDEBelege.Mandant ,abaMDEBelege.MachineID ,abaMDEBelege.SessionID ,abaMDEBelege.MdeBelID ,abaMDEBelege.ReferenzBelID" +
                                        " ,abaMDEBelege.Referenznummer ,abaMDEBelege.Liefertermin ,abaMDEBelege.VorgangID ,abaMDEBelege.FABelID ,abaMDEBelege.BelIdKHK" +
                                        " ,abaMDEBelege.Projektnummer ,abaMDEBelege.ProjektMatchcode ,abaMDEBelege.Bestellnummer ,abaMDEBelege.FarbeID ," +
                                    " COALESCE(KHKKontokorrent.Matchcode, abaMDEBelege.Matchcode) as Matchcode" +
                                    " FROM abaMDEBelege" +
                                    " LEFT JOIN KHKKontokorrent ON (abaMDEBelege.Mandant = KHKKontokorrent.Mandant AND KHKKontokorrent.Kto = abaMDEBelege.Empfaenger)";
                string filter = " WHERE" + GetQueryFilter2SollBelege() + " ORDER BY abaMDEBelege.Referenznummer,KHKKontokorrent.Matchcode";
                sSQL = sSQL + filter;
            }

            return sSQL;
        }

        /// <summary>
        /// Same order as GetQuery2SollBelege except that no per-type selection entry is consulted.
        /// The fallback entry here is 1009.
        /// </summary>
        private String GetQuery2PPSFertigungsauftrageKommissionierung(bool mitZusatzFilter)
        {
            String sSQL;

            int ilFilterZusatz = this._session.aktuellerBeleg.Belegart.SelektionSollBelegeZusatzFilter;

            if (mitZusatzFilter == true && this._tools.Grundlage(ilFilterZusatz).Exist) // selektion aus dem Grudlagen-Tabelle für Sollbelege
            {
                sSQL = String.Format(this._tools.Grundlage(ilFilterZusatz).Wert, this._mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
            }

            else if (this._tools.Grundlage(1009).Exist)
            {
                sSQL = String.Format(this._tools.Grundlage(1009).Wert, this._mandant.MandantID.ToString(), Tools.Str2Sql("%" + this._dbManager.Konfiguration.MachineID + "%"), Tools.Str2Sql(_belegart.Kennzeichen));
            }
            else
            {
                // Selects the columns the PPS display needs, Endtermin and FaBelId among them,
                // plus FarbeID, which addSollBeleg2ListView always reads.
                sSQL = "SELECT Mandant ,MachineID ,SessionID ,MdeBelID ,ReferenzBelID ,VorgangID" +
                             " ,Referenznummer ,Liefertermin ,FaBelId ,BelIdKHK ,Projektnummer ,ProjektMatchcode ," +
                            "Bestellnummer ,Endtermin ,FarbeID ,Matchcode FROM abaMDEBelege";
                string filter = " WHERE " + GetQueryFilter2SollBelege() +
                     " ORDER BY abaMDEBelege.ReferenzBelID" +
                     ",abaMDEBelege.FABelID ,abaMDEBelege.BelIdKHK" +
                     ",abaMDEBelege.Projektnummer ,abaMDEBelege.ProjektMatchcode" +
                     ",abaMDEBelege.Referenznummer,abaMDEBelege.Bestellnummer";
                sSQL = sSQL + filter;
            }

            return sSQL;
        }

        /// <summary>
        /// Lists position references only for headers that pass the list filter. The join on all
        /// four key parts ties each position to exactly one header, so a position ID can later be
        /// traced back to its header row in _dtSollBelege.
        /// </summary>
        private String GetQuery2SollBelegePositionenReferenz()
        {
            string sSQL = "SELECT abaMdeBelegePositionenReferenz.Mandant ,abaMdeBelegePositionenReferenz.MachineID" +
                        " ,abaMdeBelegePositionenReferenz.SessionID ,abaMdeBelegePositionenReferenz.MdeBelID" +
                        " ,abaMdeBelegePositionenReferenz.MdeBelPosID ,abaMdeBelegePositionenReferenz.ReferenzBelPosID" +
                        " FROM abaMdeBelegePositionenReferenz" +
                        " INNER JOIN abaMdeBelege" +
                        " ON ( abaMdeBelege.Mandant = abaMdeBelegePositionenReferenz.Mandant" +
                        " AND abaMdeBelege.MachineID = abaMdeBelegePositionenReferenz.MachineID" +
                        " AND abaMdeBelege.SessionID = abaMdeBelegePositionenReferenz.SessionID" +
                        " AND abaMdeBelege.MdeBelID = abaMdeBelegePositionenReferenz.MdeBelID" +
                        " )";
            string sFilter = " WHERE " + GetQueryFilter2SollBelege() +
                         " ORDER BY abaMdeBelegePositionenReferenz.Mandant ,abaMdeBelegePositionenReferenz.MachineID" +
                         " ,abaMdeBelegePositionenReferenz.SessionID ,abaMdeBelegePositionenReferenz.MdeBelID" +
                         " ,abaMdeBelegePositionenReferenz.MdeBelPosID";
            sSQL = sSQL + sFilter;
            return sSQL;
        }

        /// <summary>
        /// Decides whether the loaded target may be used and reports the answer through cancel. The
        /// checks run in order and the first failing one shows its message and stops. The data row
        /// comes from the form's Sollbeleg field, which the only caller also passes in as the
        /// argument.
        /// </summary>
        private void IstSollBelegGespert(SollBeleg sollBeleg, ref bool cancel)
        {
            cancel = false;
            // In the type's no-locking mode every other check is skipped and the target is
            // accepted as it is.
            if (sollBeleg.Belegart.SollbelegSperrModus == (int)belnetor.MDE.Device.App.Sollbeleg.EnumSollbelegSperrmodus.keine_Sperrung)
            {
                return;
            }
            // With locking enabled, offline mode always blocks, because the lock state cannot be
            // confirmed.
            if (!this._dbManager.Konfiguration.Settings.Online)
            {
                cancel = true;
                return;
            }
            if (Sollbeleg.dsSollBelegDataSource == null)
            {
                cancel = true;
                return;
            }
            DataTable dtSollbeleg = Sollbeleg.dsSollBelegDataSource.Tables[0];
            if (dtSollbeleg.Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5162);
                cancel = true;
                return;
            }

            // A missing value counts as 0, and -1 means the flag is set. A non-null value must be
            // a smallint, or the Int16 cast throws and sollBelegLaden's catch reports it.
            Int16 istBearbeitet = dtSollbeleg.Rows[0].IsNull("IstBearbeitet") ? (Int16)0 : (Int16)dtSollbeleg.Rows[0]["IstBearbeitet"];
            Int16 istVerarbeitet = dtSollbeleg.Rows[0].IsNull("IstVerarbeitet") ? (Int16)0 : (Int16)dtSollbeleg.Rows[0]["IstVerarbeitet"];
            Int16 sperrStatus = dtSollbeleg.Rows[0].IsNull("SperrStatus") ? (Int16)0 : (Int16)dtSollbeleg.Rows[0]["SperrStatus"];
            if (sperrStatus != 0)
            {
                Messages.ZeigeMeldung(5163);
                cancel = true;
                return;
            }

            if (istBearbeitet == -1)
            {
                Messages.ZeigeMeldung(5177);
                cancel = true;
                return;
            }

            if (istVerarbeitet == -1)
            {
                Messages.ZeigeMeldung(5178);
                cancel = true;
                return;
            }

            // An empty InBearbeitung means no device holds the target, so it is accepted.
            string inBearbeitung = dtSollbeleg.Rows[0].IsNull("InBearbeitung") ? string.Empty : (string)dtSollbeleg.Rows[0]["InBearbeitung"];
            if (inBearbeitung == string.Empty)
            {
                return;
            }
            if (inBearbeitung == _dbManager.Konfiguration.MachineID)
            {
                return;
            }
            // Accepts this machine's ID written in braces, such as "{D7}" for MachineID "D7".
            if (inBearbeitung == "{" + _dbManager.Konfiguration.MachineID + "}")
            {
                return;
            }
            // Also accepts any value that contains the machine ID as a substring, so a list such
            // as "X1,D7" passes for "D7".
            if (inBearbeitung != _dbManager.Konfiguration.MachineID && inBearbeitung.IndexOf(_dbManager.Konfiguration.MachineID) != -1)
            {
                return;
            }


            // Any other holder blocks use, with the same message as a nonzero SperrStatus.
            Messages.ZeigeMeldung(5163);
            cancel = true;
        }




        /// <summary>
        /// Looks on the publisher for parked live documents that belong to the chosen target and
        /// turns the user's answer into flags. A null result cancels, and no rows means none
        /// exists. One row prompts to continue it (Yes), start a new one (No) or cancel. Several
        /// rows prompt to show the list (Yes), start a new one (No) or cancel. Only the single-row
        /// Yes case stores a live key.
        /// </summary>
        private void istLivebelegZuSollBelegExistiert(SollBeleg sollBeleg,
                                                    out bool exist,
                                                    out bool geparkterMdeBelegfortsetzen,
                                                    out bool neueMdeBelegErstelen,
                                                    out bool vorhandeneMdeBelegeLaden,
                                                    out bool cancel)
        {
            exist = false;
            geparkterMdeBelegfortsetzen = false;
            neueMdeBelegErstelen = false;
            vorhandeneMdeBelegeLaden = false;
            cancel = false;

            // Matches live documents locked with SperrStatus 1 and not yet processed, with the
            // same Kennzeichen and ScanModus, that point to this target through ReferenzMdeBelId.
            // InBearbeitung must be null or this machine's ID, bare or in braces.
            string sqlExists = "SELECT MachineID, SessionID, MdeBelID, Belegdatum, Empfaenger, MdeErfasser, Referenznummer, ReferenzMachineId, ReferenzSessionId, ReferenzMdeBelId, ReferenzBelID" +
                " FROM abaMdeBelege" +
                " WHERE " +
                " MdeBelegkennzeichen = " + Tools.Str2Sql(this._session.aktuellerBeleg.Belegart.Kennzeichen) +
                " AND MdeBelegkennzeichen = " + Tools.Str2Sql(this._session.aktuellerBeleg.Belegart.Kennzeichen) +
                " AND ScanModus = " + this._session.aktuellerBeleg.Belegart.ScanModus.ToString() +
                " AND IstBearbeitet = 0" +
                " AND IstVerarbeitet = 0" +
                " AND SperrStatus = 1" +
                " AND ReferenzMdeBelId = " + sollBeleg.MdeBelID.ToString() +
                " AND (InBearbeitung IS NULL OR InBearbeitung = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID) + " OR InBearbeitung = " + Tools.Str2Sql("{" + this._dbManager.Konfiguration.MachineID + "}") + ")";

            // The query goes to the publisher rather than the local database, and a null result is
            // treated as a failure.
            DataTable dtExists = this._dbManager.GetDataTableFromPublisher(sqlExists, "abaMdeBelege");
            if (dtExists == null)
            {
                cancel = true;
                return;
            }

            if (dtExists.Rows.Count == 0)
            {
                cancel = false;
                exist = false;
                return;
            }

            // there is exactly one parked live delivery note
            if (dtExists.Rows.Count == 1)
            {
                exist = true;
                DialogResult dr = DialogResult.None;
                // The prompt names the target by its Referenznummer. If that is empty it uses the
                // Empfaenger, and failing both the MdeBelID.
                string referenznummer = string.Empty;
                if (!string.IsNullOrEmpty(sollBeleg.Referenznummer))
                {
                    referenznummer = sollBeleg.Referenznummer;
                }
                else
                if (!string.IsNullOrEmpty(sollBeleg.Empfaenger))
                {
                    referenznummer = sollBeleg.Empfaenger;
                }
                else
                {
                    referenznummer = sollBeleg.MdeBelID.ToString();
                }
                dr = Messages.ZeigeMeldung(5329, referenznummer);
                if (dr == DialogResult.Yes)
                {
                    // zu diesem live beleg springen
                    this._aktuellLiveBelegMachineID = (string)dtExists.Rows[0]["MachineID"];
                    // These casts require int SessionID and bigint MdeBelID columns.
                    // liveBelegLaden then loads exactly this document.
                    this._aktuellLiveBelegSessionID = (int)dtExists.Rows[0]["SessionID"];
                    this._aktuellLiveBelegBelID = (Int64)dtExists.Rows[0]["MdeBelID"];
                    geparkterMdeBelegfortsetzen = true;
                    neueMdeBelegErstelen = false;
                    cancel = false;
                    return;
                }
                else if (dr == DialogResult.No)
                {
                    //neuen live beleg anlegen
                    geparkterMdeBelegfortsetzen = false;
                    neueMdeBelegErstelen = true;
                    cancel = false;
                    return;
                }
                else
                {
                    geparkterMdeBelegfortsetzen = false;
                    neueMdeBelegErstelen = false;
                    cancel = true;
                    return;
                }
            }
            // Several parked documents cannot be chosen here, so Yes only asks the caller to show
            // the live list and pick one there.
            if (dtExists.Rows.Count > 1)
            {
                exist = true;
                string referenznummer = string.Empty;
                if (!string.IsNullOrEmpty(sollBeleg.Referenznummer))
                {
                    referenznummer = sollBeleg.Referenznummer;
                }
                else
                if (!string.IsNullOrEmpty(sollBeleg.Empfaenger))
                {
                    referenznummer = sollBeleg.Empfaenger;
                }
                else
                {
                    referenznummer = sollBeleg.MdeBelID.ToString();
                }
                DialogResult dr = DialogResult.None;
                dr = Messages.ZeigeMeldung(5330, referenznummer);
                if (dr == DialogResult.Yes)
                {
                    //zeige die liste der geparkteten liefelsheinen an
                    geparkterMdeBelegfortsetzen = false;
                    neueMdeBelegErstelen = false;
                    vorhandeneMdeBelegeLaden = true;
                    cancel = false;

                    return;
                }
                else if (dr == DialogResult.No)
                {
                    //neuen live beleg anlegen
                    geparkterMdeBelegfortsetzen = false;
                    neueMdeBelegErstelen = true;
                    vorhandeneMdeBelegeLaden = false;
                    cancel = false;

                    return;
                }
                else
                {
                    geparkterMdeBelegfortsetzen = false;
                    neueMdeBelegErstelen = false;
                    vorhandeneMdeBelegeLaden = false;
                    cancel = true;

                    return;
                }
            }


        }


        /// <summary>
        /// Runs a per-type stored procedure as a first attempt at search. It runs only online and
        /// only when the type names a procedure in SollBelegSuche. The first result row's MdeBelID
        /// is then selected in the list by suchenSollBeleg. If that ID is not among the listed
        /// rows, nothing is selected and no message is shown.
        /// </summary>
        private void suchenSollBelegOnlineMitEigenschaft(string eingabe)
        {
            if (!this._dbManager.Konfiguration.Settings.Online)
            {
                return;
            }

            if (this._session.aktuellerBeleg.Belegart.SollBelegSuche == string.Empty)
            {
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            // Lets the wait cursor appear before the procedure call, which may block for a while.
            Application.DoEvents();
            DataSet dsMeldungen = new DataSet("SollBeleg");
            List<SqlParameter> sqlParameters = new List<SqlParameter>();
            SqlParameter para = new SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
            para.Value = this._mandant.MandantID;
            sqlParameters.Add(para);

            para = new SqlParameter("@MachineID", System.Data.SqlDbType.VarChar);
            para.Value = this._dbManager.Konfiguration.MachineID;
            sqlParameters.Add(para);

            para = new SqlParameter("@MdeBelegkennzeichen", System.Data.SqlDbType.VarChar);
            para.Value = this._session.aktuellerBeleg.Belegart.Kennzeichen;
            sqlParameters.Add(para);

            // The procedure must accept these four parameters. The raw scanned text is passed
            // unchanged as @Parameter.
            para = new SqlParameter("@Parameter", System.Data.SqlDbType.VarChar);
            para.Value = eingabe;
            sqlParameters.Add(para);

            string query = this._session.aktuellerBeleg.Belegart.SollBelegSuche;
            dsMeldungen = this._dbManager.ExecuteProcedure(query, sqlParameters);
            Cursor.Current = Cursors.Default;
            if (dsMeldungen == null)
            {
                return;
            }

            dsMeldungen.DataSetName = "SollBeleg";
            if (dsMeldungen.Tables.Count == 0)
            {
                return;
            }
            if (dsMeldungen.Tables[0].Rows.Count == 0)
            {
                return;
            }

            // The cast requires MdeBelID to be a bigint. Any further result rows are ignored.
            Int64 mdeBelID = (Int64)dsMeldungen.Tables[0].Rows[0]["MdeBelID"];
            this.suchenSollBeleg(string.Empty, string.Empty, mdeBelID);
        }

        /// <summary>
        /// Entry point for a scanned or typed value. It clears any current selection, tries the
        /// online procedure, and stops if that left exactly one row selected. Otherwise it searches
        /// by the mode in entry 1007: a missing entry or 1 matches several key columns, 2 matches
        /// Referenznummer only, 3 treats the input as a position ID, and any other value does
        /// nothing.
        /// </summary>
        private void suchenSollBeleg(String eingabe)
        {
            int iSuchkriterium;
            if (this.lstViewSollBelege.SelectedIndices.Count > 0)
            {
                iSuchkriterium = this.lstViewSollBelege.SelectedIndices[0];
                this.lstViewSollBelege.Items[iSuchkriterium].Selected = false;
                this.lstViewSollBelege.Update();
            }

            // The current selection has already been cleared, so a single selection at this point
            // can only come from the online search.
            this.suchenSollBelegOnlineMitEigenschaft(eingabe);
            if (this.lstViewSollBelege.SelectedIndices.Count == 1)
            {
                return;
            }

            Structurs.Grundlage grdlg = _tools.Grundlage(1007);
            if (!grdlg.Exist)
            {
                this.suchenSollBeleg(eingabe, string.Empty, 0);
                return;
            }

            // Int32.Parse throws when the entry is not numeric. The entry is read again here
            // rather than through grdlg.
            int iSuchPara = Int32.Parse(_tools.Grundlage(1007).Wert);
            if (iSuchPara == 1)           //  First1: VorgangID, FaBelId, Referenznummer
            {
                this.suchenSollBeleg(eingabe, string.Empty, 0);
                return;
            }

            if (iSuchPara == 2)          //  Fist2: Referenznummer
            {
                this.suchenSollBeleg(string.Empty, eingabe, 0);
                return;
            }

            if (iSuchPara != 3)          //  Fist3: BelegPosId sonst Fehler melden und beenden
            {
                return;
            }

            // In mode 3 the input must be an integer. The catch also covers any exception raised
            // inside suchenSollBelegPosition. For "4711" the lookup runs, and for "A12" message
            // 407 is shown.
            int mdeBelPosId;
            try
            {
                mdeBelPosId = Int32.Parse(eingabe);
                this.suchenSollBelegPosition(mdeBelPosId);
            }
            catch
            {
                Messages.ZeigeMeldung(407);
            }
        }


        /// <summary>
        /// Searches _dtSollBelege in list order using the first non-empty criterion: free input,
        /// then Referenznummer, then MdeBelID. The first match is selected and loaded through
        /// sollBelegLaden. A message appears only for the two text criteria when nothing matches,
        /// so a search by ID alone fails without a message.
        /// </summary>
        private void suchenSollBeleg(string eingabe, string referenznummer, Int64 mdeBelID)
        {

            int vorgangId = 0;
            bool found = false;
            string refNummer = "";

            // With no rows loaded there is nothing to match, so the input is cleared and the
            // search ends.
            if (this._dtSollBelege == null || this._dtSollBelege.Rows.Count == 0)
            {
                this.txtEingabe.Text = "";
                return;
            }
            Cursor.Current = Cursors.WaitCursor;

            DataRow drBeleg;
            for (int i = 0; this._dtSollBelege.Rows.Count > i; i++)
            {
                drBeleg = this._dtSollBelege.Rows[i];
                try
                {
                    // Free input is compared in this order: VorgangID, FaBelId, Referenznummer
                    // ignoring case, then MdeBelID. Input "1023" therefore matches a row whose
                    // VorgangID, FaBelId or MdeBelID is 1023. Input "ab-7" matches Referenznummer
                    // "AB-7".
                    if (eingabe != string.Empty)
                    {
                        vorgangId = drBeleg.IsNull("VorgangID") ? 0 : (Int32)drBeleg["VorgangID"];
                        if (vorgangId.ToString() == eingabe)
                        {
                            found = true;
                        }
                        if (!found)
                        {
                            if ((drBeleg.IsNull("FaBelId") ? 0 : (Int32)drBeleg["FaBelId"]).ToString() == eingabe)
                            {
                                found = true;
                            }
                        }
                        if (!found)
                        {
                            refNummer = drBeleg.IsNull("Referenznummer") ? "" : (String)drBeleg["Referenznummer"];
                            if (refNummer.ToUpper() == eingabe.ToUpper())
                            {
                                found = true;
                            }
                        }
                        if (!found)
                        {
                            if ((drBeleg.IsNull("MdeBelID") ? 0 : (Int64)drBeleg["MdeBelID"]).ToString() == eingabe)
                            {
                                found = true;
                            }
                        }
                    }
                    else if (referenznummer != null && referenznummer != string.Empty)
                    {
                        // Mode 2 compares Referenznummer only, with case ignored through ToUpper
                        // on both sides.
                        refNummer = drBeleg.IsNull("Referenznummer") ? "" : (String)drBeleg["Referenznummer"];
                        if (refNummer.ToUpper() == referenznummer.ToUpper())
                        {
                            found = true;
                        }
                    }
                    else if (mdeBelID != 0)
                    {
                        Int64 dbMdeBelID = drBeleg.IsNull("MdeBelID") ? 0 : (Int64)drBeleg["MdeBelID"];
                        if (dbMdeBelID == mdeBelID)
                        {
                            found = true;
                        }
                    }

                    if (found)
                    {

                        // The row index doubles as the list index, since the rows and items line
                        // up. The selection handler is called directly so that the _aktuellSoll*
                        // fields are set before sollBelegLaden runs.
                        this.lstViewSollBelege.Items[i].Selected = true;
                        this.lstViewSollBelege_SelectedIndexChanged(null, null);
                        System.Windows.Forms.Application.DoEvents();
                        this.sollBelegLaden();
                        break;
                    }
                }
                catch
                {
                    // An exception for a row, such as an unexpected column type, drops the target
                    // and moves on to the next row. It ends the loop only if that row had already
                    // matched.
                    this.Sollbeleg = null;
                    if (found)
                    {
                        break;
                    }
                }
            }
            Cursor.Current = Cursors.Default;

            // The input is cleared after every search, found or not, so the next scan starts with
            // an empty field.
            this.txtEingabe.Text = "";
            if (!found)
            {
                if (eingabe != string.Empty)
                {
                    Messages.ZeigeMeldung(5141, "VorgangID,FaBelId,Referenznummer: '" + eingabe + "'|");
                }
                else if (referenznummer != null && referenznummer != string.Empty)
                {
                    Messages.ZeigeMeldung(5141, "Referenznummer " + referenznummer + "|");
                }
                this.txtEingabe.Focus();
            }
        }

        /// <summary>
        /// Resolves a position ID in two steps. First it finds the reference row whose
        /// ReferenzBelPosID matches, giving the header key (Mandant, MachineID, SessionID,
        /// MdeBelID). Then it looks for that key in _dtSollBelege and selects the item at the same
        /// index. If the header is not among the listed rows, nothing is selected and no message is
        /// shown.
        /// </summary>
        private void suchenSollBelegPosition(Int32 mdeBelPosId)
        {
            bool found = false;
            Int16 mandant = 0;
            string machineId = string.Empty;
            Int32 sessionId = 0;
            Int64 mdeBelId = -1;
            // The table must already be loaded, which loadSollBelegeInList does in mode 3, the
            // only mode that reaches this method.
            if (this._dtBelegePositionenReferenz.Rows.Count == 0)
            {
                this.txtEingabe.Text = "";
                return;
            }

            DataRow drBelegPosReferenz = null;
            for (int i = 0; this._dtBelegePositionenReferenz.Rows.Count > i; i++)
            {
                drBelegPosReferenz = this._dtBelegePositionenReferenz.Rows[i];

                // Only the first matching reference row counts. Each cast requires the exact
                // column type: int, smallint, varchar or bigint.
                if ((Int32)drBelegPosReferenz["ReferenzBelPosID"] == mdeBelPosId)
                {

                    mandant = (Int16)drBelegPosReferenz["Mandant"];
                    machineId = (string)drBelegPosReferenz["MachineID"];
                    sessionId = (Int32)drBelegPosReferenz["SessionID"];
                    mdeBelId = (Int64)drBelegPosReferenz["MdeBelID"];
                    found = true;
                    break;
                }
            }

            this.txtEingabe.Text = "";
            if (found)
            {
                int listId = -1;
                for (int i = 0; this._dtSollBelege.Rows.Count > i; i++)
                {
                    if ((Int16)this._dtSollBelege.Rows[i]["Mandant"] == mandant
                        && (string)this._dtSollBelege.Rows[i]["MachineID"] == machineId
                        && (Int32)this._dtSollBelege.Rows[i]["SessionID"] == sessionId
                        && (Int64)this._dtSollBelege.Rows[i]["MdeBelID"] == mdeBelId
                        )
                    {
                        listId = i;
                        break;
                    }
                }

                // Loading follows the same steps as a direct search: select the item, refresh the
                // key fields, then run sollBelegLaden.
                if (listId >= 0)
                {
                    this.lstViewSollBelege.Items[listId].Selected = true;
                    this.lstViewSollBelege_SelectedIndexChanged(null, null);
                    System.Windows.Forms.Application.DoEvents();
                    this.sollBelegLaden();
                    return;
                }
            }
            else
            {
                Messages.ZeigeMeldung(5141, "BelegPositionID " + mdeBelPosId.ToString() + "|");
                this.txtEingabe.Focus();
            }
        }

        /// <summary>
        /// Loads the selected target and runs every check before accepting it. The steps are: read,
        /// lock check, optional details preview, device lock through DCM, initialisation check,
        /// position validation, copying to the session, memo, proposal, then OK. Any failure sets
        /// both Sollbeleg references to null and returns without setting DialogResult. Callers test
        /// for null to see whether it worked.
        /// </summary>
        private void sollBelegLaden()
        {
            // 0 means no row is selected. See lstViewSollBelege_SelectedIndexChanged.
            if (this._aktuellSollBelID == 0)
            {
                Messages.ZeigeMeldung(5035);
                return;
            }

            // A new object is created for each attempt, so a failed earlier attempt leaves nothing
            // behind in the session.
            this.Sollbeleg = null;
            this.InitializeSollbeleg();
            DialogResult drResult = DialogResult.None;
            string messageBoxText = string.Empty;
            bool cancel = false;

            try
            {
                this.Sollbeleg.ReadBeleg(this._aktuellSollMachineID, this._aktuellSollSessionID, this._aktuellSollBelID);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this._session.Sollbeleg = null;
                this.Sollbeleg = null;
                string errorLog = "frmAuswahlSollbelegeLive.sollBelegLaden - " + ex.Message + "\n" + " Exception.StackTrace-" + ex.StackTrace;
                Log.Save(errorLog);
                return;
            }

            try
            {
                // The lock check reads the Belegart from the target, so it must be set from the
                // session after ReadBeleg and before the check.
                this.Sollbeleg.Belegart = this._session.Belegart;
                this.IstSollBelegGespert(this.Sollbeleg, ref cancel);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this._session.Sollbeleg = null;
                this.Sollbeleg = null;
                string errorLog = "frmAuswahlSollbelegeLive.sollBelegLaden - " + ex.Message + "\n" + " Exception.StackTrace-" + ex.StackTrace;
                Log.Save(errorLog);
                return;
            }

            if (cancel)
            {
                this._session.Sollbeleg = null;
                this.Sollbeleg = null;
                return;
            }

            if (this._belegart.MitSollBelegPositionenDetailsVorschau)
            {
                Cursor.Current = Cursors.WaitCursor;
                drResult = this.Sollbeleg.OpenBelegdetailsForm();
                Cursor.Current = Cursors.Default;

                // Cancelling the preview releases the lock the preview left on the target before
                // it is dropped.
                if (drResult == DialogResult.Cancel)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    this.Sollbeleg.BelegEntsperren();
                    Cursor.Current = Cursors.Default;
                    this._session.Sollbeleg = null;
                    this.Sollbeleg = null;
                    return;
                }
            }

            // On every platform other than desktop Windows, an initialised target is also locked
            // through a DCM step. An exception reports the error and drops the target, and a
            // cancel marks the target as not initialised.
            if (PlatformDetector.GetPlatform() != Platform.Win32NT)
            {
                if (this.Sollbeleg.IsInitialize)
                {
                    DcmContextSollBeleg ctx = new DcmContextSollBeleg(DCMDefinitionList.Belege_Sperren_SollBeleg, this._dbManager.GetServerConnectionString(), this._mandant.Erfasser, this._mandant.MandantID, this.Sollbeleg.ReferenzBelID, this.Sollbeleg.Belegart.IstVKBeleg);
                    DcmManager.Instance.ExecuteDcm(ctx);
                    if (ctx.Exception != null)
                    {
                        MessageBox.Show(ctx.Exception.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                        this._session.Sollbeleg = null;
                        this.Sollbeleg = null;
                        return;
                    }
                    this.Sollbeleg.IsInitialize = !ctx.Cancel;
                    if (ctx.Cancel)
                    {
                        this._session.Sollbeleg = null;
                        this.Sollbeleg = null;
                        return;
                    }
                }
            }

            // Catches targets that ReadBeleg did not initialise, as well as those that the DCM
            // step cancelled.
            if (!this.Sollbeleg.IsInitialize)
            {
                Messages.ZeigeMeldung(5037, this._aktuellSollBelID.ToString());
                this._session.Sollbeleg = null;
                this.Sollbeleg = null;
                return;
            }


            // cancel is still false here, because every path that set it has already returned. The
            // messages from the position check are shown as one text.
            this.Sollbeleg.ValidateSollPositionen(out messageBoxText, ref cancel);
            if (cancel)
            {
                MessageBox.Show(messageBoxText, "MDE Belege", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this._session.Sollbeleg = null;
                this.Sollbeleg = null;
                return;
            }

            // Copies the target's values into the current document before the memo dialog and the
            // proposal step work on that document.
            this._session.CopyValues();

            // The memo dialog opens when the target has a memo or when the type always asks for
            // one (value 1).
            if (!string.IsNullOrEmpty(this.Sollbeleg.Memo) || this._belegart.MitDialogBelegMemo == 1)
            {
                this._session.aktuellerBeleg.OpenMemoDialog();
            }

            // Proposing a target position needs the database, so it is skipped offline.
            if (this._belegart.VorschlagSollPosition != 0 && this._dbManager.Konfiguration.Settings.Online)
            {
                this.Sollbeleg.InitSollBelegZuVorschlagPosition(this._session.aktuellerBeleg);
            }

            ActivityLog.SollBeleg(this.Sollbeleg);

            // Closes the modal dialog with OK, unless a later step in the caller resets the
            // result.
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Runs after a successful sollBelegLaden and decides whether to start fresh or continue a
        /// parked live document. Any missing session object means no target was loaded, and then
        /// nothing happens.
        /// </summary>
        private void liveBelegZuSollBelegLaden()
        {
            if (this._session == null)
            {
                return;
            }
            if (this._session.aktuellerBeleg == null)
            {
                return;
            }
            if (this._session.Sollbeleg == null)
            {
                return;
            }

            bool exist, geparkterMdeBelegfortsetzen, neueMdeBelegErstelen, vorhandeneMdeBelegeLaden, cancel;
            this.istLivebelegZuSollBelegExistiert(this._session.Sollbeleg,
                out exist,
                out geparkterMdeBelegfortsetzen,
                out neueMdeBelegErstelen,
                out vorhandeneMdeBelegeLaden,
                out cancel);

            if (cancel)
            {
                this._session.Sollbeleg = null;
                this.Sollbeleg = null;
                // Resets the OK that sollBelegLaden set, so frmAuswahlSollbelegeLive_Closing keeps
                // the form open and the user can choose again.
                this.DialogResult = DialogResult.None;
                return;
            }

            // With no parked document, or when the user chooses a new one, the OK from
            // sollBelegLaden stands and a new live document is started from the target.
            if (!exist)
            {
                return;
            }

            // Continues the single parked document, whose key istLivebelegZuSollBelegExistiert
            // stored. On success that sets OK again.
            if (geparkterMdeBelegfortsetzen)
            {
                this.liveBelegLaden();
                return;
            }

            if (neueMdeBelegErstelen)
            {
                return;
            }
            if (vorhandeneMdeBelegeLaden)
            {
                // Ends the modal dialog with Retry, drops the target and selects the live tab, so
                // the caller can react by showing the parked documents.
                this.DialogResult = DialogResult.Retry;
                this._session.Sollbeleg = null;
                this.Sollbeleg = null;
                this.tabMain.SelectedIndex = 1;
                return;
            }

            return;

        }

        /// <summary>
        /// Sets the menu text from the string table. The constructor later replaces the title set
        /// here with the type's Bezeichnung.
        /// </summary>
        private void CaptionsInit()
        {
            this.Text = "*".String(243).String; // sollbelege";
            this.menuAktualisieren.Text = "*".String(84).String; // "Aktualisieren";
        }


        /// <summary>
        /// Only Enter (character 13) starts a search. A null or empty field is ignored, and the
        /// text is trimmed before searching.
        /// </summary>
        private void txtScanFeld_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != 13)
            {
                return;
            }
            if (null == this.txtEingabe.Text)
            {
                return;
            }
            if (this.txtEingabe.Text == string.Empty)
            {
                return;
            }

            this.suchenSollBeleg(this.txtEingabe.Text.Trim());
        }

        /// <summary>
        /// OK handler of the target tab. It returns at once if a result is already OK, so a second
        /// tap does not load again. The three steps run in order, and the latter two do nothing
        /// once the session target is null.
        /// </summary>
        private void ok()
        {
            if (DialogResult == DialogResult.OK)
            {
                return;
            }
            try
            {
                this.sollBelegLaden();
                this.liveBelegZuSollBelegLaden();
                this.sollPositionZuordnen();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this.Sollbeleg = null;
                return;
            }
            // A null Sollbeleg means some step failed or cancelled, so focus returns to the input
            // for the next scan.
            if (this.Sollbeleg == null)
            {
                this.txtEingabe.Focus();
            }
        }

        /// <summary>
        /// The live list has fixed columns, unlike the target list. Their order must match the
        /// sub-item order in getLstItemLivebeleg.
        /// </summary>
        private void initializelstViewLivebelege()
        {
            this.lstViewLivebelege.Clear();
            this.lstViewLivebelege.View = View.Details;
            this.lstViewLivebelege.CheckBoxes = false;
            this.lstViewLivebelege.FullRowSelect = true;

            BrauserFields brf = new BrauserFields(this._dbManager);
            List<myColumnHeader> myColumnHeaderList = brf.GetColumnHeaderList(this._belegart.SollBelegBrowserID);

            ColumnHeader colMdeBelID = new ColumnHeader();
            colMdeBelID.Text = "MdeBelID";
            colMdeBelID.TextAlign = HorizontalAlignment.Left;
            // Width 0 hides the MdeBelID column while keeping it as the item text.
            colMdeBelID.Width = 0;
            this.lstViewLivebelege.Columns.Add(colMdeBelID);

            ColumnHeader colBelegdatum = new ColumnHeader();
            colBelegdatum.Text = "Belegdatum";
            colBelegdatum.TextAlign = HorizontalAlignment.Left;
            // Width -2 lets the list view size the column to its header text.
            colBelegdatum.Width = -2;
            this.lstViewLivebelege.Columns.Add(colBelegdatum);

            ColumnHeader colBelegnummer = new ColumnHeader();
            colBelegnummer.Text = "Belegnummer";
            colBelegnummer.TextAlign = HorizontalAlignment.Left;
            colBelegnummer.Width = -2;
            this.lstViewLivebelege.Columns.Add(colBelegnummer);

            ColumnHeader colEmpfaenger = new ColumnHeader();
            colEmpfaenger.Text = "Empfaenger";
            colEmpfaenger.TextAlign = HorizontalAlignment.Left;
            colEmpfaenger.Width = -2;
            this.lstViewLivebelege.Columns.Add(colEmpfaenger);

            ColumnHeader colErfasser = new ColumnHeader();
            colErfasser.Text = "MdeErfasser";
            colErfasser.TextAlign = HorizontalAlignment.Left;
            colErfasser.Width = -2;
            this.lstViewLivebelege.Columns.Add(colErfasser);
        }

        /// <summary>
        /// Fills the live list from the publisher. true lists this machine's locked and unprocessed
        /// live documents of the current Kennzeichen. false lists those of every machine that no
        /// device is working on (InBearbeitung null). Both exclude ScanModus 0 and sort by
        /// Belegdatum.
        /// </summary>
        private void liveBelegeLaden(bool eigeneBelege)
        {
            string sql = string.Empty;
            if (eigeneBelege)
            {
                sql = "SELECT Mandant, MachineID, SessionID, MdeBelID, Belegdatum, Empfaenger, Referenznummer, MdeErfasser, ReferenzMachineId, ReferenzSessionId, ReferenzMdeBelId, ReferenzBelID" +
                              " FROM abaMdeBelege" +
                              " WHERE " +
                              " MachineID = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID) +
                              " AND MdeBelegkennzeichen = " + Tools.Str2Sql(this._session.aktuellerBeleg.Belegart.Kennzeichen) +
                              " AND ScanModus <> 0" +
                              " AND IstBearbeitet = 0" +
                              " AND IstVerarbeitet = 0" +
                              " AND SperrStatus = 1 ORDER BY Belegdatum";
            }
            else
            {
                sql = "SELECT Mandant, MachineID, SessionID, MdeBelID, Belegdatum, Empfaenger, Referenznummer, MdeErfasser, ReferenzMachineId, ReferenzSessionId, ReferenzMdeBelId, ReferenzBelID" +
                                            " FROM abaMdeBelege" +
                                            " WHERE " +
                                            " MdeBelegkennzeichen = " + Tools.Str2Sql(this._session.aktuellerBeleg.Belegart.Kennzeichen) +
                                            " AND ScanModus <> 0" +
                                            " AND IstBearbeitet = 0" +
                                            " AND IstVerarbeitet = 0" +
                                            " AND abaMDEBelege.SperrStatus = 1" +
                                            " AND InBearbeitung IS NULL ORDER BY Belegdatum";
            }

            // Items are cleared before the query, so a null or empty result leaves an empty list.
            this.lstViewLivebelege.Items.Clear();
            Cursor.Current = Cursors.WaitCursor;

            this._dtLiveBelege = this._dbManager.GetDataTableFromPublisher(sql, "abaMdeBelege");
            Cursor.Current = Cursors.Default;

            if (this._dtLiveBelege == null)
            {
                return;
            }

            if (this._dtLiveBelege.Rows.Count == 0)
            {
                return;
            }

            DataRow drLivebeleg;
            for (int i = 0; i < this._dtLiveBelege.Rows.Count; i++)
            {
                drLivebeleg = _dtLiveBelege.Rows[i];
                ListViewItem lstItem = this.getLstItemLivebeleg(drLivebeleg);
                this.lstViewLivebelege.Items.Add(lstItem);

            }
        }

        /// <summary>
        /// Builds one list row. MdeBelID is the item text and must be a non-null bigint. A null
        /// Belegdatum appears as an empty cell, and any other date uses the two-digit year format
        /// "yy.MM.dd HH:mm".
        /// </summary>
        private ListViewItem getLstItemLivebeleg(DataRow dr)
        {
            if (null == dr)
            {
                return null;
            }

            ListViewItem lstItem = new ListViewItem();
            Int64 belID = (Int64)dr["MdeBelID"];
            // A null date becomes DateTime's default value, which the check below treats as "no
            // date".
            DateTime belegdatum = dr.IsNull("Belegdatum") ? new DateTime() : (DateTime)dr["Belegdatum"];
            string referenznummer = dr.IsNull("referenznummer") ? string.Empty : (string)dr["referenznummer"];
            string empfaenger = (dr.IsNull("Empfaenger")) ? string.Empty : (string)dr["Empfaenger"];
            string mdeErfasser = (dr.IsNull("MdeErfasser")) ? string.Empty : (string)dr["MdeErfasser"];


            lstItem.Text = belID.ToString();
            if (belegdatum == new DateTime())
            {
                lstItem.SubItems.Add("");
            }
            else
            {
                lstItem.SubItems.Add(belegdatum.ToString("yy.MM.dd HH:mm"));
            }
            lstItem.SubItems.Add(referenznummer);
            lstItem.SubItems.Add(empfaenger);
            lstItem.SubItems.Add(mdeErfasser);
            return lstItem;
        }

        /// <summary>
        /// OK handler of the live tab. The selection handler put the live document's reference key
        /// into the _aktuellSoll* fields, so sollBelegLaden loads the target this live document
        /// belongs to. liveBelegLaden then loads the live document itself, and the target positions
        /// are assigned only if both are present.
        /// </summary>
        private void okLiveBeleg()
        {
            if (DialogResult == DialogResult.OK)
            {
                return;
            }
            try
            {
                this.sollBelegLaden();
                this.liveBelegLaden();
                if (this._session.aktuellerBeleg == null)
                {
                    return;
                }
                if (this._session.Sollbeleg == null)
                {
                    return;
                }
                this.sollPositionZuordnen();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return;
            }
        }
        /// <summary>
        /// Hands the loaded target to the current document so it can match its positions. This
        /// needs the session, the current document and the target all to be present.
        /// </summary>
        private void sollPositionZuordnen()
        {
            if (this._session == null)
            {
                return;
            }
            if (this._session.aktuellerBeleg == null)
            {
                return;
            }
            if (this._session.Sollbeleg == null)
            {
                return;
            }

            this._session.aktuellerBeleg.SollPositionenZuordnen(this._session.Sollbeleg);
        }

        /// <summary>
        /// Loads the live document whose key is in _aktuellLiveBeleg* into session.aktuellerBeleg.
        /// It locks the document, checks the lock, and then loads its positions as a parked
        /// document. Every failure resets the current document and drops the session target. On
        /// success the dialog result is set to OK.
        /// </summary>
        private void liveBelegLaden()
        {
            if (this._aktuellLiveBelegBelID == 0)
            {
                Messages.ZeigeMeldung(5326);
                return;
            }

            // Processing pending messages between cursor changes lets the wait cursor show before
            // the blocking reads that follow. The same pattern appears again below.
            Cursor.Current = Cursors.Default;
            Application.DoEvents();
            System.Windows.Forms.Cursor.Show();
            Cursor.Current = Cursors.WaitCursor;
            System.Windows.Forms.Cursor.Show();
            Application.DoEvents();

            String messageBoxText = string.Empty;

            bool cancel = false;

            try
            {
                // A read failure resets the current document, so no partly read data stays in the
                // session.
                this._session.aktuellerBeleg.ReadBeleg(this._aktuellLiveBelegMachineID, this._aktuellLiveBelegSessionID, this._aktuellLiveBelegBelID);
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                Application.DoEvents();
                System.Windows.Forms.MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this._session.aktuellerBeleg.Reset();
                return;
            }


            try
            {
                // The lock is set before the check below. When online, SendSql sends the pending
                // statements, so the check sees the document as locked.
                this._session.aktuellerBeleg.SperrenLiveBeleg();
                if (this._dbManager.Konfiguration.Settings.Online)
                {
                    this._dbManager.SendSql();
                }
                this.IstliveBelegGespert(ref cancel);
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                Application.DoEvents();
                System.Windows.Forms.MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this._session.Sollbeleg = null;
                this._session.aktuellerBeleg.Reset();
                return;
            }


            // Resets the document and then releases the lock it set just before, so a rejected
            // document is not left locked.
            if (cancel)
            {
                Cursor.Current = Cursors.Default;
                Application.DoEvents();
                this._session.Sollbeleg = null;
                this._session.aktuellerBeleg.Reset();

                this._session.aktuellerBeleg.EntsperrenLiveBeleg();
                return;
            }

            if (!this._session.aktuellerBeleg.IsInitialize)
            {
                Cursor.Current = Cursors.Default;
                Application.DoEvents();
                Messages.ZeigeMeldung(5037, this._aktuellLiveBelegBelID.ToString());
                this._session.Sollbeleg = null;
                this._session.aktuellerBeleg.Reset();
                return;
            }

            if (cancel)
            {
                Messages.ZeigeMeldung(5037, this._aktuellLiveBelegBelID.ToString());
                this._session.Sollbeleg = null;
                this._session.aktuellerBeleg.Reset();
                return;
            }

            try
            {
                Cursor.Current = Cursors.Default;
                Application.DoEvents();
                System.Windows.Forms.Cursor.Show();
                Cursor.Current = Cursors.WaitCursor;
                System.Windows.Forms.Cursor.Show();
                Application.DoEvents();

                // Marks the document as parked before loading its positions, then updates its save
                // permission from the loaded position list. The resource position is cleared on
                // both documents.
                this._session.aktuellerBeleg.IstGeparkteBeleg = true;
                this._session.aktuellerBeleg.BelegPositionenLaden();
                this._session.aktuellerBeleg.SetSaveZullasig(this._session.aktuellerBeleg.BelPosList);
                this._session.aktuellerBeleg.ResourcePosition = null;
                this._session.Sollbeleg.ResourcePosition = null;
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                Application.DoEvents();
                System.Windows.Forms.MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                this._session.Sollbeleg = null;
                this._session.aktuellerBeleg.Reset();
                return;
            }

            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Counterpart of IstSollBelegGespert for the live document. Offline mode, missing data or
        /// no rows block use. Unlike that check, a SperrStatus of 0 blocks here, because a parked
        /// document must still be locked.
        /// </summary>
        private void IstliveBelegGespert(ref bool cancel)
        {
            cancel = false;
            if (!this._dbManager.Konfiguration.Settings.Online)
            {
                cancel = true;
                return;
            }
            if (this._session.aktuellerBeleg.dsBelegDataSource == null)
            {
                cancel = true;
                return;
            }
            DataTable dtLivebeleg = this._session.aktuellerBeleg.dsBelegDataSource.Tables[0];
            if (dtLivebeleg.Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5327);
                cancel = true;
                return;
            }

            Int16 istBearbeitet = dtLivebeleg.Rows[0].IsNull("IstBearbeitet") ? (Int16)0 : (Int16)dtLivebeleg.Rows[0]["IstBearbeitet"];
            Int16 istVerarbeitet = dtLivebeleg.Rows[0].IsNull("IstVerarbeitet") ? (Int16)0 : (Int16)dtLivebeleg.Rows[0]["IstVerarbeitet"];
            Int16 sperrStatus = dtLivebeleg.Rows[0].IsNull("SperrStatus") ? (Int16)0 : (Int16)dtLivebeleg.Rows[0]["SperrStatus"];
            if (sperrStatus == 0)
            {
                Messages.ZeigeMeldung(5328);
                cancel = true;
                return;
            }

            if (istBearbeitet == -1)
            {
                Messages.ZeigeMeldung(5331);
                cancel = true;
                return;
            }

            if (istVerarbeitet == -1)
            {
                Messages.ZeigeMeldung(5178);
                cancel = true;
                return;
            }

            // Only an empty value, the machine ID, or the machine ID in braces is accepted. Unlike
            // the target check there is no substring match, so "X1,D7" is rejected for "D7".
            string inBearbeitung = dtLivebeleg.Rows[0].IsNull("InBearbeitung") ? string.Empty : (string)dtLivebeleg.Rows[0]["InBearbeitung"];
            if (inBearbeitung == string.Empty)
            {
                return;
            }
            if (inBearbeitung == _dbManager.Konfiguration.MachineID)
            {
                return;
            }
            if (inBearbeitung == "{" + _dbManager.Konfiguration.MachineID + "}")
            {
                return;
            }

            Messages.ZeigeMeldung(5331, this._session.aktuellerBeleg.MdeBelID.ToString());
            cancel = true;
        }


        /// <summary>
        /// Copies the single selected row's key into the _aktuellSoll* fields and fills the three
        /// value labels. No selection or several selected rows clear the key to 0 and blank the
        /// labels. Other methods also call this directly with null arguments after selecting an
        /// item in code.
        /// </summary>
        private void lstViewSollBelege_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.lstViewSollBelege.SelectedIndices.Count > 1 || this.lstViewSollBelege.SelectedIndices.Count == 0)
            {
                this._aktuellSollBelID = 0;
                this.lbl11.Text = "";
                this.lbl22.Text = "";
                this.lbl33.Text = "";
                return;
            }

            int indexXXX = this.lstViewSollBelege.SelectedIndices[0];
            // Returns without clearing the labels or the key when the table is empty, so the
            // previous values remain.
            if (this._dtSollBelege.Rows.Count == 0 || indexXXX > this._dtSollBelege.Rows.Count)
            {
                return;
            }

            DataRow drBeleg = this._dtSollBelege.Rows[indexXXX];
            this._aktuellSollMachineID = drBeleg.IsNull("MachineID") ? "" : (String)drBeleg["MachineID"];
            this._aktuellSollSessionID = drBeleg.IsNull("SessionID") ? 0 : (Int32)drBeleg["SessionID"];
            this._aktuellSollBelID = drBeleg.IsNull("MdeBelID") ? 0 : (Int64)drBeleg["MdeBelID"];
            this._aktuellSollReferenzBelID = drBeleg.IsNull("ReferenzBelID") ? 0 : (Int32)drBeleg["ReferenzBelID"];

            DateTime termin;
            int fabelid;
            // PPS loading shows FaBelId, Endtermin and ProjektMatchcode, matching the captions
            // InitLabels chose. A null date becomes DateTime(0) and is formatted with the current
            // date format.
            if (this._belegart.IstPpsVerladungVK)
            {
                termin = drBeleg.IsNull("Endtermin") ? new DateTime(0) : (DateTime)drBeleg["Endtermin"];
                fabelid = drBeleg.IsNull("FaBelId") ? 0 : (Int32)drBeleg["FaBelId"];
                this.lbl11.Text = fabelid.ToString();
                this.lbl22.Text = termin.ToString(Tools.CurrentDateFormat);
                this.lbl33.Text = drBeleg.IsNull("ProjektMatchcode") ? "" : (String)drBeleg["ProjektMatchcode"];
                return;
            }
            termin = drBeleg.IsNull("Liefertermin") ? new DateTime(0) : (DateTime)drBeleg["Liefertermin"];
            this.lbl11.Text = drBeleg.IsNull("Referenznummer") ? "" : (String)drBeleg["Referenznummer"];
            this.lbl22.Text = termin.ToString(Tools.CurrentDateFormat);
            this.lbl33.Text = drBeleg.IsNull("Matchcode") ? "" : (String)drBeleg["Matchcode"];
            return;
        }

        /// <summary>
        /// Reloads the list with the additional filter. The columns stay, and only the items are
        /// cleared.
        /// </summary>
        private void menuAktualisieren_Click(object sender, EventArgs e)
        {
            this.lstViewSollBelege.Items.Clear();
            this.LoadSollBelegeInList(true);
        }

        /// <summary>
        /// Reloads the list without the additional filter, falling back to the type's own
        /// selection.
        /// </summary>
        private void menuAlleFreigaben_Click(object sender, EventArgs e)
        {
            this.lstViewSollBelege.Items.Clear();
            this.LoadSollBelegeInList(false);
        }

        /// <summary>
        /// Saves the position for the next form. On desktop Windows it also records this form as
        /// the parent, which the next activated form hides.
        /// </summary>
        private void frmAuswahlSollbelege_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        /// <summary>
        /// Restores the shared position, shows the form and, on desktop Windows, hides the recorded
        /// parent form unless it is this one.
        /// </summary>
        private void frmAuswahlSollbelege_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Platform.Win32NT &&
                 Konfigurator.FormParent != null &&
                 Konfigurator.FormParent.Name != this.Name)
            {
                Konfigurator.FormParent.Visible = false;
            }
        }

        /// <summary>
        /// On desktop Windows any resize snaps back to the shared form size.
        /// </summary>
        private void frmAuswahlSollbelege_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Platform.Win32NT)
            {
                return;
            }

            this.Size = Konfigurator.FormSize;
        }

        /// <summary>
        /// Picture boxes act as buttons. Click does the work, while MouseDown and MouseUp only swap
        /// the images.
        /// </summary>
        private void imgOK_Click(object sender, EventArgs e)
        {
            this.ok();
        }

        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        /// <summary>
        /// Setting Cancel ends the modal dialog and lets the Closing handler allow the close.
        /// </summary>
        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        /// <summary>
        /// Shows only this machine's parked documents.
        /// </summary>
        private void menuMeineBelege_Click(object sender, EventArgs e)
        {
            this.liveBelegeLaden(true);
        }

        /// <summary>
        /// Shows unclaimed parked documents from every machine.
        /// </summary>
        private void menuAlleBelege_Click(object sender, EventArgs e)
        {
            this.liveBelegeLaden(false);
        }

        private void imgLivebelegOK_Click(object sender, EventArgs e)
        {
            this.okLiveBeleg();
        }

        private void imgLivebelegOK_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgLivebelegOK_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        /// <summary>
        /// Sets Cancel before Close so that frmAuswahlSollbelegeLive_Closing does not block the
        /// close.
        /// </summary>
        private void imgLiveBelegAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void imgLiveBelegAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgLiveBelegAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        /// <summary>
        /// Copies the selected live row's key into _aktuellLiveBeleg* and updates the three labels.
        /// No selection or several selected rows clear the key to 0.
        /// </summary>
        private void lstViewLivebelege_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.lstViewLivebelege.SelectedIndices.Count > 1 || this.lstViewLivebelege.SelectedIndices.Count == 0)
            {
                this._aktuellLiveBelegBelID = 0;
                this.lblLiveBelID.Text = "";
                this.lblLiveBelegdatum.Text = "";
                this.lblLiveBelegErfasser.Text = "";
                return;
            }

            int indexXXX = this.lstViewLivebelege.SelectedIndices[0];
            if (this._dtLiveBelege.Rows.Count == 0 || indexXXX > this._dtLiveBelege.Rows.Count)
            {
                return;
            }

            DataRow drLivebeleg = this._dtLiveBelege.Rows[indexXXX];
            this._aktuellLiveBelegMachineID = drLivebeleg.IsNull("MachineID") ? "" : (String)drLivebeleg["MachineID"];
            this._aktuellLiveBelegSessionID = drLivebeleg.IsNull("SessionID") ? 0 : (Int32)drLivebeleg["SessionID"];
            this._aktuellLiveBelegBelID = drLivebeleg.IsNull("MdeBelID") ? 0 : (Int64)drLivebeleg["MdeBelID"];

            // Also takes the target key from the live row's reference columns, so okLiveBeleg
            // loads the target that belongs to this live document.
            this._aktuellSollMachineID = drLivebeleg.IsNull("ReferenzMachineId") ? "" : (String)drLivebeleg["ReferenzMachineId"];
            this._aktuellSollSessionID = drLivebeleg.IsNull("ReferenzSessionId") ? 0 : (Int32)drLivebeleg["ReferenzSessionId"];
            this._aktuellSollBelID = drLivebeleg.IsNull("ReferenzMdeBelId") ? 0 : (Int64)drLivebeleg["ReferenzMdeBelId"];
            this._aktuellSollReferenzBelID = drLivebeleg.IsNull("ReferenzBelID") ? 0 : (Int32)drLivebeleg["ReferenzBelID"];

            this.lblLiveBelID.Text = this._aktuellLiveBelegBelID.ToString();
            // Unlike getLstItemLivebeleg, a null date here is still formatted as DateTime's
            // default value.
            DateTime dtLiveBelegDatum = drLivebeleg.IsNull("Belegdatum") ? new DateTime() : (DateTime)drLivebeleg["Belegdatum"];
            this.lblLiveBelegdatum.Text = dtLiveBelegDatum.ToString("yy.MM.dd HH:mm");
            this.lblLiveBelegErfasser.Text = drLivebeleg.IsNull("MdeErfasser") ? "" : (String)drLivebeleg["MdeErfasser"];
        }

        /// <summary>
        /// Restores the shared size and position each time the form is activated. On desktop
        /// Windows it hides the previously active form, if that is a different one, and puts focus
        /// in the scan field.
        /// </summary>
        private void frmAuswahlSollbelegeLive_Activated(object sender, EventArgs e)
        {
            this.Size = Konfigurator.FormSize;
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
                {
                    Konfigurator.FormParent.Visible = false;
                }
                this.txtEingabe.Focus();
            }
        }

        /// <summary>
        /// Saves the location for the next form. On desktop Windows it records this form as the one
        /// to hide when another form is activated.
        /// </summary>
        private void frmAuswahlSollbelegeLive_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        /// <summary>
        /// Each tab has its own main menu. Index 0 and any unexpected index show the target menu
        /// and focus the scan field.
        /// </summary>
        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.tabMain.SelectedIndex == 0)
            {
                this.Menu = this.menuSollbelege;
                this.txtEingabe.Focus();
                return;
            }
            if (this.tabMain.SelectedIndex == 1)
            {
                this.Menu = this.menuLivebelege;
                return;
            }
            this.Menu = this.menuSollbelege;
            this.txtEingabe.Focus();
        }

        /// <summary>
        /// On desktop Windows this keeps the form at the shared size, which undoes any user resize.
        /// </summary>
        private void frmAuswahlSollbelegeLive_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Platform.Win32NT)
            {
                return;
            }
            this.Size = Konfigurator.FormSize;
        }

        /// <summary>
        /// Blocks every close while DialogResult is None. The form therefore closes only through a
        /// path that sets OK, Cancel or Retry, and liveBelegZuSollBelegLaden uses None to keep it
        /// open.
        /// </summary>
        private void frmAuswahlSollbelegeLive_Closing(object sender, CancelEventArgs e)
        {
            if (DialogResult == DialogResult.None)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Releases the components container when disposing, then lets the base form dispose its
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates both tabs, their controls and the two menus, and wires every event handler used
        /// above. The panel positions set here are moved again for Windows CE by
        /// InitializeComponent2 and by the constructor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAuswahlSollbelegeLive));
            this.tabMain = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.panel1 = new System.Windows.Forms.Panel();
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.txtEingabe = new System.Windows.Forms.TextBox();
            this.lstViewSollBelege = new System.Windows.Forms.ListView();
            this.lbl11 = new System.Windows.Forms.Label();
            this.lbl22 = new System.Windows.Forms.Label();
            this.lbl2 = new System.Windows.Forms.Label();
            this.lbl33 = new System.Windows.Forms.Label();
            this.lbl1 = new System.Windows.Forms.Label();
            this.lbl3 = new System.Windows.Forms.Label();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.panel2 = new System.Windows.Forms.Panel();
            this.lstViewLivebelege = new System.Windows.Forms.ListView();
            this.lblLiveBelID = new System.Windows.Forms.Label();
            this.imgLiveBelegAbbrechen = new System.Windows.Forms.PictureBox();
            this.lblLiveBelegdatum = new System.Windows.Forms.Label();
            this.imgLivebelegOK = new System.Windows.Forms.PictureBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.lblLiveBelegErfasser = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.menuSollbelege = new System.Windows.Forms.MainMenu();
            this.menuAktualisieren = new System.Windows.Forms.MenuItem();
            this.menuAlleFreigaben = new System.Windows.Forms.MenuItem();
            this.menuLivebelege = new System.Windows.Forms.MainMenu();
            this.menuMeineBelege = new System.Windows.Forms.MenuItem();
            this.menuAlleBelege = new System.Windows.Forms.MenuItem();
            this.tabMain.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabMain
            // 
            this.tabMain.Controls.Add(this.tabPage1);
            this.tabMain.Controls.Add(this.tabPage2);
            this.tabMain.Location = new System.Drawing.Point(0, 0);
            this.tabMain.Name = "tabMain";
            this.tabMain.SelectedIndex = 0;
            this.tabMain.Size = new System.Drawing.Size(238, 267);
            this.tabMain.TabIndex = 0;
            this.tabMain.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.panel1);
            this.tabPage1.Location = new System.Drawing.Point(0, 0);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Size = new System.Drawing.Size(238, 244);
            this.tabPage1.Text = "Sollbelege";
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.White;
            this.panel1.Controls.Add(this.imgOK);
            this.panel1.Controls.Add(this.imgAbbrechen);
            this.panel1.Controls.Add(this.txtEingabe);
            this.panel1.Controls.Add(this.lstViewSollBelege);
            this.panel1.Controls.Add(this.lbl11);
            this.panel1.Controls.Add(this.lbl22);
            this.panel1.Controls.Add(this.lbl2);
            this.panel1.Controls.Add(this.lbl33);
            this.panel1.Controls.Add(this.lbl1);
            this.panel1.Controls.Add(this.lbl3);
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(236, 242);
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(2, 198);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(117, 198);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // txtEingabe
            // 
            this.txtEingabe.Location = new System.Drawing.Point(5, 6);
            this.txtEingabe.Name = "txtEingabe";
            this.txtEingabe.Size = new System.Drawing.Size(226, 21);
            this.txtEingabe.TabIndex = 12;
            this.txtEingabe.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtScanFeld_KeyPress);
            // 
            // lstViewSollBelege
            // 
            this.lstViewSollBelege.Location = new System.Drawing.Point(5, 29);
            this.lstViewSollBelege.Name = "lstViewSollBelege";
            this.lstViewSollBelege.Size = new System.Drawing.Size(226, 118);
            this.lstViewSollBelege.TabIndex = 21;
            this.lstViewSollBelege.View = System.Windows.Forms.View.Details;
            this.lstViewSollBelege.SelectedIndexChanged += new System.EventHandler(this.lstViewSollBelege_SelectedIndexChanged);
            // 
            // lbl11
            // 
            this.lbl11.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lbl11.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl11.ForeColor = System.Drawing.Color.Black;
            this.lbl11.Location = new System.Drawing.Point(96, 149);
            this.lbl11.Name = "lbl11";
            this.lbl11.Size = new System.Drawing.Size(135, 15);
            // 
            // lbl22
            // 
            this.lbl22.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lbl22.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl22.ForeColor = System.Drawing.Color.Black;
            this.lbl22.Location = new System.Drawing.Point(96, 165);
            this.lbl22.Name = "lbl22";
            this.lbl22.Size = new System.Drawing.Size(135, 15);
            // 
            // lbl2
            // 
            this.lbl2.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lbl2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl2.ForeColor = System.Drawing.Color.Black;
            this.lbl2.Location = new System.Drawing.Point(5, 165);
            this.lbl2.Name = "lbl2";
            this.lbl2.Size = new System.Drawing.Size(90, 15);
            this.lbl2.Text = "Liefertermin";
            // 
            // lbl33
            // 
            this.lbl33.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lbl33.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl33.ForeColor = System.Drawing.Color.Black;
            this.lbl33.Location = new System.Drawing.Point(96, 181);
            this.lbl33.Name = "lbl33";
            this.lbl33.Size = new System.Drawing.Size(135, 15);
            // 
            // lbl1
            // 
            this.lbl1.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lbl1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl1.ForeColor = System.Drawing.Color.Black;
            this.lbl1.Location = new System.Drawing.Point(5, 149);
            this.lbl1.Name = "lbl1";
            this.lbl1.Size = new System.Drawing.Size(90, 15);
            this.lbl1.Text = "Beleg";
            // 
            // lbl3
            // 
            this.lbl3.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lbl3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lbl3.ForeColor = System.Drawing.Color.Black;
            this.lbl3.Location = new System.Drawing.Point(5, 181);
            this.lbl3.Name = "lbl3";
            this.lbl3.Size = new System.Drawing.Size(90, 15);
            this.lbl3.Text = "Empfaenger";
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.panel2);
            this.tabPage2.Location = new System.Drawing.Point(0, 0);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Size = new System.Drawing.Size(238, 244);
            this.tabPage2.Text = "in Bearbeitung";
            // 
            // panel2
            // 
            this.panel2.BackColor = System.Drawing.Color.White;
            this.panel2.Controls.Add(this.lstViewLivebelege);
            this.panel2.Controls.Add(this.lblLiveBelID);
            this.panel2.Controls.Add(this.imgLiveBelegAbbrechen);
            this.panel2.Controls.Add(this.lblLiveBelegdatum);
            this.panel2.Controls.Add(this.imgLivebelegOK);
            this.panel2.Controls.Add(this.label3);
            this.panel2.Controls.Add(this.label4);
            this.panel2.Controls.Add(this.lblLiveBelegErfasser);
            this.panel2.Controls.Add(this.label6);
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(236, 242);
            // 
            // lstViewLivebelege
            // 
            this.lstViewLivebelege.Location = new System.Drawing.Point(5, 6);
            this.lstViewLivebelege.Name = "lstViewLivebelege";
            this.lstViewLivebelege.Size = new System.Drawing.Size(226, 141);
            this.lstViewLivebelege.TabIndex = 24;
            this.lstViewLivebelege.View = System.Windows.Forms.View.Details;
            this.lstViewLivebelege.SelectedIndexChanged += new System.EventHandler(this.lstViewLivebelege_SelectedIndexChanged);
            // 
            // lblLiveBelID
            // 
            this.lblLiveBelID.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblLiveBelID.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblLiveBelID.ForeColor = System.Drawing.Color.Black;
            this.lblLiveBelID.Location = new System.Drawing.Point(72, 149);
            this.lblLiveBelID.Name = "lblLiveBelID";
            this.lblLiveBelID.Size = new System.Drawing.Size(159, 15);
            // 
            // imgLiveBelegAbbrechen
            // 
            this.imgLiveBelegAbbrechen.Location = new System.Drawing.Point(117, 198);
            this.imgLiveBelegAbbrechen.Name = "imgLiveBelegAbbrechen";
            this.imgLiveBelegAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgLiveBelegAbbrechen.Tag = "";
            this.imgLiveBelegAbbrechen.Click += new System.EventHandler(this.imgLiveBelegAbbrechen_Click);
            this.imgLiveBelegAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgLiveBelegAbbrechen_MouseDown);
            this.imgLiveBelegAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgLiveBelegAbbrechen_MouseUp);
            // 
            // lblLiveBelegdatum
            // 
            this.lblLiveBelegdatum.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblLiveBelegdatum.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblLiveBelegdatum.ForeColor = System.Drawing.Color.Black;
            this.lblLiveBelegdatum.Location = new System.Drawing.Point(72, 165);
            this.lblLiveBelegdatum.Name = "lblLiveBelegdatum";
            this.lblLiveBelegdatum.Size = new System.Drawing.Size(159, 15);
            // 
            // imgLivebelegOK
            // 
            this.imgLivebelegOK.BackColor = System.Drawing.Color.White;
            this.imgLivebelegOK.Location = new System.Drawing.Point(2, 198);
            this.imgLivebelegOK.Name = "imgLivebelegOK";
            this.imgLivebelegOK.Size = new System.Drawing.Size(114, 30);
            this.imgLivebelegOK.Tag = "";
            this.imgLivebelegOK.Click += new System.EventHandler(this.imgLivebelegOK_Click);
            this.imgLivebelegOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgLivebelegOK_MouseDown);
            this.imgLivebelegOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgLivebelegOK_MouseUp);
            // 
            // label3
            // 
            this.label3.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.label3.ForeColor = System.Drawing.Color.Black;
            this.label3.Location = new System.Drawing.Point(5, 165);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(66, 15);
            this.label3.Text = "Datum";
            // 
            // label4
            // 
            this.label4.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.label4.ForeColor = System.Drawing.Color.Black;
            this.label4.Location = new System.Drawing.Point(5, 181);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(66, 15);
            this.label4.Text = "Erfasser";
            // 
            // lblLiveBelegErfasser
            // 
            this.lblLiveBelegErfasser.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblLiveBelegErfasser.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblLiveBelegErfasser.ForeColor = System.Drawing.Color.Black;
            this.lblLiveBelegErfasser.Location = new System.Drawing.Point(72, 181);
            this.lblLiveBelegErfasser.Name = "lblLiveBelegErfasser";
            this.lblLiveBelegErfasser.Size = new System.Drawing.Size(159, 15);
            // 
            // label6
            // 
            this.label6.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.label6.ForeColor = System.Drawing.Color.Black;
            this.label6.Location = new System.Drawing.Point(5, 149);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(66, 15);
            this.label6.Text = "Beleg";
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
            // menuLivebelege
            // 
            this.menuLivebelege.MenuItems.Add(this.menuMeineBelege);
            this.menuLivebelege.MenuItems.Add(this.menuAlleBelege);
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
            // frmAuswahlSollbelegeLive
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(238, 280);
            this.Controls.Add(this.tabMain);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.menuSollbelege;
            this.Name = "frmAuswahlSollbelegeLive";
            this.Text = "frmAuswahlSollbelegeLive";
            this.Deactivate += new System.EventHandler(this.frmAuswahlSollbelegeLive_Deactivate);
            this.Activated += new System.EventHandler(this.frmAuswahlSollbelegeLive_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmAuswahlSollbelegeLive_Closing);
            this.Resize += new System.EventHandler(this.frmAuswahlSollbelegeLive_Resize);
            this.tabMain.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);
        }

    }
}
