using System;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.WindowsCE.Forms;
using belnetor.MDE.Shared;
namespace belnetor.MDE.Device.App
{
    public partial class frmPPSZeitErfassung2 : System.Windows.Forms.Form
    {
        #region Windows.Generated Code


        /// <summary>
        /// Builds five 240x320 panels at separate offsets, each with its own TabIndex range (100s
        /// Ende, 200s Stillstand, 300s Beginn, 400s Pause).
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPPSZeitErfassung2));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.ppsMenuEinstellungen = new System.Windows.Forms.MenuItem();
            this.inputPanel1 = new Microsoft.WindowsCE.Forms.InputPanel(this.components);
            this.panelStillstand = new System.Windows.Forms.Panel();
            this.lblStillstand = new System.Windows.Forms.Label();
            this.lblStillstandStatusInfo = new System.Windows.Forms.Label();
            this.cboStillstandbegrundung = new System.Windows.Forms.ComboBox();
            this.lblStillstandDimensionstext = new System.Windows.Forms.Label();
            this.btnStillstandAbbrechen = new System.Windows.Forms.Button();
            this.btnStillstanOK = new System.Windows.Forms.Button();
            this.lblStillstandRusten = new System.Windows.Forms.Label();
            this.lblStillstandArbeitsplatz = new System.Windows.Forms.Label();
            this.lblStillsatandArbeitsplatzInfo = new System.Windows.Forms.Label();
            this.lblStillstandMatchcode = new System.Windows.Forms.Label();
            this.lblStillstandMatchcodeInfo = new System.Windows.Forms.Label();
            this.lblStillstandFertigungsauftragNr = new System.Windows.Forms.Label();
            this.lblStillstandFertigungsauftrag = new System.Windows.Forms.Label();
            this.label22 = new System.Windows.Forms.Label();
            this.txtStillstandScanFeld = new System.Windows.Forms.TextBox();
            this.panelBegin = new System.Windows.Forms.Panel();
            this.txtZeitBegin = new System.Windows.Forms.TextBox();
            this.lblBeginArbeitsplatz = new System.Windows.Forms.Label();
            this.cboBeginKapazitatsgruppe = new System.Windows.Forms.ComboBox();
            this.lblZeitBegin = new System.Windows.Forms.Label();
            this.lblBegin = new System.Windows.Forms.Label();
            this.lblBeginStatusText = new System.Windows.Forms.Label();
            this.lblBeginDimensionstext = new System.Windows.Forms.Label();
            this.btnBeginAbbrechen = new System.Windows.Forms.Button();
            this.btnBeginOk = new System.Windows.Forms.Button();
            this.lblBeginRusten = new System.Windows.Forms.Label();
            this.lblBeginArbeitsplatzInfo = new System.Windows.Forms.Label();
            this.lblBeginMatchcode = new System.Windows.Forms.Label();
            this.lblBeginMatchcodeInfo = new System.Windows.Forms.Label();
            this.lblBeginFertigungsauftragNr = new System.Windows.Forms.Label();
            this.lblBeginFertigungsauftrag = new System.Windows.Forms.Label();
            this.lblScan = new System.Windows.Forms.Label();
            this.txtBeginScanFeld = new System.Windows.Forms.TextBox();
            this.panelPause = new System.Windows.Forms.Panel();
            this.lblPause = new System.Windows.Forms.Label();
            this.btnPauseAbbrechen = new System.Windows.Forms.Button();
            this.btnPauseOK = new System.Windows.Forms.Button();
            this.lstPauseView = new System.Windows.Forms.ListView();
            this.lblPauseMitarbeiter = new System.Windows.Forms.Label();
            this.cboPauseMitarbeiter = new System.Windows.Forms.ComboBox();
            this.panelAuftragEnde = new System.Windows.Forms.Panel();
            this.tabEnde = new System.Windows.Forms.TabControl();
            this.tabAuftragEnde = new System.Windows.Forms.TabPage();
            this.panelEnde = new System.Windows.Forms.Panel();
            this.txtEndeMin = new System.Windows.Forms.TextBox();
            this.txtEndeZeitEnd = new System.Windows.Forms.TextBox();
            this.lblZeitEnd = new System.Windows.Forms.Label();
            this.chkEndeAuftragBeendet = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtEndeSec = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtEndeStd = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.lblEndeAuftragBeendet = new System.Windows.Forms.Label();
            this.lblEndeStatusInfo = new System.Windows.Forms.Label();
            this.txtEndeMengeGut = new System.Windows.Forms.TextBox();
            this.txtEndeMenge = new System.Windows.Forms.TextBox();
            this.lblEndeMengeGut = new System.Windows.Forms.Label();
            this.lblEndeMenge = new System.Windows.Forms.Label();
            this.lblEndeDimensionstext = new System.Windows.Forms.Label();
            this.btnEndeAbbrechen = new System.Windows.Forms.Button();
            this.btnEndeOK = new System.Windows.Forms.Button();
            this.lblEndeRusten = new System.Windows.Forms.Label();
            this.lblEndeArbeitsplatz = new System.Windows.Forms.Label();
            this.lblEndeArbeitsplatzInfo = new System.Windows.Forms.Label();
            this.lblEndeMatchcode = new System.Windows.Forms.Label();
            this.lblEndeMatchcodeInfo = new System.Windows.Forms.Label();
            this.lblEndeFertigungsauftragNr = new System.Windows.Forms.Label();
            this.lblEndeFertigungsauftrag = new System.Windows.Forms.Label();
            this.label23 = new System.Windows.Forms.Label();
            this.txtEndeScanFeld = new System.Windows.Forms.TextBox();
            this.tabPageAuftraege = new System.Windows.Forms.TabPage();
            this.panel6 = new System.Windows.Forms.Panel();
            this.lblEnde = new System.Windows.Forms.Label();
            this.btnAuswahlen = new System.Windows.Forms.Button();
            this.btnAutraegeAktualisieren = new System.Windows.Forms.Button();
            this.lstAuftraege = new System.Windows.Forms.ListView();
            this.lblEndeMitarbeiter = new System.Windows.Forms.Label();
            this.cboAuftraegeMitarbeiter = new System.Windows.Forms.ComboBox();
            this.panelStart = new System.Windows.Forms.Panel();
            this.label6 = new System.Windows.Forms.Label();
            this.txtMitarbeiter = new System.Windows.Forms.TextBox();
            this.cboMitarbeiter = new System.Windows.Forms.ComboBox();
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnBegin = new System.Windows.Forms.Button();
            this.btnEnde = new System.Windows.Forms.Button();
            this.btmPauseBegin = new System.Windows.Forms.Button();
            this.btnPauseEnde = new System.Windows.Forms.Button();
            this.btnStillstandBegin = new System.Windows.Forms.Button();
            this.btnStillstandEnde = new System.Windows.Forms.Button();
            this.panelStillstand.SuspendLayout();
            this.panelBegin.SuspendLayout();
            this.panelPause.SuspendLayout();
            this.panelAuftragEnde.SuspendLayout();
            this.tabEnde.SuspendLayout();
            this.tabAuftragEnde.SuspendLayout();
            this.panelEnde.SuspendLayout();
            this.tabPageAuftraege.SuspendLayout();
            this.panel6.SuspendLayout();
            this.panelStart.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.ppsMenuEinstellungen);
            // 
            // ppsMenuEinstellungen
            // 
            this.ppsMenuEinstellungen.Text = "Einstellungen";
            this.ppsMenuEinstellungen.Click += new System.EventHandler(this.ppsMenuEinstellungen_Click);
            // 
            // panelStillstand
            // 
            this.panelStillstand.BackColor = System.Drawing.Color.White;
            this.panelStillstand.Controls.Add(this.lblStillstand);
            this.panelStillstand.Controls.Add(this.lblStillstandStatusInfo);
            this.panelStillstand.Controls.Add(this.cboStillstandbegrundung);
            this.panelStillstand.Controls.Add(this.lblStillstandDimensionstext);
            this.panelStillstand.Controls.Add(this.btnStillstandAbbrechen);
            this.panelStillstand.Controls.Add(this.btnStillstanOK);
            this.panelStillstand.Controls.Add(this.lblStillstandRusten);
            this.panelStillstand.Controls.Add(this.lblStillstandArbeitsplatz);
            this.panelStillstand.Controls.Add(this.lblStillsatandArbeitsplatzInfo);
            this.panelStillstand.Controls.Add(this.lblStillstandMatchcode);
            this.panelStillstand.Controls.Add(this.lblStillstandMatchcodeInfo);
            this.panelStillstand.Controls.Add(this.lblStillstandFertigungsauftragNr);
            this.panelStillstand.Controls.Add(this.lblStillstandFertigungsauftrag);
            this.panelStillstand.Controls.Add(this.label22);
            this.panelStillstand.Controls.Add(this.txtStillstandScanFeld);
            this.panelStillstand.Location = new System.Drawing.Point(254, 0);
            this.panelStillstand.Name = "panelStillstand";
            this.panelStillstand.Size = new System.Drawing.Size(240, 320);
            // 
            // lblStillstand
            // 
            this.lblStillstand.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstand.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold);
            this.lblStillstand.Location = new System.Drawing.Point(124, 4);
            this.lblStillstand.Name = "lblStillstand";
            this.lblStillstand.Size = new System.Drawing.Size(110, 16);
            this.lblStillstand.Text = "Stillstand";
            this.lblStillstand.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblStillstandStatusInfo
            // 
            this.lblStillstandStatusInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandStatusInfo.ForeColor = System.Drawing.Color.Blue;
            this.lblStillstandStatusInfo.Location = new System.Drawing.Point(4, 242);
            this.lblStillstandStatusInfo.Name = "lblStillstandStatusInfo";
            this.lblStillstandStatusInfo.Size = new System.Drawing.Size(230, 15);
            // 
            // cboStillstandbegrundung
            // 
            this.cboStillstandbegrundung.Location = new System.Drawing.Point(4, 96);
            this.cboStillstandbegrundung.Name = "cboStillstandbegrundung";
            this.cboStillstandbegrundung.Size = new System.Drawing.Size(230, 22);
            this.cboStillstandbegrundung.TabIndex = 201;
            // 
            // lblStillstandDimensionstext
            // 
            this.lblStillstandDimensionstext.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandDimensionstext.Location = new System.Drawing.Point(4, 119);
            this.lblStillstandDimensionstext.Name = "lblStillstandDimensionstext";
            this.lblStillstandDimensionstext.Size = new System.Drawing.Size(230, 91);
            this.lblStillstandDimensionstext.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnStillstandAbbrechen
            // 
            this.btnStillstandAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnStillstandAbbrechen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnStillstandAbbrechen.Location = new System.Drawing.Point(134, 211);
            this.btnStillstandAbbrechen.Name = "btnStillstandAbbrechen";
            this.btnStillstandAbbrechen.Size = new System.Drawing.Size(100, 30);
            this.btnStillstandAbbrechen.TabIndex = 0;
            this.btnStillstandAbbrechen.Text = "Schließen";
            this.btnStillstandAbbrechen.Click += new System.EventHandler(this.btnStillstandAbbrechen_Click);
            // 
            // btnStillstanOK
            // 
            this.btnStillstanOK.BackColor = System.Drawing.Color.LightGray;
            this.btnStillstanOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnStillstanOK.Location = new System.Drawing.Point(4, 211);
            this.btnStillstanOK.Name = "btnStillstanOK";
            this.btnStillstanOK.Size = new System.Drawing.Size(100, 30);
            this.btnStillstanOK.TabIndex = 202;
            this.btnStillstanOK.Text = "OK";
            this.btnStillstanOK.Click += new System.EventHandler(this.btnStillstanOK_Click);
            // 
            // lblStillstandRusten
            // 
            this.lblStillstandRusten.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandRusten.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblStillstandRusten.ForeColor = System.Drawing.Color.Red;
            this.lblStillstandRusten.Location = new System.Drawing.Point(218, 79);
            this.lblStillstandRusten.Name = "lblStillstandRusten";
            this.lblStillstandRusten.Size = new System.Drawing.Size(16, 16);
            this.lblStillstandRusten.Text = "R";
            this.lblStillstandRusten.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblStillstandRusten.Visible = false;
            // 
            // lblStillstandArbeitsplatz
            // 
            this.lblStillstandArbeitsplatz.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandArbeitsplatz.ForeColor = System.Drawing.Color.Blue;
            this.lblStillstandArbeitsplatz.Location = new System.Drawing.Point(117, 79);
            this.lblStillstandArbeitsplatz.Name = "lblStillstandArbeitsplatz";
            this.lblStillstandArbeitsplatz.Size = new System.Drawing.Size(99, 16);
            this.lblStillstandArbeitsplatz.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblStillsatandArbeitsplatzInfo
            // 
            this.lblStillsatandArbeitsplatzInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillsatandArbeitsplatzInfo.Location = new System.Drawing.Point(4, 79);
            this.lblStillsatandArbeitsplatzInfo.Name = "lblStillsatandArbeitsplatzInfo";
            this.lblStillsatandArbeitsplatzInfo.Size = new System.Drawing.Size(112, 16);
            this.lblStillsatandArbeitsplatzInfo.Text = "Artikel/Arbeitsplatz";
            // 
            // lblStillstandMatchcode
            // 
            this.lblStillstandMatchcode.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandMatchcode.ForeColor = System.Drawing.Color.Blue;
            this.lblStillstandMatchcode.Location = new System.Drawing.Point(72, 62);
            this.lblStillstandMatchcode.Name = "lblStillstandMatchcode";
            this.lblStillstandMatchcode.Size = new System.Drawing.Size(162, 16);
            this.lblStillstandMatchcode.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblStillstandMatchcodeInfo
            // 
            this.lblStillstandMatchcodeInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandMatchcodeInfo.Location = new System.Drawing.Point(4, 62);
            this.lblStillstandMatchcodeInfo.Name = "lblStillstandMatchcodeInfo";
            this.lblStillstandMatchcodeInfo.Size = new System.Drawing.Size(67, 16);
            this.lblStillstandMatchcodeInfo.Text = "Matchcode";
            // 
            // lblStillstandFertigungsauftragNr
            // 
            this.lblStillstandFertigungsauftragNr.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandFertigungsauftragNr.ForeColor = System.Drawing.Color.Blue;
            this.lblStillstandFertigungsauftragNr.Location = new System.Drawing.Point(116, 45);
            this.lblStillstandFertigungsauftragNr.Name = "lblStillstandFertigungsauftragNr";
            this.lblStillstandFertigungsauftragNr.Size = new System.Drawing.Size(118, 16);
            this.lblStillstandFertigungsauftragNr.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblStillstandFertigungsauftrag
            // 
            this.lblStillstandFertigungsauftrag.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblStillstandFertigungsauftrag.Location = new System.Drawing.Point(4, 45);
            this.lblStillstandFertigungsauftrag.Name = "lblStillstandFertigungsauftrag";
            this.lblStillstandFertigungsauftrag.Size = new System.Drawing.Size(111, 16);
            this.lblStillstandFertigungsauftrag.Text = "Fertigungsauftrag :";
            // 
            // label22
            // 
            this.label22.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label22.Location = new System.Drawing.Point(4, 4);
            this.label22.Name = "label22";
            this.label22.Size = new System.Drawing.Size(119, 16);
            this.label22.Text = "Scan Feld";
            // 
            // txtStillstandScanFeld
            // 
            this.txtStillstandScanFeld.Location = new System.Drawing.Point(4, 21);
            this.txtStillstandScanFeld.Name = "txtStillstandScanFeld";
            this.txtStillstandScanFeld.Size = new System.Drawing.Size(230, 21);
            this.txtStillstandScanFeld.TabIndex = 200;
            this.txtStillstandScanFeld.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtStillstandScanFeld_KeyPress);
            // 
            // panelBegin
            // 
            this.panelBegin.BackColor = System.Drawing.Color.White;
            this.panelBegin.Controls.Add(this.txtZeitBegin);
            this.panelBegin.Controls.Add(this.lblBeginArbeitsplatz);
            this.panelBegin.Controls.Add(this.cboBeginKapazitatsgruppe);
            this.panelBegin.Controls.Add(this.lblZeitBegin);
            this.panelBegin.Controls.Add(this.lblBegin);
            this.panelBegin.Controls.Add(this.lblBeginStatusText);
            this.panelBegin.Controls.Add(this.lblBeginDimensionstext);
            this.panelBegin.Controls.Add(this.btnBeginAbbrechen);
            this.panelBegin.Controls.Add(this.btnBeginOk);
            this.panelBegin.Controls.Add(this.lblBeginRusten);
            this.panelBegin.Controls.Add(this.lblBeginArbeitsplatzInfo);
            this.panelBegin.Controls.Add(this.lblBeginMatchcode);
            this.panelBegin.Controls.Add(this.lblBeginMatchcodeInfo);
            this.panelBegin.Controls.Add(this.lblBeginFertigungsauftragNr);
            this.panelBegin.Controls.Add(this.lblBeginFertigungsauftrag);
            this.panelBegin.Controls.Add(this.lblScan);
            this.panelBegin.Controls.Add(this.txtBeginScanFeld);
            this.panelBegin.Location = new System.Drawing.Point(511, 0);
            this.panelBegin.Name = "panelBegin";
            this.panelBegin.Size = new System.Drawing.Size(240, 320);
            // 
            // txtZeitBegin
            // 
            this.txtZeitBegin.Location = new System.Drawing.Point(90, 101);
            this.txtZeitBegin.MaxLength = 8;
            this.txtZeitBegin.Name = "txtZeitBegin";
            this.txtZeitBegin.Size = new System.Drawing.Size(58, 21);
            this.txtZeitBegin.TabIndex = 0;
            this.txtZeitBegin.Text = "00:00:00";
            this.txtZeitBegin.Validating += new System.ComponentModel.CancelEventHandler(this.txtZeitBegin_Validating);
            // 
            // lblBeginArbeitsplatz
            // 
            this.lblBeginArbeitsplatz.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginArbeitsplatz.ForeColor = System.Drawing.Color.Blue;
            this.lblBeginArbeitsplatz.Location = new System.Drawing.Point(116, 79);
            this.lblBeginArbeitsplatz.Name = "lblBeginArbeitsplatz";
            this.lblBeginArbeitsplatz.Size = new System.Drawing.Size(101, 21);
            this.lblBeginArbeitsplatz.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // cboBeginKapazitatsgruppe
            // 
            this.cboBeginKapazitatsgruppe.BackColor = System.Drawing.Color.White;
            this.cboBeginKapazitatsgruppe.Location = new System.Drawing.Point(116, 78);
            this.cboBeginKapazitatsgruppe.Name = "cboBeginKapazitatsgruppe";
            this.cboBeginKapazitatsgruppe.Size = new System.Drawing.Size(118, 22);
            this.cboBeginKapazitatsgruppe.TabIndex = 310;
            this.cboBeginKapazitatsgruppe.Visible = false;
            // 
            // lblZeitBegin
            // 
            this.lblZeitBegin.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblZeitBegin.Location = new System.Drawing.Point(4, 101);
            this.lblZeitBegin.Name = "lblZeitBegin";
            this.lblZeitBegin.Size = new System.Drawing.Size(84, 21);
            this.lblZeitBegin.Text = "Zeit Beginn";
            // 
            // lblBegin
            // 
            this.lblBegin.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBegin.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold);
            this.lblBegin.Location = new System.Drawing.Point(124, 4);
            this.lblBegin.Name = "lblBegin";
            this.lblBegin.Size = new System.Drawing.Size(110, 16);
            this.lblBegin.Text = "Beginn";
            this.lblBegin.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblBeginStatusText
            // 
            this.lblBeginStatusText.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginStatusText.ForeColor = System.Drawing.Color.Blue;
            this.lblBeginStatusText.Location = new System.Drawing.Point(4, 242);
            this.lblBeginStatusText.Name = "lblBeginStatusText";
            this.lblBeginStatusText.Size = new System.Drawing.Size(230, 15);
            // 
            // lblBeginDimensionstext
            // 
            this.lblBeginDimensionstext.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginDimensionstext.Location = new System.Drawing.Point(4, 143);
            this.lblBeginDimensionstext.Name = "lblBeginDimensionstext";
            this.lblBeginDimensionstext.Size = new System.Drawing.Size(230, 67);
            this.lblBeginDimensionstext.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnBeginAbbrechen
            // 
            this.btnBeginAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnBeginAbbrechen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnBeginAbbrechen.Location = new System.Drawing.Point(134, 211);
            this.btnBeginAbbrechen.Name = "btnBeginAbbrechen";
            this.btnBeginAbbrechen.Size = new System.Drawing.Size(100, 30);
            this.btnBeginAbbrechen.TabIndex = 0;
            this.btnBeginAbbrechen.Text = "Schließen";
            this.btnBeginAbbrechen.Click += new System.EventHandler(this.btnBeginAbbrechen_Click);
            // 
            // btnBeginOk
            // 
            this.btnBeginOk.BackColor = System.Drawing.Color.LightGray;
            this.btnBeginOk.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnBeginOk.Location = new System.Drawing.Point(4, 211);
            this.btnBeginOk.Name = "btnBeginOk";
            this.btnBeginOk.Size = new System.Drawing.Size(100, 30);
            this.btnBeginOk.TabIndex = 301;
            this.btnBeginOk.Text = "OK";
            this.btnBeginOk.Click += new System.EventHandler(this.btnBeginOk_Click);
            // 
            // lblBeginRusten
            // 
            this.lblBeginRusten.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginRusten.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblBeginRusten.ForeColor = System.Drawing.Color.Red;
            this.lblBeginRusten.Location = new System.Drawing.Point(218, 101);
            this.lblBeginRusten.Name = "lblBeginRusten";
            this.lblBeginRusten.Size = new System.Drawing.Size(16, 21);
            this.lblBeginRusten.Text = "R";
            this.lblBeginRusten.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblBeginRusten.Visible = false;
            // 
            // lblBeginArbeitsplatzInfo
            // 
            this.lblBeginArbeitsplatzInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginArbeitsplatzInfo.Location = new System.Drawing.Point(4, 79);
            this.lblBeginArbeitsplatzInfo.Name = "lblBeginArbeitsplatzInfo";
            this.lblBeginArbeitsplatzInfo.Size = new System.Drawing.Size(111, 21);
            this.lblBeginArbeitsplatzInfo.Text = "Artikel/Arbeitsplatz";
            // 
            // lblBeginMatchcode
            // 
            this.lblBeginMatchcode.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginMatchcode.ForeColor = System.Drawing.Color.Blue;
            this.lblBeginMatchcode.Location = new System.Drawing.Point(72, 62);
            this.lblBeginMatchcode.Name = "lblBeginMatchcode";
            this.lblBeginMatchcode.Size = new System.Drawing.Size(162, 16);
            this.lblBeginMatchcode.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblBeginMatchcodeInfo
            // 
            this.lblBeginMatchcodeInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginMatchcodeInfo.Location = new System.Drawing.Point(4, 62);
            this.lblBeginMatchcodeInfo.Name = "lblBeginMatchcodeInfo";
            this.lblBeginMatchcodeInfo.Size = new System.Drawing.Size(67, 16);
            this.lblBeginMatchcodeInfo.Text = "Matchcode";
            // 
            // lblBeginFertigungsauftragNr
            // 
            this.lblBeginFertigungsauftragNr.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginFertigungsauftragNr.ForeColor = System.Drawing.Color.Blue;
            this.lblBeginFertigungsauftragNr.Location = new System.Drawing.Point(116, 45);
            this.lblBeginFertigungsauftragNr.Name = "lblBeginFertigungsauftragNr";
            this.lblBeginFertigungsauftragNr.Size = new System.Drawing.Size(118, 16);
            this.lblBeginFertigungsauftragNr.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblBeginFertigungsauftrag
            // 
            this.lblBeginFertigungsauftrag.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBeginFertigungsauftrag.Location = new System.Drawing.Point(4, 45);
            this.lblBeginFertigungsauftrag.Name = "lblBeginFertigungsauftrag";
            this.lblBeginFertigungsauftrag.Size = new System.Drawing.Size(111, 16);
            this.lblBeginFertigungsauftrag.Text = "Fertigungsauftrag :";
            // 
            // lblScan
            // 
            this.lblScan.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblScan.Location = new System.Drawing.Point(4, 4);
            this.lblScan.Name = "lblScan";
            this.lblScan.Size = new System.Drawing.Size(119, 16);
            this.lblScan.Text = "Scan Feld";
            // 
            // txtBeginScanFeld
            // 
            this.txtBeginScanFeld.Location = new System.Drawing.Point(4, 21);
            this.txtBeginScanFeld.Name = "txtBeginScanFeld";
            this.txtBeginScanFeld.Size = new System.Drawing.Size(230, 21);
            this.txtBeginScanFeld.TabIndex = 300;
            this.txtBeginScanFeld.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtBeginScanFeld_KeyPress);
            // 
            // panelPause
            // 
            this.panelPause.BackColor = System.Drawing.Color.White;
            this.panelPause.Controls.Add(this.lblPause);
            this.panelPause.Controls.Add(this.btnPauseAbbrechen);
            this.panelPause.Controls.Add(this.btnPauseOK);
            this.panelPause.Controls.Add(this.lstPauseView);
            this.panelPause.Controls.Add(this.lblPauseMitarbeiter);
            this.panelPause.Controls.Add(this.cboPauseMitarbeiter);
            this.panelPause.Location = new System.Drawing.Point(254, 330);
            this.panelPause.Name = "panelPause";
            this.panelPause.Size = new System.Drawing.Size(240, 320);
            // 
            // lblPause
            // 
            this.lblPause.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblPause.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold);
            this.lblPause.Location = new System.Drawing.Point(120, 4);
            this.lblPause.Name = "lblPause";
            this.lblPause.Size = new System.Drawing.Size(116, 16);
            this.lblPause.Text = "Pause";
            this.lblPause.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // btnPauseAbbrechen
            // 
            this.btnPauseAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnPauseAbbrechen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnPauseAbbrechen.Location = new System.Drawing.Point(135, 226);
            this.btnPauseAbbrechen.Name = "btnPauseAbbrechen";
            this.btnPauseAbbrechen.Size = new System.Drawing.Size(100, 30);
            this.btnPauseAbbrechen.TabIndex = 0;
            this.btnPauseAbbrechen.Tag = "";
            this.btnPauseAbbrechen.Text = "Schließen";
            this.btnPauseAbbrechen.Click += new System.EventHandler(this.btnPauseAbbrechen_Click);
            // 
            // btnPauseOK
            // 
            this.btnPauseOK.BackColor = System.Drawing.Color.LightGray;
            this.btnPauseOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnPauseOK.Location = new System.Drawing.Point(4, 226);
            this.btnPauseOK.Name = "btnPauseOK";
            this.btnPauseOK.Size = new System.Drawing.Size(100, 30);
            this.btnPauseOK.TabIndex = 401;
            this.btnPauseOK.Tag = "";
            this.btnPauseOK.Text = "OK";
            this.btnPauseOK.Click += new System.EventHandler(this.btnPauseOK_Click);
            // 
            // lstPauseView
            // 
            this.lstPauseView.FullRowSelect = true;
            this.lstPauseView.Location = new System.Drawing.Point(4, 50);
            this.lstPauseView.Name = "lstPauseView";
            this.lstPauseView.Size = new System.Drawing.Size(232, 171);
            this.lstPauseView.TabIndex = 3;
            this.lstPauseView.View = System.Windows.Forms.View.Details;
            // 
            // lblPauseMitarbeiter
            // 
            this.lblPauseMitarbeiter.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblPauseMitarbeiter.Location = new System.Drawing.Point(4, 4);
            this.lblPauseMitarbeiter.Name = "lblPauseMitarbeiter";
            this.lblPauseMitarbeiter.Size = new System.Drawing.Size(115, 16);
            this.lblPauseMitarbeiter.Text = "Mitarbeiter";
            // 
            // cboPauseMitarbeiter
            // 
            this.cboPauseMitarbeiter.Location = new System.Drawing.Point(4, 24);
            this.cboPauseMitarbeiter.Name = "cboPauseMitarbeiter";
            this.cboPauseMitarbeiter.Size = new System.Drawing.Size(232, 22);
            this.cboPauseMitarbeiter.TabIndex = 400;
            this.cboPauseMitarbeiter.SelectedIndexChanged += new System.EventHandler(this.cboPauseMitarbeiter_SelectedIndexChanged);
            // 
            // panelAuftragEnde
            // 
            this.panelAuftragEnde.BackColor = System.Drawing.Color.White;
            this.panelAuftragEnde.Controls.Add(this.tabEnde);
            this.panelAuftragEnde.Location = new System.Drawing.Point(0, 330);
            this.panelAuftragEnde.Name = "panelAuftragEnde";
            this.panelAuftragEnde.Size = new System.Drawing.Size(240, 320);
            // 
            // tabEnde
            // 
            this.tabEnde.Controls.Add(this.tabAuftragEnde);
            this.tabEnde.Controls.Add(this.tabPageAuftraege);
            this.tabEnde.Location = new System.Drawing.Point(0, 0);
            this.tabEnde.Name = "tabEnde";
            this.tabEnde.SelectedIndex = 0;
            this.tabEnde.Size = new System.Drawing.Size(240, 270);
            this.tabEnde.TabIndex = 0;
            this.tabEnde.SelectedIndexChanged += new System.EventHandler(this.tabEnde_SelectedIndexChanged);
            // 
            // tabAuftragEnde
            // 
            this.tabAuftragEnde.Controls.Add(this.panelEnde);
            this.tabAuftragEnde.Location = new System.Drawing.Point(0, 0);
            this.tabAuftragEnde.Name = "tabAuftragEnde";
            this.tabAuftragEnde.Size = new System.Drawing.Size(240, 247);
            this.tabAuftragEnde.Text = "Ende";
            // 
            // panelEnde
            // 
            this.panelEnde.BackColor = System.Drawing.Color.White;
            this.panelEnde.Controls.Add(this.txtEndeMin);
            this.panelEnde.Controls.Add(this.txtEndeZeitEnd);
            this.panelEnde.Controls.Add(this.lblZeitEnd);
            this.panelEnde.Controls.Add(this.chkEndeAuftragBeendet);
            this.panelEnde.Controls.Add(this.label4);
            this.panelEnde.Controls.Add(this.txtEndeSec);
            this.panelEnde.Controls.Add(this.label3);
            this.panelEnde.Controls.Add(this.label2);
            this.panelEnde.Controls.Add(this.txtEndeStd);
            this.panelEnde.Controls.Add(this.label1);
            this.panelEnde.Controls.Add(this.label5);
            this.panelEnde.Controls.Add(this.lblEndeAuftragBeendet);
            this.panelEnde.Controls.Add(this.lblEndeStatusInfo);
            this.panelEnde.Controls.Add(this.txtEndeMengeGut);
            this.panelEnde.Controls.Add(this.txtEndeMenge);
            this.panelEnde.Controls.Add(this.lblEndeMengeGut);
            this.panelEnde.Controls.Add(this.lblEndeMenge);
            this.panelEnde.Controls.Add(this.lblEndeDimensionstext);
            this.panelEnde.Controls.Add(this.btnEndeAbbrechen);
            this.panelEnde.Controls.Add(this.btnEndeOK);
            this.panelEnde.Controls.Add(this.lblEndeRusten);
            this.panelEnde.Controls.Add(this.lblEndeArbeitsplatz);
            this.panelEnde.Controls.Add(this.lblEndeArbeitsplatzInfo);
            this.panelEnde.Controls.Add(this.lblEndeMatchcode);
            this.panelEnde.Controls.Add(this.lblEndeMatchcodeInfo);
            this.panelEnde.Controls.Add(this.lblEndeFertigungsauftragNr);
            this.panelEnde.Controls.Add(this.lblEndeFertigungsauftrag);
            this.panelEnde.Controls.Add(this.label23);
            this.panelEnde.Controls.Add(this.txtEndeScanFeld);
            this.panelEnde.Location = new System.Drawing.Point(0, 0);
            this.panelEnde.Name = "panelEnde";
            this.panelEnde.Size = new System.Drawing.Size(240, 246);
            // 
            // txtEndeMin
            // 
            this.txtEndeMin.Location = new System.Drawing.Point(125, 149);
            this.txtEndeMin.MaxLength = 2;
            this.txtEndeMin.Name = "txtEndeMin";
            this.txtEndeMin.Size = new System.Drawing.Size(22, 21);
            this.txtEndeMin.TabIndex = 104;
            this.txtEndeMin.Text = "00";
            this.txtEndeMin.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEndeMin_KeyPress);
            this.txtEndeMin.Validating += new System.ComponentModel.CancelEventHandler(this.txtEndeMin_Validating);
            // 
            // txtEndeZeitEnd
            // 
            this.txtEndeZeitEnd.AcceptsTab = true;
            this.txtEndeZeitEnd.Location = new System.Drawing.Point(170, 171);
            this.txtEndeZeitEnd.MaxLength = 8;
            this.txtEndeZeitEnd.Name = "txtEndeZeitEnd";
            this.txtEndeZeitEnd.Size = new System.Drawing.Size(58, 21);
            this.txtEndeZeitEnd.TabIndex = 0;
            this.txtEndeZeitEnd.Text = "00:00:00";
            this.txtEndeZeitEnd.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEndeZeitEnd_KeyPress);
            this.txtEndeZeitEnd.Validating += new System.ComponentModel.CancelEventHandler(this.txtZeitEnd_Validating);
            // 
            // lblZeitEnd
            // 
            this.lblZeitEnd.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblZeitEnd.Location = new System.Drawing.Point(123, 171);
            this.lblZeitEnd.Name = "lblZeitEnd";
            this.lblZeitEnd.Size = new System.Drawing.Size(46, 20);
            this.lblZeitEnd.Text = "Ende";
            this.lblZeitEnd.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // chkEndeAuftragBeendet
            // 
            this.chkEndeAuftragBeendet.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkEndeAuftragBeendet.Location = new System.Drawing.Point(102, 171);
            this.chkEndeAuftragBeendet.Name = "chkEndeAuftragBeendet";
            this.chkEndeAuftragBeendet.Size = new System.Drawing.Size(20, 20);
            this.chkEndeAuftragBeendet.TabIndex = 3;
            // 
            // label4
            // 
            this.label4.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label4.Location = new System.Drawing.Point(200, 150);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(28, 20);
            this.label4.Text = "sec";
            // 
            // txtEndeSec
            // 
            this.txtEndeSec.AcceptsTab = true;
            this.txtEndeSec.Location = new System.Drawing.Point(177, 149);
            this.txtEndeSec.MaxLength = 2;
            this.txtEndeSec.Name = "txtEndeSec";
            this.txtEndeSec.Size = new System.Drawing.Size(22, 21);
            this.txtEndeSec.TabIndex = 105;
            this.txtEndeSec.Text = "00";
            this.txtEndeSec.Validating += new System.ComponentModel.CancelEventHandler(this.txtEndeSec_Validating);
            // 
            // label3
            // 
            this.label3.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label3.Location = new System.Drawing.Point(148, 150);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(28, 20);
            this.label3.Text = "min";
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label2.Location = new System.Drawing.Point(96, 150);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(28, 20);
            this.label2.Text = "std";
            // 
            // txtEndeStd
            // 
            this.txtEndeStd.Location = new System.Drawing.Point(73, 149);
            this.txtEndeStd.MaxLength = 2;
            this.txtEndeStd.Name = "txtEndeStd";
            this.txtEndeStd.Size = new System.Drawing.Size(22, 21);
            this.txtEndeStd.TabIndex = 103;
            this.txtEndeStd.Text = "00";
            this.txtEndeStd.GotFocus += new System.EventHandler(this.txtEndeStd_GotFocus);
            this.txtEndeStd.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEndeStd_KeyPress);
            this.txtEndeStd.Validating += new System.ComponentModel.CancelEventHandler(this.txtEndeStd_Validating);
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label1.Location = new System.Drawing.Point(4, 149);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(68, 21);
            this.label1.Text = "Gesamtzeit";
            // 
            // label5
            // 
            this.label5.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold);
            this.label5.Location = new System.Drawing.Point(124, 3);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(104, 15);
            this.label5.Text = "Ende";
            this.label5.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblEndeAuftragBeendet
            // 
            this.lblEndeAuftragBeendet.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeAuftragBeendet.Location = new System.Drawing.Point(4, 171);
            this.lblEndeAuftragBeendet.Name = "lblEndeAuftragBeendet";
            this.lblEndeAuftragBeendet.Size = new System.Drawing.Size(98, 20);
            this.lblEndeAuftragBeendet.Text = "Auftrag Beendet";
            // 
            // lblEndeStatusInfo
            // 
            this.lblEndeStatusInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeStatusInfo.ForeColor = System.Drawing.Color.Blue;
            this.lblEndeStatusInfo.Location = new System.Drawing.Point(4, 226);
            this.lblEndeStatusInfo.Name = "lblEndeStatusInfo";
            this.lblEndeStatusInfo.Size = new System.Drawing.Size(224, 15);
            // 
            // txtEndeMengeGut
            // 
            this.txtEndeMengeGut.Location = new System.Drawing.Point(107, 127);
            this.txtEndeMengeGut.Name = "txtEndeMengeGut";
            this.txtEndeMengeGut.Size = new System.Drawing.Size(121, 21);
            this.txtEndeMengeGut.TabIndex = 102;
            this.txtEndeMengeGut.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEndeMengeGut_KeyPress);
            this.txtEndeMengeGut.Validating += new System.ComponentModel.CancelEventHandler(this.txtEndeMengeGut_Validating);
            // 
            // txtEndeMenge
            // 
            this.txtEndeMenge.Location = new System.Drawing.Point(107, 105);
            this.txtEndeMenge.Name = "txtEndeMenge";
            this.txtEndeMenge.Size = new System.Drawing.Size(121, 21);
            this.txtEndeMenge.TabIndex = 101;
            this.txtEndeMenge.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEndeMenge_KeyPress);
            this.txtEndeMenge.Validating += new System.ComponentModel.CancelEventHandler(this.txtEndeMenge_Validating);
            // 
            // lblEndeMengeGut
            // 
            this.lblEndeMengeGut.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeMengeGut.Location = new System.Drawing.Point(4, 127);
            this.lblEndeMengeGut.Name = "lblEndeMengeGut";
            this.lblEndeMengeGut.Size = new System.Drawing.Size(102, 21);
            this.lblEndeMengeGut.Text = "Gutmenge";
            // 
            // lblEndeMenge
            // 
            this.lblEndeMenge.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeMenge.Location = new System.Drawing.Point(4, 105);
            this.lblEndeMenge.Name = "lblEndeMenge";
            this.lblEndeMenge.Size = new System.Drawing.Size(102, 21);
            this.lblEndeMenge.Text = "Menge";
            // 
            // lblEndeDimensionstext
            // 
            this.lblEndeDimensionstext.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeDimensionstext.Location = new System.Drawing.Point(4, 89);
            this.lblEndeDimensionstext.Name = "lblEndeDimensionstext";
            this.lblEndeDimensionstext.Size = new System.Drawing.Size(224, 15);
            this.lblEndeDimensionstext.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnEndeAbbrechen
            // 
            this.btnEndeAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnEndeAbbrechen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnEndeAbbrechen.Location = new System.Drawing.Point(128, 194);
            this.btnEndeAbbrechen.Name = "btnEndeAbbrechen";
            this.btnEndeAbbrechen.Size = new System.Drawing.Size(100, 30);
            this.btnEndeAbbrechen.TabIndex = 0;
            this.btnEndeAbbrechen.Tag = "";
            this.btnEndeAbbrechen.Text = "Schließen";
            this.btnEndeAbbrechen.Click += new System.EventHandler(this.btnEndeAbbrechen_Click);
            // 
            // btnEndeOK
            // 
            this.btnEndeOK.BackColor = System.Drawing.Color.LightGray;
            this.btnEndeOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnEndeOK.Location = new System.Drawing.Point(4, 194);
            this.btnEndeOK.Name = "btnEndeOK";
            this.btnEndeOK.Size = new System.Drawing.Size(100, 30);
            this.btnEndeOK.TabIndex = 106;
            this.btnEndeOK.Tag = "";
            this.btnEndeOK.Text = "OK";
            this.btnEndeOK.Click += new System.EventHandler(this.btnEndeOK_Click);
            // 
            // lblEndeRusten
            // 
            this.lblEndeRusten.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeRusten.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblEndeRusten.ForeColor = System.Drawing.Color.Red;
            this.lblEndeRusten.Location = new System.Drawing.Point(212, 73);
            this.lblEndeRusten.Name = "lblEndeRusten";
            this.lblEndeRusten.Size = new System.Drawing.Size(16, 15);
            this.lblEndeRusten.Text = "R";
            this.lblEndeRusten.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblEndeRusten.Visible = false;
            // 
            // lblEndeArbeitsplatz
            // 
            this.lblEndeArbeitsplatz.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeArbeitsplatz.ForeColor = System.Drawing.Color.Blue;
            this.lblEndeArbeitsplatz.Location = new System.Drawing.Point(117, 73);
            this.lblEndeArbeitsplatz.Name = "lblEndeArbeitsplatz";
            this.lblEndeArbeitsplatz.Size = new System.Drawing.Size(94, 15);
            this.lblEndeArbeitsplatz.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblEndeArbeitsplatzInfo
            // 
            this.lblEndeArbeitsplatzInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeArbeitsplatzInfo.Location = new System.Drawing.Point(4, 73);
            this.lblEndeArbeitsplatzInfo.Name = "lblEndeArbeitsplatzInfo";
            this.lblEndeArbeitsplatzInfo.Size = new System.Drawing.Size(112, 15);
            this.lblEndeArbeitsplatzInfo.Tag = "";
            this.lblEndeArbeitsplatzInfo.Text = "Artikel/Arbeitsplatz";
            // 
            // lblEndeMatchcode
            // 
            this.lblEndeMatchcode.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeMatchcode.ForeColor = System.Drawing.Color.Blue;
            this.lblEndeMatchcode.Location = new System.Drawing.Point(78, 58);
            this.lblEndeMatchcode.Name = "lblEndeMatchcode";
            this.lblEndeMatchcode.Size = new System.Drawing.Size(150, 14);
            this.lblEndeMatchcode.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblEndeMatchcodeInfo
            // 
            this.lblEndeMatchcodeInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeMatchcodeInfo.Location = new System.Drawing.Point(4, 58);
            this.lblEndeMatchcodeInfo.Name = "lblEndeMatchcodeInfo";
            this.lblEndeMatchcodeInfo.Size = new System.Drawing.Size(73, 14);
            this.lblEndeMatchcodeInfo.Text = "Matchcode";
            // 
            // lblEndeFertigungsauftragNr
            // 
            this.lblEndeFertigungsauftragNr.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeFertigungsauftragNr.ForeColor = System.Drawing.Color.Blue;
            this.lblEndeFertigungsauftragNr.Location = new System.Drawing.Point(113, 43);
            this.lblEndeFertigungsauftragNr.Name = "lblEndeFertigungsauftragNr";
            this.lblEndeFertigungsauftragNr.Size = new System.Drawing.Size(115, 14);
            this.lblEndeFertigungsauftragNr.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblEndeFertigungsauftrag
            // 
            this.lblEndeFertigungsauftrag.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeFertigungsauftrag.Location = new System.Drawing.Point(4, 43);
            this.lblEndeFertigungsauftrag.Name = "lblEndeFertigungsauftrag";
            this.lblEndeFertigungsauftrag.Size = new System.Drawing.Size(108, 14);
            this.lblEndeFertigungsauftrag.Text = "Fertigungsauftrag :";
            // 
            // label23
            // 
            this.label23.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label23.Location = new System.Drawing.Point(4, 3);
            this.label23.Name = "label23";
            this.label23.Size = new System.Drawing.Size(119, 15);
            this.label23.Text = "Scan Feld";
            // 
            // txtEndeScanFeld
            // 
            this.txtEndeScanFeld.Location = new System.Drawing.Point(4, 19);
            this.txtEndeScanFeld.Name = "txtEndeScanFeld";
            this.txtEndeScanFeld.Size = new System.Drawing.Size(224, 21);
            this.txtEndeScanFeld.TabIndex = 100;
            this.txtEndeScanFeld.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEndeScanFeld_KeyPress);
            // 
            // tabPageAuftraege
            // 
            this.tabPageAuftraege.Controls.Add(this.panel6);
            this.tabPageAuftraege.Location = new System.Drawing.Point(0, 0);
            this.tabPageAuftraege.Name = "tabPageAuftraege";
            this.tabPageAuftraege.Size = new System.Drawing.Size(232, 244);
            this.tabPageAuftraege.Text = "Aufträge";
            // 
            // panel6
            // 
            this.panel6.BackColor = System.Drawing.Color.White;
            this.panel6.Controls.Add(this.lblEnde);
            this.panel6.Controls.Add(this.btnAuswahlen);
            this.panel6.Controls.Add(this.btnAutraegeAktualisieren);
            this.panel6.Controls.Add(this.lstAuftraege);
            this.panel6.Controls.Add(this.lblEndeMitarbeiter);
            this.panel6.Controls.Add(this.cboAuftraegeMitarbeiter);
            this.panel6.Location = new System.Drawing.Point(0, 0);
            this.panel6.Name = "panel6";
            this.panel6.Size = new System.Drawing.Size(240, 240);
            // 
            // lblEnde
            // 
            this.lblEnde.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEnde.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold);
            this.lblEnde.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lblEnde.Location = new System.Drawing.Point(124, 3);
            this.lblEnde.Name = "lblEnde";
            this.lblEnde.Size = new System.Drawing.Size(104, 16);
            this.lblEnde.Text = "Ende";
            this.lblEnde.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // btnAuswahlen
            // 
            this.btnAuswahlen.BackColor = System.Drawing.Color.LightGray;
            this.btnAuswahlen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnAuswahlen.Location = new System.Drawing.Point(4, 194);
            this.btnAuswahlen.Name = "btnAuswahlen";
            this.btnAuswahlen.Size = new System.Drawing.Size(100, 30);
            this.btnAuswahlen.TabIndex = 1;
            this.btnAuswahlen.Text = "Auswählen";
            this.btnAuswahlen.Click += new System.EventHandler(this.btnAuswahlen_Click);
            // 
            // btnAutraegeAktualisieren
            // 
            this.btnAutraegeAktualisieren.BackColor = System.Drawing.Color.LightGray;
            this.btnAutraegeAktualisieren.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnAutraegeAktualisieren.Location = new System.Drawing.Point(128, 194);
            this.btnAutraegeAktualisieren.Name = "btnAutraegeAktualisieren";
            this.btnAutraegeAktualisieren.Size = new System.Drawing.Size(100, 30);
            this.btnAutraegeAktualisieren.TabIndex = 2;
            this.btnAutraegeAktualisieren.Text = "Aktualisieren";
            this.btnAutraegeAktualisieren.Click += new System.EventHandler(this.btnAutraegeAktualisieren_Click);
            // 
            // lstAuftraege
            // 
            this.lstAuftraege.Location = new System.Drawing.Point(4, 47);
            this.lstAuftraege.Name = "lstAuftraege";
            this.lstAuftraege.Size = new System.Drawing.Size(224, 142);
            this.lstAuftraege.TabIndex = 3;
            this.lstAuftraege.View = System.Windows.Forms.View.Details;
            // 
            // lblEndeMitarbeiter
            // 
            this.lblEndeMitarbeiter.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblEndeMitarbeiter.Location = new System.Drawing.Point(4, 3);
            this.lblEndeMitarbeiter.Name = "lblEndeMitarbeiter";
            this.lblEndeMitarbeiter.Size = new System.Drawing.Size(119, 16);
            this.lblEndeMitarbeiter.Text = "Mitarbeiter";
            // 
            // cboAuftraegeMitarbeiter
            // 
            this.cboAuftraegeMitarbeiter.Location = new System.Drawing.Point(4, 20);
            this.cboAuftraegeMitarbeiter.Name = "cboAuftraegeMitarbeiter";
            this.cboAuftraegeMitarbeiter.Size = new System.Drawing.Size(224, 22);
            this.cboAuftraegeMitarbeiter.TabIndex = 5;
            // 
            // panelStart
            // 
            this.panelStart.BackColor = System.Drawing.Color.White;
            this.panelStart.Controls.Add(this.label6);
            this.panelStart.Controls.Add(this.txtMitarbeiter);
            this.panelStart.Controls.Add(this.cboMitarbeiter);
            this.panelStart.Controls.Add(this.btnAbbrechen);
            this.panelStart.Controls.Add(this.btnBegin);
            this.panelStart.Controls.Add(this.btnEnde);
            this.panelStart.Controls.Add(this.btmPauseBegin);
            this.panelStart.Controls.Add(this.btnPauseEnde);
            this.panelStart.Controls.Add(this.btnStillstandBegin);
            this.panelStart.Controls.Add(this.btnStillstandEnde);
            this.panelStart.Location = new System.Drawing.Point(0, 0);
            this.panelStart.Name = "panelStart";
            this.panelStart.Size = new System.Drawing.Size(240, 320);
            // 
            // label6
            // 
            this.label6.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label6.Font = new System.Drawing.Font("Tahoma", 7F, System.Drawing.FontStyle.Regular);
            this.label6.Location = new System.Drawing.Point(8, 214);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(108, 10);
            this.label6.Text = "Mitarbeiternummer";
            // 
            // txtMitarbeiter
            // 
            this.txtMitarbeiter.Location = new System.Drawing.Point(8, 225);
            this.txtMitarbeiter.Name = "txtMitarbeiter";
            this.txtMitarbeiter.Size = new System.Drawing.Size(108, 21);
            this.txtMitarbeiter.TabIndex = 8;
            this.txtMitarbeiter.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtMitarbeiter_KeyPress);
            // 
            // cboMitarbeiter
            // 
            this.cboMitarbeiter.Location = new System.Drawing.Point(8, 191);
            this.cboMitarbeiter.Name = "cboMitarbeiter";
            this.cboMitarbeiter.Size = new System.Drawing.Size(108, 22);
            this.cboMitarbeiter.TabIndex = 0;
            this.cboMitarbeiter.SelectedIndexChanged += new System.EventHandler(this.cboMitarbeiter_SelectedIndexChanged);
            // 
            // btnAbbrechen
            // 
            this.btnAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnAbbrechen.Location = new System.Drawing.Point(124, 191);
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.Size = new System.Drawing.Size(106, 55);
            this.btnAbbrechen.TabIndex = 7;
            this.btnAbbrechen.Text = "Schließen";
            this.btnAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
            // 
            // btnBegin
            // 
            this.btnBegin.BackColor = System.Drawing.Color.LightGray;
            this.btnBegin.Location = new System.Drawing.Point(8, 8);
            this.btnBegin.Name = "btnBegin";
            this.btnBegin.Size = new System.Drawing.Size(106, 55);
            this.btnBegin.TabIndex = 1;
            this.btnBegin.Text = "Beginn";
            this.btnBegin.Click += new System.EventHandler(this.btnBegin_Click);
            // 
            // btnEnde
            // 
            this.btnEnde.BackColor = System.Drawing.Color.LightGray;
            this.btnEnde.Location = new System.Drawing.Point(123, 8);
            this.btnEnde.Name = "btnEnde";
            this.btnEnde.Size = new System.Drawing.Size(106, 55);
            this.btnEnde.TabIndex = 2;
            this.btnEnde.Text = "Ende";
            this.btnEnde.Click += new System.EventHandler(this.btnEnde_Click);
            // 
            // btmPauseBegin
            // 
            this.btmPauseBegin.BackColor = System.Drawing.Color.LightGray;
            this.btmPauseBegin.Location = new System.Drawing.Point(8, 69);
            this.btmPauseBegin.Name = "btmPauseBegin";
            this.btmPauseBegin.Size = new System.Drawing.Size(106, 55);
            this.btmPauseBegin.TabIndex = 3;
            this.btmPauseBegin.Text = "Pause Start";
            this.btmPauseBegin.Click += new System.EventHandler(this.btmPauseBegin_Click);
            // 
            // btnPauseEnde
            // 
            this.btnPauseEnde.BackColor = System.Drawing.Color.LightGray;
            this.btnPauseEnde.Location = new System.Drawing.Point(123, 69);
            this.btnPauseEnde.Name = "btnPauseEnde";
            this.btnPauseEnde.Size = new System.Drawing.Size(106, 55);
            this.btnPauseEnde.TabIndex = 4;
            this.btnPauseEnde.Text = "Pause Ende";
            this.btnPauseEnde.Click += new System.EventHandler(this.btnPauseEnde_Click);
            // 
            // btnStillstandBegin
            // 
            this.btnStillstandBegin.BackColor = System.Drawing.Color.LightGray;
            this.btnStillstandBegin.Location = new System.Drawing.Point(8, 130);
            this.btnStillstandBegin.Name = "btnStillstandBegin";
            this.btnStillstandBegin.Size = new System.Drawing.Size(106, 55);
            this.btnStillstandBegin.TabIndex = 5;
            this.btnStillstandBegin.Text = "Stillstand Start";
            this.btnStillstandBegin.Click += new System.EventHandler(this.btnStillstandBegin_Click);
            // 
            // btnStillstandEnde
            // 
            this.btnStillstandEnde.BackColor = System.Drawing.Color.LightGray;
            this.btnStillstandEnde.Location = new System.Drawing.Point(123, 130);
            this.btnStillstandEnde.Name = "btnStillstandEnde";
            this.btnStillstandEnde.Size = new System.Drawing.Size(106, 55);
            this.btnStillstandEnde.TabIndex = 6;
            this.btnStillstandEnde.Text = "Stillstand Ende";
            this.btnStillstandEnde.Click += new System.EventHandler(this.btnStillstandEnde_Click);
            // 
            // frmPPSZeitErfassung2
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(817, 664);
            this.Controls.Add(this.panelStillstand);
            this.Controls.Add(this.panelBegin);
            this.Controls.Add(this.panelPause);
            this.Controls.Add(this.panelAuftragEnde);
            this.Controls.Add(this.panelStart);
            this.Icon = (System.Drawing.Icon)(resources.GetObject("$this.Icon"));
            this.Menu = this.mainMenu1;
            this.MinimizeBox = false;
            this.Name = "frmPPSZeitErfassung2";
            this.Text = "Zeiterfassung";
            this.Deactivate += new System.EventHandler(this.frmPPSZeitErfassung2_Deactivate);
            this.Activated += new System.EventHandler(this.frmPPSZeitErfassung2_Activated);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.frmPPSZeitErfassung_KeyPress);
            this.panelStillstand.ResumeLayout(false);
            this.panelBegin.ResumeLayout(false);
            this.panelPause.ResumeLayout(false);
            this.panelAuftragEnde.ResumeLayout(false);
            this.tabEnde.ResumeLayout(false);
            this.tabAuftragEnde.ResumeLayout(false);
            this.panelEnde.ResumeLayout(false);
            this.tabPageAuftraege.ResumeLayout(false);
            this.panel6.ResumeLayout(false);
            this.panelStart.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
