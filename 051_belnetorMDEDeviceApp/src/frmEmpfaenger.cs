/*
 * Shows a small dialog in which the user enters the recipient of a document and resolves that
 * input to an account in KHKKontokorrent, a document id pair or a Vorgang number. The work happens
 * in txtEmpfaenger_Validating when focus leaves the text box. It tries each interpretation in a
 * fixed order and stops at the first hit: "number/number" id, exact account number, Matchcode
 * search with a pick list, then a numeric Vorgang id. Hits are written through setEmpfanger into
 * the public fields Konto, Matchcode, FaBelID and IstGesperrt, which the caller reads after the
 * dialog ends. Screen position, size and the previously active form are shared with other forms
 * through static Konfigurator members in the Activated, Deactivate and Resize handlers.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using System.Data.Common;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
	/// <summary>
	/// belnetor.MDE.Device.App frmEmpfaenger
	/// es werden die Konten (KtoArt = 'D' oder 'K') ermittelt
	/// </summary>
	public class frmEmpfaenger : Form
    {
        /// <summary>
        /// Inserted as the parameter into messages 5294 and 5004, so the prompts name the kind of
        /// recipient being asked for.
        /// </summary>
        private string _empfaengerart; // hier ist "Konto" oder "Rechnungsempfänger" oder...
        /// <summary>
        /// Passed to both account searches, where '0' means no KtoArt filter; the constructor
        /// always replaces the initial '0' with 'K' or 'D'.
        /// </summary>
        private char _ktoArt;
        private Belegart _belegart;
        /// <summary>
        /// Holds the result of the last pick list, or Cancel when suchenEmpfaenger hits a blocked
        /// account. txtEmpfaenger_Validating resets it to None at its start and reads it to decide
        /// whether to clear the field. imgOK_Click reads it to skip the empty-input message after a
        /// cancel.
        /// </summary>
        private DialogResult _auswahlDialogResult;


        /// <summary>
        /// Result fields the caller reads after the dialog ends; the constructor sets them to
        /// empty, 0 and false, and setEmpfanger is the only other writer of Konto, Matchcode and
        /// IstGesperrt.
        /// </summary>
        public string Konto;
        public string Matchcode;
        public int FaBelID;
        public bool IstGesperrt;

        /// <summary>
        /// Created in the constructor from _dbManager and the client id;
        /// suchenEmpfaengerMitMatchcode uses it to read the row limit setting.
        /// </summary>
        private Tools _tools;
        // database methods
        private DBManager _dbManager;
        // wird gebraucht wenn der Beleg aktuell wird
        private Mandant _mandant;
        
        private System.ComponentModel.IContainer components;
        private MainMenu menu;
        private MenuItem menu_OK;
        private MenuItem menu_Abbrechen;
        private Label lblEmpfaenger;
        private TextBox txtEmpfaenger;
        /// <summary> Bild für Ok-Button </summary>
        public PictureBox imgOK;
        /// <summary> Bild für Abbrechen-Button </summary>
        public PictureBox imgAbbrechen;
        /// <summary> Panel im Formular </summary>
        private Panel panel;

        /// <summary>Initialisiert die Bilder wenn die Taste gedrückt ist</summary>
        private Dictionary<PictureBox, System.Drawing.Image> _downImages = new Dictionary<PictureBox, System.Drawing.Image>();
        /// <summary>Initialisiert die Bilder wenn die Taste  nicht gedrück ist</summary>
        private Dictionary<PictureBox, System.Drawing.Image> _upImages = new Dictionary<PictureBox, System.Drawing.Image>();


        /// <summary>Initialisiert eine neue Instanz der Klasse <see cref="frmEmpfaenger"/>.</summary>
        /// <param name="empfaengerart">Art des Empfaengers.</param>
        /// <param name="belegart">Belegart dieses Empfaengers.</param>
        /// <param name="dbManager">dbManager zur Datenbankverwaltung.</param>
        /// <param name="man">Mandant, welcher aktuell geladen ist.</param>
        public frmEmpfaenger(string empfaengerart, Belegart belegart, DBManager dbManager, Mandant man)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            // Sets a 240x320 size after the designer setup; the final size is still overwritten by
            // Konfigurator.FormSize further down.
            InitializeComponent2();
            CaptionsInit();
            // init picuteboxdelegates
            this.initPictureButtons();

            // Takes the position last saved by any form in Deactivate, so consecutive dialogs open
            // at the same place.
            this.Location = Konfigurator.FormLocation;

			_empfaengerart = empfaengerart;
			_dbManager = dbManager;
			_mandant = man;
            _belegart = belegart;

            this._ktoArt = '0';
            // Purchase (EK) document types search only 'K' accounts, all others only 'D' accounts.
            if (this._belegart.IstEKBeleg)
            {
                this._ktoArt = 'K';
            }
            else
            {
                this._ktoArt = 'D';
            }

			// Outputs start empty so that OK_Click refuses to close until a search or the user's
			// confirmation has stored a recipient.
			Konto = "";
            Matchcode = "";
            this.FaBelID = 0;
            this.IstGesperrt = false;
			
            //focus on edit
			txtEmpfaenger.Focus();

			// The window title shows the document type's description rather than a fixed caption.
			Text = _belegart.Bezeichnung;
            // Must come after _dbManager and _mandant are assigned, because both are handed to
            // Tools here.
            _tools = new Tools(_dbManager, _mandant.MandantID);

            // for win32 we have to change locaton due a whitePanel
            if( Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                this.panel.Location = new System.Drawing.Point(0,0);    
            }
            else if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // On Win32NT the panel is shifted three pixels left; the other platforms keep it
                // at the origin.
                this.panel.Location = new System.Drawing.Point(-3, 0);   
            }
            else
            {
                panel.Location = new System.Drawing.Point(0, 0);    
            }
            // Scaling runs first and the stored shared size is applied afterwards, so
            // Konfigurator.FormSize wins over the scaled size.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            this.Size = Konfigurator.FormSize;
            this.WindowState = Konfigurator.WindowState;
            // Lets queued window messages be processed before the constructor returns, so the
            // layout changes above take effect before the dialog is shown.
            Application.DoEvents();

        }

        /// <summary>
        /// Fills the up and down image maps once per form instance and shows the up images. A
        /// second call would try to add the same keys again.
        /// </summary>
        void initPictureButtons()
        {
            // A working area wider than 300 pixels selects the larger VGA images; anything
            // narrower uses the QVGA set.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }
            foreach (KeyValuePair<PictureBox, System.Drawing.Image> element in this._upImages)
            {
                element.Key.Image = element.Value;
            }
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // Only on Win32NT are the images stretched to the picture box size; on the device
                // they keep their own size.
                foreach (KeyValuePair<PictureBox, System.Drawing.Image> element in this._upImages)
                {
                    element.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }


		/// <summary>Initialisiert die Touch-Image für das Kleine Device.</summary>
		private void initQVGAPictureButtons()
		{
			// Each button gets a pair of images: the plain one shown at rest and the _f one shown
			// while pressed.
			this._upImages.Add(this.imgOK, Properties.QVGAResources.ok2);
			this._downImages.Add(this.imgOK, Properties.QVGAResources.ok2_f);

			this._upImages.Add(this.imgAbbrechen, Properties.QVGAResources.abbrechen2);
			this._downImages.Add(this.imgAbbrechen, Properties.QVGAResources.abbrechen2_f);
		}

		/// <summary>Initialisiert die Touch-Image für das Grosse Device.</summary>
		private void initVGAPictureButtons()
		{
			this._upImages.Add(this.imgOK, Properties.VGAResources.ok2);
			this._downImages.Add(this.imgOK, Properties.VGAResources.ok2_f);

            this._upImages.Add(this.imgAbbrechen, Properties.VGAResources.abbrechen2);
            this._downImages.Add(this.imgAbbrechen, Properties.VGAResources.abbrechen2_f);
		}

		/// <summary>Eregnishandler damit du die Bilder richtig änderst.</summary>
		/// <param name="sender">Objekt welcher das Event ausgelöst hat.</param>
		/// <param name="down"><c>true</c> wenn Maustast unten ist.</param>
		private void clickImage(object sender, bool down)
		{
			// Swaps the button image on mouse down and up. It only works for picture boxes
			// registered in initPictureButtons, because the sender is used directly as the key
			// into the maps.
			System.Drawing.Image img = null;
			
			//down Image
			if (down)
			{
				img = this._downImages[sender as PictureBox]; 
			}
				//up image
			else
			{
				img = this._upImages[sender as PictureBox];
			}

			if (img != null)
			{
				(sender as PictureBox).Image = img;
			}
		}			

        /// <summary>
        /// Runs right after InitializeComponent and only sets the initial form size.
        /// </summary>
        private void InitializeComponent2()
        {
            //
            // frmEmpfaenger
            //
            this.Size = new System.Drawing.Size(240, 320);
        }

        /// <summary>
        /// Handler of the OK menu item, also called on Enter when imgOK has focus. Konto is filled
        /// only through setEmpfanger, so an unresolved entry shows message 5294 and keeps the
        /// dialog open.
        /// </summary>
        private void OK_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(Konto))
            {
                Messages.ZeigeMeldung(5294, _empfaengerart);
                return;
            }
            this.DialogResult = DialogResult.OK;
        }

        #region Internal Methods

        /// <summary>
        /// Searches accounts by Matchcode with LIKE and returns true for one usable, non-blocked
        /// hit. On return, matchcode (passed by ref) holds the found Matchcode, or an empty string
        /// when nothing usable was found. More than one row opens a frmAuswahl pick list. A blocked
        /// account shows message 5295 and counts as not found.
        /// </summary>
        internal bool suchenEmpfaengerMitMatchcode(ref string matchcode, char ktoArt, short mandant, out string kto, out bool istGesperrt)
        {
            bool gefunden = false;
            short istGesp_temp = 0;
            int anzZeilen = 0;
            
            string mldString = string.Empty;
            
            DataTable t = null;
            DataRow row = null;

            // Setting 1 of the Grundlage table limits how many rows the search returns.
            Structurs.Grundlage khkGrundlage = _tools.Grundlage(1);

            if (khkGrundlage.Exist)
            {
                try
                {
                    Structurs.Grundlage khkGrundlage2 = _tools.Grundlage(1);
                    // A missing, non-numeric or zero value ends up as 0 and falls back to the
                    // default limit of 300 below.
                    anzZeilen = int.Parse(khkGrundlage2.Wert);
                }
                catch 
                {
                    anzZeilen = 0;
                }
            }
            else
            {
                anzZeilen = 0;
            }

            string top  = string.Empty;

            if (anzZeilen > 0)
            {
                // Example: a stored value "50" gives "SELECT TOP(50) ...".
                top = "TOP(" + anzZeilen.ToString() + ")";
            }
            else
            {
                // Default 300
                top = "TOP(300)";
            }

            if (matchcode != string.Empty)
            {

                // Examples: "MU*ER" becomes "MU%ER" with no trailing wildcard, "MUE" becomes the
                // prefix pattern "MUE%", and empty input becomes "%", which matches every account
                // of the client.
                if (matchcode.IndexOf("*") >= 0)
                {
                    matchcode = matchcode.Replace("*", "%");
                }
                else
                {
                    matchcode = matchcode + "%";
                }
            }
            else
            {
                matchcode = "%";
            }

            string sql = string.Empty;
            string ktoSql = string.Empty;
            if (ktoArt != '0')
            {
                // Limits the search to the debtor or creditor accounts selected by the
                // constructor.
                ktoSql = " AND KtoArt = " + Tools.Str2Sql(ktoArt.ToString());
            }
            // die Anzahl der ermittelten Zeilen kann über die Grundlage festgelegt werden
            sql = "SELECT " + top + " Kto, Matchcode, IstGesperrt FROM KHKKontokorrent WHERE Mandant = " + mandant.ToString() +
                " AND Matchcode LIKE " + Tools.Str2Sql(matchcode) + ktoSql + " ORDER BY Matchcode";            

            Cursor.Current = Cursors.WaitCursor;
            t = _dbManager.GetDataTable(sql, "KHKKontokorrent");
            Cursor.Current = Cursors.Default;

            // With several matches the user must choose; a single match is taken directly, and no
            // rows (or a null table) leave row null, meaning not found.
            if (t != null && t.Rows.Count > 1)
            {
                mldString = Messages.MeldungString(5107);
                mldString = mldString.Replace("{0}", t.Rows.Count.ToString());

                // CF
                frmAuswahl frm = new frmAuswahl();
                frm.Text = "";
                // Details view with full-row selection and no check boxes, so a single tap picks
                // one Matchcode.
                frm.lstView.View = System.Windows.Forms.View.Details;
                frm.lstView.CheckBoxes = false;
                frm.lstView.FullRowSelect = true;

                // in the CF frameworks there is no automatic sizing of the text under WM6.x
                // we have to it manual
                if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                {
                    // On Win32NT the list uses the pick form's own font size; elsewhere a fixed
                    // 11.25 point size is set explicitly.
                    frm.lstView.Font = new Font("Microsoft Sans Serif", frm.Font.Size, FontStyle.Bold);
                }
                else
                {
                    frm.lstView.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Bold);
                }

                ColumnHeader columnHeader = new ColumnHeader();

                columnHeader.Text = "Matchcode";
                columnHeader.TextAlign = HorizontalAlignment.Left;
                columnHeader.Width = -2;
                frm.lstView.Columns.Add(columnHeader);

                // fill the listView
                Cursor.Current = Cursors.WaitCursor;

                // Items are added in the same order as the table rows, so the selected list index
                // can be used as a row index below.
                for (int i = 0; i < t.Rows.Count; i++)
                {
                    System.Windows.Forms.ListViewItem lVI = new System.Windows.Forms.ListViewItem();
                    lVI.Text = t.Rows[i]["Matchcode"].ToString();
                    frm.lstView.Items.Add(lVI);                    
                }
                Cursor.Current = Cursors.Default;
                frm.ShowDialog();
                // Kept so that txtEmpfaenger_Validating can see that the user cancelled the pick
                // list and clear the input.
                _auswahlDialogResult = frm.DialogResult;                
                int index = -1;
                
                // Cancelling or confirming without a selection leaves row null, which is treated
                // as not found.
                if (frm.DialogResult == DialogResult.OK && frm.lstView.SelectedIndices.Count != 0)
                {
                    index = frm.lstView.SelectedIndices[0];
                    row = t.Rows[index]; 
                }
            }
            else if (t != null && t.Rows.Count == 1)
            {
                row = t.Rows[0];
            }

            kto = "";
            
            if (row != null)
            {
                // Database nulls become an empty string or 0; IstGesperrt is read as a short and
                // converted by KHKBooleanToBool.
                kto = row.IsNull("Kto") ? string.Empty : (string)row["Kto"];
                matchcode = row.IsNull("Matchcode") ? string.Empty : (string)row["Matchcode"];
                istGesp_temp = row.IsNull("IstGesperrt") ? (short)0 : (short)row["IstGesperrt"];
                istGesperrt = Tools.KHKBooleanToBool(istGesp_temp);
                gefunden = true;
            }
            else
            {
                kto = string.Empty;
                matchcode = string.Empty;
                istGesperrt = false;
                gefunden = false;
            }

            if (gefunden)
            {
                // A blocked account is reported with message 5295 and then treated like no match,
                // so the caller never receives its number.
                if (istGesperrt)
                {
                    Messages.ZeigeMeldung(5295, matchcode);
                    kto = string.Empty;
                    matchcode = string.Empty;
                    gefunden = false;
                }
            }
            
            return gefunden;
        }

        /// <summary>
        /// Recognises input of the form "number/number" and returns the first part as faBelID.
        /// Example: "123/10000" yields true and 123. "123" has only one part and "12//3" contains
        /// "//", so both give false. Parts after the second are ignored, and the second part is
        /// checked as a number but not returned.
        /// </summary>
        internal bool sucheFaBelId(string eingabe, out int faBelID)
        {
            bool retVal = true;

            faBelID = 0;

            if (eingabe.IndexOf("//") > -1)
            {
                return false;
            }

            List<string> parameters = eingabe.Split('/').ToList();

            if (parameters.Count < 2)
            {
                return false;
            }

            string fabid = parameters[0];
            string kto = parameters[1];

            if (!Tools.IsNumber(fabid))
            {
                return false;
            }

            if (!Tools.IsNumber(kto))
            {
                return false;
            }

            faBelID = int.Parse(fabid);

            return retVal;
        }

        /// <summary>
        /// Exact lookup by account number within the client and the KtoArt filter; only the first
        /// row is used. A blocked account shows 5295, sets _auswahlDialogResult to Cancel and
        /// returns false. That Cancel makes txtEmpfaenger_Validating clear the field, unless a
        /// later pick list overwrites _auswahlDialogResult.
        /// </summary>
        private bool suchenEmpfaenger(string kto, char ktoArt, short mandant, out string matchcode, out bool istGesperrt)
        {
            bool gefunden = false;
            matchcode = string.Empty;
            istGesperrt = false;

            string ktoSql = string.Empty;
            if (ktoArt != '0')
            {
                ktoSql = " AND KtoArt = " + Tools.Str2Sql(ktoArt.ToString());
            }

            string sql = "SELECT Matchcode, IstGesperrt FROM KHKKontokorrent WHERE Mandant = " + mandant.ToString() +" AND Kto = " + Tools.Str2Sql(kto) + ktoSql;
            DataTable t = null;

            t = _dbManager.GetDataTable(sql, "KHKKontokorrent");
            sql = null;
            if (t != null && t.Rows.Count > 0)
            {
                matchcode = t.Rows[0].IsNull("Matchcode") ? string.Empty : (string)t.Rows[0]["Matchcode"];
                short istGesp_Temp = t.Rows[0].IsNull("IstGesperrt") ? (short)0 : (short)t.Rows[0]["IstGesperrt"];
                istGesperrt = Tools.KHKBooleanToBool(istGesp_Temp);
                gefunden = true;
            }

            if (gefunden)
            {
                if (istGesperrt)
                {
                    Messages.ZeigeMeldung(5295, matchcode);
                    _auswahlDialogResult = DialogResult.Cancel;
                    matchcode = string.Empty;
                    gefunden = false;
                }
            }

            return gefunden;
        }

        /// <summary>
        /// Writes all three recipient fields at once and mirrors Matchcode into the text box.
        /// imgOK_Click and frmEmpfaenger_Closing only check that text.
        /// </summary>
        private void setEmpfanger(string matchcode, string kto, bool istGesperrt)
        {
            this.Matchcode = matchcode;
            this.Konto = kto;
            this.IstGesperrt = istGesperrt;
            this.txtEmpfaenger.Text = this.Matchcode;
        }
        
        #endregion

        private void CaptionsInit()
        {
            // Only the cancel menu text comes from the string table (entry 242); the OK item keeps
            // the "OK" text set in InitializeComponent.
            this.menu_Abbrechen.Text = Strings.String("*", 242).String;
        }

        private void Abbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Wired to both the text box and the form. Enter in the text box moves focus to imgOK, and
        /// leaving the box triggers txtEmpfaenger_Validating. Enter while imgOK has focus runs the
        /// OK check.
        /// </summary>
        private void KeyPress_abfangen(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                if (sender == this.txtEmpfaenger)
                {
                    this.imgOK.Focus();
                }

                if (sender == this.imgOK)
                {
                    OK_Click(sender, null as EventArgs);
                }
            }
        }

        /// <summary>
        /// Resolves the typed text when focus leaves the box. Several branches set DialogResult to
        /// OK, which closes the dialog right away. Setting e.Cancel keeps focus in the box.
        /// </summary>
        private void txtEmpfaenger_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            string kto = "";
            string matchcode = "";
            int idFaBel = 0;
            bool istGesperrt = true;
            string txtempf = this.txtEmpfaenger.Text.TrimStart(' ');
            string txtTemp = txtempf.TrimEnd(' ');
            // Saved because the Matchcode search receives txtTemp by ref and empties it when
            // nothing is found; the later branches need the text as the user entered it.
            string origTxt = txtTemp;

            // Moving to the cancel button skips all lookups, so cancelling is never held up by a
            // failed search.
            if(this.imgAbbrechen.Focused)
            { 
                return;
            }

            this._auswahlDialogResult = DialogResult.None;
            int vorid = 0;

            if (string.IsNullOrEmpty(txtTemp))
            {
                // Empty input asks (message 5004) whether to list all accounts. A chosen account
                // is stored, but the dialog stays open until OK is pressed.
                if (Messages.ZeigeMeldung(5004, this._empfaengerart) == DialogResult.No)
                {
                    this.txtEmpfaenger.Focus();
                    return;
                }

                if (this.suchenEmpfaengerMitMatchcode(ref txtTemp, this._ktoArt, this._mandant.MandantID, out kto, out istGesperrt))
                {
                    this.setEmpfanger(txtTemp, kto, istGesperrt);

                }

                return;
            }

            // An id pair such as "123/10000" is accepted without a database lookup. The full text
            // is stored as both Matchcode and Konto, and the dialog closes.
            if (this.sucheFaBelId(txtTemp, out idFaBel))
            {
                this.setEmpfanger(txtTemp, txtTemp, false);
                this.FaBelID = idFaBel;
                this.DialogResult = DialogResult.OK;
                return;
            }

            // Next, the text is tried as an exact account number; the found Matchcode is shown in
            // the box and the dialog closes.
            if (this.suchenEmpfaenger(txtTemp, this._ktoArt, this._mandant.MandantID, out matchcode, out istGesperrt))
            {
                this.setEmpfanger(matchcode, txtTemp, istGesperrt);
                this.DialogResult = DialogResult.OK;
                return;
            }


            // Last account attempt: the text as a Matchcode pattern, which may open the pick list.
            if (this.suchenEmpfaengerMitMatchcode(ref txtTemp,this._ktoArt, this._mandant.MandantID, out kto, out istGesperrt))
            {
                this.setEmpfanger(txtTemp, kto, istGesperrt);
                this.DialogResult = DialogResult.OK;
                return;
            }

            // Numeric text that matched no account is taken as a Vorgang number. A parse failure
            // leaves vorid at 0. In online mode the number must also exist in the Vorgang tables;
            // offline any number is accepted.
            if (Tools.IsNumber(origTxt))
            {
                try
                {
                    vorid = int.Parse(origTxt);
                }
                catch { }
                if (_dbManager.Konfiguration.Settings.Online && !this.istVorgangExist(vorid))
                {
                    vorid = 0;
                }
            }


            // A cancelled pick list or a blocked exact match clears everything and keeps focus in
            // the box.
            if (this._auswahlDialogResult == DialogResult.Cancel)
            {
                this.setEmpfanger("", "", istGesperrt);
                this.txtEmpfaenger.Text = "";
                this.txtEmpfaenger.Focus();
                e.Cancel = true;
                return;
            }

            // A stored recipient flagged as blocked is reported with 5295 and discarded.
            if (!string.IsNullOrEmpty(this.Konto) && !string.IsNullOrEmpty(this.Matchcode) && this.IstGesperrt)
            {
                Messages.ZeigeMeldung(5295, Matchcode);
                this.setEmpfanger("", "", istGesperrt);
                this.txtEmpfaenger.Text = "";
                this.txtEmpfaenger.Focus();
                return;
            }


            // Example: "abc", or "4711" online with no such Vorgang, reaches this prompt. Yes
            // keeps the raw text as Konto and Matchcode; No clears the box.
            if (string.IsNullOrEmpty(this.Matchcode) && string.IsNullOrEmpty(this.Konto) && vorid == 0)
            {
                string test = "Kunde '" + origTxt + "' und Vorgang nicht vorhanden. \nTrotzdem verwenden?";
                DialogResult antword = MessageBox.Show(test, "Contoso MDE",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                MessageBoxDefaultButton.Button1);
                if (antword == DialogResult.Yes)
                {
                    this.setEmpfanger(origTxt, origTxt, istGesperrt);
                    this.DialogResult = DialogResult.OK;
                }
                else
                {
                    this.txtEmpfaenger.Text = "";
                    this.txtEmpfaenger.Focus();
                }
                return;
            }

            // Example: "4711" offline, or online with an existing Vorgang, is accepted as entered
            // without asking.
            if (string.IsNullOrEmpty(this.Matchcode) && string.IsNullOrEmpty(this.Konto) && vorid != 0)
            {
                // Kein Kunden und Vorgang bekannt aber die Vorgangsnummer vorhanden
                this.setEmpfanger(origTxt, origTxt, istGesperrt);
                this.DialogResult = DialogResult.OK;
            }
        }

        /// <summary>
        /// Looks the id up in both the sales (VK) and purchase (EK) Vorgang tables of the current
        /// client through the publisher connection. Any returned row counts as existing; a null
        /// table counts as not existing.
        /// </summary>
        private bool istVorgangExist(int vorID)
        {
            bool retVal = false;
            string sql = "select VorID from KHKVKVorgaenge WITH(READUNCOMMITTED) where VorID = " + vorID.ToString() + " and Mandant = " + _mandant.MandantID.ToString() +
                        " union select VorID from KHKEKVorgaenge WITH(READUNCOMMITTED) where VorID = " + vorID.ToString() + " and Mandant = " + _mandant.MandantID.ToString();

            DataTable t = _dbManager.GetDataTableFromPublisher(sql, "KHKVKVorgaenge");
            if (t != null && t.Rows.Count > 0)
            {
                retVal = true;
            }
            return retVal;
        }

        /// <summary>
        /// Closing with Cancel always succeeds. Otherwise the close is refused while the text box
        /// is empty. Any non-empty text makes the result OK, even when the close was not started by
        /// an OK button.
        /// </summary>
        private void frmEmpfaenger_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (this.DialogResult == DialogResult.Cancel)
            {
                e.Cancel = false;
                return;
            }

            
            if (String.IsNullOrEmpty(this.txtEmpfaenger.Text))
            {
                Messages.ZeigeMeldung(5294, _empfaengerart);
                e.Cancel = true;
                return;
            }

            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Gets called, when the form is deactivated.
        /// The position is saved.
        /// </summary>
        private void frmEmpfaenger_Deactivate(object sender, System.EventArgs e)
        {
            // save position
            Konfigurator.FormLocation = this.Location;

            // On Win32NT this form is remembered as the previous form, so the next form activated
            // can hide it in its Activated handler.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        /// <summary>
        /// Gets called, when the formular is shown after returning from another.
        /// Position is set to the saved value 
        /// </summary>
        private void frmEmpfaenger_Activated(object sender, System.EventArgs e)
        {
            // Restores the shared position, which another form may have changed while this one was
            // inactive.
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            // if we are on the Desktop we hide the parent
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null)
                {
                    // Hides the previously active desktop form unless it has the same form name as
                    // this one.
                    if (Konfigurator.FormParent.Name != this.Name)
                    {
                        Konfigurator.FormParent.Visible = false;
                    }
                }
            }
        }

        /// <summary>changes the formsize in Win32 if the user changes the size with the mouse</summary>
        /// <param name="sender">frmEmpfaenger</param>
        /// <param name="e">see EventArgs</param>
        private void frmEmpfaenger_Resize(object sender, System.EventArgs e)
        {
            // On the device the size is left alone; on Win32NT every resize snaps back to the
            // shared Konfigurator.FormSize.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }
            this.Size = Konfigurator.FormSize;
        }

        /// <summary>Behandung des OK-Image.
        /// Schliesst den Dialog, wenn ein Empfänger eingegeben ist.</summary>
        /// <param name="sender">imgOK</param>
        /// <param name="e">see EventArgs</param>
        private void imgOK_Click(object sender, System.EventArgs e)
        {
            // Taking focus first makes the text box validate before the check below; that
            // validation may already set DialogResult or clear the text.
            this.imgOK.Focus();
            // immer überprüfen ob das Empfäger Textfeld leer ist wenn mit OK-Button
            if (String.IsNullOrEmpty(this.txtEmpfaenger.Text))
            {
                // After a cancelled pick list the empty-input message is not shown a second time;
                // the flag is then reset so the next empty OK shows it again.
                if (this._auswahlDialogResult != DialogResult.Cancel)
                {
                    Messages.ZeigeMeldung(5294, _empfaengerart);
                }
                this._auswahlDialogResult = DialogResult.None;
                this.txtEmpfaenger.Focus();
                return;
            }
            this.DialogResult = DialogResult.OK;
        }

		/// <summary>Behandlung imgOK.MouseDown.</summary>
		/// <param name="sender">imgOK</param>
		/// <param name="e">see EventArgs</param>
		private void imgOK_MouseDown(object sender, MouseEventArgs e)
		{
			this.clickImage(sender, true);
		}

		/// <summary>Behandlung imgOK.MouseUp</summary>
		/// <param name="sender">see imgOK_MouseDown</param>
		/// <param name="e">see MouseEventArgs</param>
		private void imgOK_MouseUp(object sender, MouseEventArgs e)
		{
			this.clickImage(sender, false);
		}

		/// <summary>Behandung des Abbrechen-Image.
		/// Schliesst den Dialog mit Abbrechen.</summary>
		/// <param name="sender">imgAbbrechen</param>
		/// <param name="e">see EventArgs</param>
		private void imgAbbrechen_Click(object sender, EventArgs e)
		{
			// Unlike the OK paths, no input check is done; frmEmpfaenger_Closing lets a Cancel
			// result close at once.
			this.DialogResult = DialogResult.Cancel;
		}

		/// <summary>Behandlung imgAbbrechen.MouseDown</summary>
		/// <param name="sender">imgAbbrechen</param>
		/// <param name="e">see EventArgs</param>
		private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
		{
			this.clickImage(sender, true);
		}

		/// <summary>Behandlung imgAbbrechen.MouseUp</summary>
		/// <param name="sender">see imgAbbrechen_MouseDown</param>
		/// <param name="e">see MouseEventArgs</param>
		private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
		{
			this.clickImage(sender, false);
		}

        #region Vom Designer generierter Code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Releases the components container when one was created; base.Dispose is called in
            // every case.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmEmpfaenger));
            this.menu = new System.Windows.Forms.MainMenu();
            this.menu_OK = new System.Windows.Forms.MenuItem();
            this.menu_Abbrechen = new System.Windows.Forms.MenuItem();
            this.lblEmpfaenger = new System.Windows.Forms.Label();
            this.txtEmpfaenger = new System.Windows.Forms.TextBox();
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.panel = new System.Windows.Forms.Panel();
            this.panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // menu
            //
            this.menu.MenuItems.Add(this.menu_OK);
            this.menu.MenuItems.Add(this.menu_Abbrechen);
            // 
            // menu_OK
            // 
            this.menu_OK.Text = "OK";
            this.menu_OK.Click += new EventHandler(this.OK_Click);
            // 
            // menu_Abbrechen
            // 
            this.menu_Abbrechen.Text = "Abbrechen";
            this.menu_Abbrechen.Click += new EventHandler(this.Abbrechen_Click);
            // 
            // lblEmpfaenger
            // 
            this.lblEmpfaenger.Location = new System.Drawing.Point(20, 61);
            this.lblEmpfaenger.Name = "lblEmpfaenger";
            this.lblEmpfaenger.Size = new System.Drawing.Size(200, 20);
            this.lblEmpfaenger.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // txtEmpfaenger
            // 
            this.txtEmpfaenger.Location = new System.Drawing.Point(20, 84);
            this.txtEmpfaenger.Name = "txtEmpfaenger";
            this.txtEmpfaenger.Size = new System.Drawing.Size(200, 21);
            this.txtEmpfaenger.TabIndex = 5;
            this.txtEmpfaenger.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
            this.txtEmpfaenger.Validating += new System.ComponentModel.CancelEventHandler(this.txtEmpfaenger_Validating);
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(4, 128);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(230, 35);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(4, 184);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(230, 35);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // panel
            // 
            this.panel.BackColor = System.Drawing.Color.White;
            this.panel.Controls.Add(this.txtEmpfaenger);
            this.panel.Controls.Add(this.lblEmpfaenger);
            this.panel.Controls.Add(this.imgAbbrechen);
            this.panel.Controls.Add(this.imgOK);
            this.panel.Location = new System.Drawing.Point(0, 0);
            this.panel.Name = "panel";
            this.panel.Size = new System.Drawing.Size(240, 300);
            // 
            // frmEmpfaenger
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 300);
            this.Controls.Add(this.panel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.menu;
            this.MinimizeBox = false;
            this.Name = "frmEmpfaenger";
            this.Deactivate += new System.EventHandler(this.frmEmpfaenger_Deactivate);
            this.Activated += new System.EventHandler(this.frmEmpfaenger_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmEmpfaenger_Closing);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
            this.Resize += new System.EventHandler(this.frmEmpfaenger_Resize);
            this.panel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion
    }
}
