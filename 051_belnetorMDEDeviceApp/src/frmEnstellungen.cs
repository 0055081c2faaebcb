/*
 * Edits the device settings held by a Konfigurator in a tabbed form, reading every value into
 * controls on construction and writing them back when the user saves or closes. The constructor
 * fills the controls from the settings, the language list, the year list and the AI schema list,
 * which is read from the local database through a DBManager. speichernUndSchliessen is the single
 * save path: it checks the password pair, then calls setEinstellungen, which parses the numeric
 * fields and copies each control's state into the Konfigurator. Closing the form runs that same
 * save, and the close is cancelled whenever the save fails. Several event handlers keep related
 * controls consistent, and Deactivate, Activated and Resize share window position, size and parent
 * form through static Konfigurator members.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Settings dialog; all persistent state lives in the Konfigurator passed in, and the controls
    /// are only a working copy until setEinstellungen runs.
    /// </summary>
    public class frmEnstellungen : Form
    {

        #region Variablen

        /// <summary>
        /// Component container released in Dispose; it stays null unless designer code creates it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private CheckBox chkArtikelSucheBestellnummer;
        private CheckBox chkArtikelSucheMatchcode;
        private Label lblInServerDB;
        private CheckBox chkArtikelSucheArtikelnummer;
        private TabPage tabInventur;
        private Label lblMengeGegenPlatzID;
        private Label lblAbweichung;
        private TextBox txtMengeGegenPlatzID;
        private TextBox txtMaxAbweichung;
        private CheckBox chkArtikelSucheEAN;
        private TabPage tabPaletteSuche;

        #endregion

        #region Designer

        private CheckBox chkPaletteSucheCharge;
        private CheckBox chkPaletteSucheArtikelnummer;
        private Label lblPaletteSuche;
        private Label lblSuchbereich;
        private Label lblArtikelsuche;
        private Label lblInLokaleDB;
        private ListBox lstSprache;
        private CheckBox chkInArtikelFeldEAN128Erlauben;
        private Label lblSpracheInfo2;
        private Label lblSpracheInfo1;
        private Panel panelMengeAusEAN;
        private RadioButton rbtAI37;
        private RadioButton rbtAI30;
        private Label lblSprache;
        public TabPage tabSprache;
        private CheckBox chkInMengeFeldEAN128Erlauben;
        private TabPage tabPosition;
        private CheckBox chkArtikelSucheNichtVorhandeneArtikelZulaessig;
        private TabPage tabArtikelSuche;
        public TabControl tab;
        private TabPage tabGrundlagen;
        private Button btnSpeichernUndSchliessen;
        private TextBox txtPasswort2;
        private Label lblPasswort2;
        private CheckBox chkMitPaletten;
        private TextBox txtPasswort;
        private Label lblPasswort;
        private CheckBox chkOnline;
        private Label lblBelegJahr;
        private ComboBox cboBelegJahr;

        private TabPage tabNetwork;
        private Label lblGprsSettings;
        private CheckBox chkAutomaticNetworkConnection;
        private Label lblAutomaticNetworkConnection;
        private Button btnNetworkConnectionTest;
        private TextBox txtAtomaticNetworkConnectionName;
        private Label lbllagerAusBestandauskunftUbernemen;
        private CheckBox chklagerAusBestandauskunftUbernemen;
        private CheckBox chkVEMengeAnzeigen;
        private TabPage tabChargenwareneinsatz;
        private CheckBox chkChargeWareneinsatzVerwendungNeuesteCharge;
        private CheckBox chkArtikelSucheCharge;
        private Label lblHostIP;
        private Label lblIP;
        private TabPage tabPage1;
        private CheckBox chkRFID;
        private CheckBox chkArtikelSucheNveNummer;
        private TabPage tabAI;
        private Label lblAISchemaInfo;
        private ListView lstwAISChema;
        private CheckBox chkAnzeigenBezeichnung2;
        private Label lblAbweichung2;
        private TextBox txtInventurMaxProzentuelleAbweichung;
        private TabPage tabSpeicher;
        private CheckBox chkWarnungBeiNichtGenuegenfSpeicher;
        private Label lblWarnungBeiNichtGenuegenfSpeicher;
        private Label lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher;
        private CheckBox chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher;
        private CheckBox chkInArtikelFeldSonderBarcodeErlauben;
        private CheckBox chkArtikelSucheInPublisherDbEANNummer;
        private CheckBox chkchkArtikelSucheInPublisherDbBestellnummer;
        private CheckBox chkchkArtikelSucheInPublisherDbArtikelnummer;
        private CheckBox chkchkArtikelSucheInPublisherDbMatchcode;
        private CheckBox chkPaletteSucheBenutzerdefinierteSuche;
        private CheckBox chkPaletteSuchePalID;
        private CheckBox chkDatenaktualisierungNachAnmeldung;
        private Label label1;
        private CheckBox chkInChargeFeldEAN128Erlauben;

        #region private fields

        /// <summary>
        /// Shared settings object; loadEinstellungen and CaptionsInit read from it, while
        /// setEinstellungen, setAISChema and the language handler write into it directly.
        /// </summary>
        private Konfigurator _konfigurator;
        /// <summary>
        /// Source of the AI schema list; it may be null, in which case the AI tab controls are
        /// disabled instead of filled.
        /// </summary>
        private DBManager _dbManager;

        #endregion

        /// <summary>
        /// Releases the component container only on an explicit dispose, then lets the base form
        /// release its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        /// <summary>
        ///  Required method for designer support.
        /// </summary>
        /// <remarks>Do not touch. The Designer uses this.</remarks>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmEnstellungen));
            this.chkArtikelSucheBestellnummer = new System.Windows.Forms.CheckBox();
            this.chkArtikelSucheMatchcode = new System.Windows.Forms.CheckBox();
            this.lblInServerDB = new System.Windows.Forms.Label();
            this.chkArtikelSucheArtikelnummer = new System.Windows.Forms.CheckBox();
            this.tabInventur = new System.Windows.Forms.TabPage();
            this.txtInventurMaxProzentuelleAbweichung = new System.Windows.Forms.TextBox();
            this.lblAbweichung2 = new System.Windows.Forms.Label();
            this.chkVEMengeAnzeigen = new System.Windows.Forms.CheckBox();
            this.lblMengeGegenPlatzID = new System.Windows.Forms.Label();
            this.lblAbweichung = new System.Windows.Forms.Label();
            this.txtMaxAbweichung = new System.Windows.Forms.TextBox();
            this.txtMengeGegenPlatzID = new System.Windows.Forms.TextBox();
            this.chkArtikelSucheEAN = new System.Windows.Forms.CheckBox();
            this.tabPaletteSuche = new System.Windows.Forms.TabPage();
            this.chkPaletteSuchePalID = new System.Windows.Forms.CheckBox();
            this.chkPaletteSucheBenutzerdefinierteSuche = new System.Windows.Forms.CheckBox();
            this.chkPaletteSucheCharge = new System.Windows.Forms.CheckBox();
            this.lblPaletteSuche = new System.Windows.Forms.Label();
            this.chkPaletteSucheArtikelnummer = new System.Windows.Forms.CheckBox();
            this.lblSuchbereich = new System.Windows.Forms.Label();
            this.lblArtikelsuche = new System.Windows.Forms.Label();
            this.lblInLokaleDB = new System.Windows.Forms.Label();
            this.lstSprache = new System.Windows.Forms.ListBox();
            this.chkInArtikelFeldEAN128Erlauben = new System.Windows.Forms.CheckBox();
            this.lblSpracheInfo2 = new System.Windows.Forms.Label();
            this.lblSpracheInfo1 = new System.Windows.Forms.Label();
            this.panelMengeAusEAN = new System.Windows.Forms.Panel();
            this.rbtAI37 = new System.Windows.Forms.RadioButton();
            this.rbtAI30 = new System.Windows.Forms.RadioButton();
            this.lblSprache = new System.Windows.Forms.Label();
            this.tabSprache = new System.Windows.Forms.TabPage();
            this.chkInMengeFeldEAN128Erlauben = new System.Windows.Forms.CheckBox();
            this.tabPosition = new System.Windows.Forms.TabPage();
            this.chkInChargeFeldEAN128Erlauben = new System.Windows.Forms.CheckBox();
            this.chkInArtikelFeldSonderBarcodeErlauben = new System.Windows.Forms.CheckBox();
            this.chkAnzeigenBezeichnung2 = new System.Windows.Forms.CheckBox();
            this.lbllagerAusBestandauskunftUbernemen = new System.Windows.Forms.Label();
            this.chklagerAusBestandauskunftUbernemen = new System.Windows.Forms.CheckBox();
            this.chkArtikelSucheNichtVorhandeneArtikelZulaessig = new System.Windows.Forms.CheckBox();
            this.tabArtikelSuche = new System.Windows.Forms.TabPage();
            this.chkArtikelSucheInPublisherDbEANNummer = new System.Windows.Forms.CheckBox();
            this.chkchkArtikelSucheInPublisherDbBestellnummer = new System.Windows.Forms.CheckBox();
            this.chkchkArtikelSucheInPublisherDbArtikelnummer = new System.Windows.Forms.CheckBox();
            this.chkchkArtikelSucheInPublisherDbMatchcode = new System.Windows.Forms.CheckBox();
            this.chkArtikelSucheNveNummer = new System.Windows.Forms.CheckBox();
            this.chkArtikelSucheCharge = new System.Windows.Forms.CheckBox();
            this.tab = new System.Windows.Forms.TabControl();
            this.tabGrundlagen = new System.Windows.Forms.TabPage();
            this.label1 = new System.Windows.Forms.Label();
            this.chkDatenaktualisierungNachAnmeldung = new System.Windows.Forms.CheckBox();
            this.lblIP = new System.Windows.Forms.Label();
            this.lblHostIP = new System.Windows.Forms.Label();
            this.lblBelegJahr = new System.Windows.Forms.Label();
            this.cboBelegJahr = new System.Windows.Forms.ComboBox();
            this.chkOnline = new System.Windows.Forms.CheckBox();
            this.btnSpeichernUndSchliessen = new System.Windows.Forms.Button();
            this.lblPasswort = new System.Windows.Forms.Label();
            this.txtPasswort2 = new System.Windows.Forms.TextBox();
            this.txtPasswort = new System.Windows.Forms.TextBox();
            this.lblPasswort2 = new System.Windows.Forms.Label();
            this.chkMitPaletten = new System.Windows.Forms.CheckBox();
            this.tabChargenwareneinsatz = new System.Windows.Forms.TabPage();
            this.chkChargeWareneinsatzVerwendungNeuesteCharge = new System.Windows.Forms.CheckBox();
            this.tabNetwork = new System.Windows.Forms.TabPage();
            this.btnNetworkConnectionTest = new System.Windows.Forms.Button();
            this.txtAtomaticNetworkConnectionName = new System.Windows.Forms.TextBox();
            this.lblAutomaticNetworkConnection = new System.Windows.Forms.Label();
            this.lblGprsSettings = new System.Windows.Forms.Label();
            this.chkAutomaticNetworkConnection = new System.Windows.Forms.CheckBox();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.chkRFID = new System.Windows.Forms.CheckBox();
            this.tabAI = new System.Windows.Forms.TabPage();
            this.lstwAISChema = new System.Windows.Forms.ListView();
            this.lblAISchemaInfo = new System.Windows.Forms.Label();
            this.tabSpeicher = new System.Windows.Forms.TabPage();
            this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher = new System.Windows.Forms.Label();
            this.chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher = new System.Windows.Forms.CheckBox();
            this.lblWarnungBeiNichtGenuegenfSpeicher = new System.Windows.Forms.Label();
            this.chkWarnungBeiNichtGenuegenfSpeicher = new System.Windows.Forms.CheckBox();
            this.tabInventur.SuspendLayout();
            this.tabPaletteSuche.SuspendLayout();
            this.panelMengeAusEAN.SuspendLayout();
            this.tabSprache.SuspendLayout();
            this.tabPosition.SuspendLayout();
            this.tabArtikelSuche.SuspendLayout();
            this.tab.SuspendLayout();
            this.tabGrundlagen.SuspendLayout();
            this.tabChargenwareneinsatz.SuspendLayout();
            this.tabNetwork.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabAI.SuspendLayout();
            this.tabSpeicher.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkArtikelSucheBestellnummer
            // 
            this.chkArtikelSucheBestellnummer.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkArtikelSucheBestellnummer.Location = new System.Drawing.Point(11, 134);
            this.chkArtikelSucheBestellnummer.Name = "chkArtikelSucheBestellnummer";
            this.chkArtikelSucheBestellnummer.Size = new System.Drawing.Size(100, 22);
            this.chkArtikelSucheBestellnummer.TabIndex = 2;
            this.chkArtikelSucheBestellnummer.Text = "Bestellnummer";
            // 
            // chkArtikelSucheMatchcode
            // 
            this.chkArtikelSucheMatchcode.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkArtikelSucheMatchcode.Location = new System.Drawing.Point(11, 111);
            this.chkArtikelSucheMatchcode.Name = "chkArtikelSucheMatchcode";
            this.chkArtikelSucheMatchcode.Size = new System.Drawing.Size(100, 22);
            this.chkArtikelSucheMatchcode.TabIndex = 3;
            this.chkArtikelSucheMatchcode.Text = "Matchcode";
            this.chkArtikelSucheMatchcode.CheckStateChanged += new System.EventHandler(this.chkArtikelSucheMatchcode_Click);
            // 
            // lblInServerDB
            // 
            this.lblInServerDB.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblInServerDB.Location = new System.Drawing.Point(116, 40);
            this.lblInServerDB.Name = "lblInServerDB";
            this.lblInServerDB.Size = new System.Drawing.Size(100, 20);
            this.lblInServerDB.Text = "Server DB";
            // 
            // chkArtikelSucheArtikelnummer
            // 
            this.chkArtikelSucheArtikelnummer.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkArtikelSucheArtikelnummer.Location = new System.Drawing.Point(11, 88);
            this.chkArtikelSucheArtikelnummer.Name = "chkArtikelSucheArtikelnummer";
            this.chkArtikelSucheArtikelnummer.Size = new System.Drawing.Size(100, 22);
            this.chkArtikelSucheArtikelnummer.TabIndex = 4;
            this.chkArtikelSucheArtikelnummer.Text = "Artikelnummer";
            this.chkArtikelSucheArtikelnummer.CheckStateChanged += new System.EventHandler(this.chkArtikelSucheArtikelnummer_Click);
            // 
            // tabInventur
            // 
            this.tabInventur.BackColor = System.Drawing.Color.White;
            this.tabInventur.Controls.Add(this.txtInventurMaxProzentuelleAbweichung);
            this.tabInventur.Controls.Add(this.lblAbweichung2);
            this.tabInventur.Controls.Add(this.chkVEMengeAnzeigen);
            this.tabInventur.Controls.Add(this.lblMengeGegenPlatzID);
            this.tabInventur.Controls.Add(this.lblAbweichung);
            this.tabInventur.Controls.Add(this.txtMaxAbweichung);
            this.tabInventur.Controls.Add(this.txtMengeGegenPlatzID);
            this.tabInventur.Location = new System.Drawing.Point(0, 0);
            this.tabInventur.Name = "tabInventur";
            this.tabInventur.Size = new System.Drawing.Size(232, 231);
            this.tabInventur.Tag = "313";
            this.tabInventur.Text = "Inventur";
            // 
            // txtInventurMaxProzentuelleAbweichung
            // 
            this.txtInventurMaxProzentuelleAbweichung.Location = new System.Drawing.Point(7, 179);
            this.txtInventurMaxProzentuelleAbweichung.Name = "txtInventurMaxProzentuelleAbweichung";
            this.txtInventurMaxProzentuelleAbweichung.Size = new System.Drawing.Size(222, 21);
            this.txtInventurMaxProzentuelleAbweichung.TabIndex = 14;
            this.txtInventurMaxProzentuelleAbweichung.GotFocus += new System.EventHandler(this.txtInventurMaxProzentuelleAbweichung_GotFocus);
            this.txtInventurMaxProzentuelleAbweichung.Validating += new System.ComponentModel.CancelEventHandler(this.txtInventurMaxProzentuelleAbweichung_Validating);
            // 
            // lblAbweichung2
            // 
            this.lblAbweichung2.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblAbweichung2.Location = new System.Drawing.Point(7, 142);
            this.lblAbweichung2.Name = "lblAbweichung2";
            this.lblAbweichung2.Size = new System.Drawing.Size(222, 36);
            this.lblAbweichung2.Tag = "303";
            this.lblAbweichung2.Text = "Maximale prozentuelle Abweichung zum Buchbestand der VE.";
            // 
            // chkVEMengeAnzeigen
            // 
            this.chkVEMengeAnzeigen.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkVEMengeAnzeigen.Location = new System.Drawing.Point(7, 207);
            this.chkVEMengeAnzeigen.Name = "chkVEMengeAnzeigen";
            this.chkVEMengeAnzeigen.Size = new System.Drawing.Size(222, 21);
            this.chkVEMengeAnzeigen.TabIndex = 9;
            this.chkVEMengeAnzeigen.Tag = "304";
            this.chkVEMengeAnzeigen.Text = "VE-Menge Anzeigen";
            // 
            // lblMengeGegenPlatzID
            // 
            this.lblMengeGegenPlatzID.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblMengeGegenPlatzID.Location = new System.Drawing.Point(7, 4);
            this.lblMengeGegenPlatzID.Name = "lblMengeGegenPlatzID";
            this.lblMengeGegenPlatzID.Size = new System.Drawing.Size(222, 47);
            this.lblMengeGegenPlatzID.Tag = "301";
            this.lblMengeGegenPlatzID.Text = "Lagerplatz der mit der angegebenen Menge während der Inventur verglichen werden so" +
    "ll.";
            // 
            // lblAbweichung
            // 
            this.lblAbweichung.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblAbweichung.Location = new System.Drawing.Point(7, 79);
            this.lblAbweichung.Name = "lblAbweichung";
            this.lblAbweichung.Size = new System.Drawing.Size(222, 36);
            this.lblAbweichung.Tag = "302";
            this.lblAbweichung.Text = "Maximale Abweichung zum eingegebenen Lagerplatz.";
            // 
            // txtMaxAbweichung
            // 
            this.txtMaxAbweichung.Location = new System.Drawing.Point(7, 116);
            this.txtMaxAbweichung.Name = "txtMaxAbweichung";
            this.txtMaxAbweichung.Size = new System.Drawing.Size(222, 21);
            this.txtMaxAbweichung.TabIndex = 8;
            this.txtMaxAbweichung.GotFocus += new System.EventHandler(this.txtMaxAbweichung_GotFocus);
            this.txtMaxAbweichung.Validating += new System.ComponentModel.CancelEventHandler(this.txtMaxAbweichung_Validating);
            // 
            // txtMengeGegenPlatzID
            // 
            this.txtMengeGegenPlatzID.Location = new System.Drawing.Point(7, 52);
            this.txtMengeGegenPlatzID.Name = "txtMengeGegenPlatzID";
            this.txtMengeGegenPlatzID.Size = new System.Drawing.Size(222, 21);
            this.txtMengeGegenPlatzID.TabIndex = 7;
            this.txtMengeGegenPlatzID.GotFocus += new System.EventHandler(this.txtMengeGegenPlatzID_GotFocus);
            this.txtMengeGegenPlatzID.Validating += new System.ComponentModel.CancelEventHandler(this.txtMengeGegenPlatzID_Validating);
            // 
            // chkArtikelSucheEAN
            // 
            this.chkArtikelSucheEAN.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkArtikelSucheEAN.Location = new System.Drawing.Point(11, 65);
            this.chkArtikelSucheEAN.Name = "chkArtikelSucheEAN";
            this.chkArtikelSucheEAN.Size = new System.Drawing.Size(100, 22);
            this.chkArtikelSucheEAN.TabIndex = 5;
            this.chkArtikelSucheEAN.Text = "EANNummer";
            this.chkArtikelSucheEAN.CheckStateChanged += new System.EventHandler(this.chkArtikelSucheEAN_Click);
            // 
            // tabPaletteSuche
            // 
            this.tabPaletteSuche.BackColor = System.Drawing.Color.White;
            this.tabPaletteSuche.Controls.Add(this.chkPaletteSuchePalID);
            this.tabPaletteSuche.Controls.Add(this.chkPaletteSucheBenutzerdefinierteSuche);
            this.tabPaletteSuche.Controls.Add(this.chkPaletteSucheCharge);
            this.tabPaletteSuche.Controls.Add(this.lblPaletteSuche);
            this.tabPaletteSuche.Controls.Add(this.chkPaletteSucheArtikelnummer);
            this.tabPaletteSuche.Location = new System.Drawing.Point(0, 0);
            this.tabPaletteSuche.Name = "tabPaletteSuche";
            this.tabPaletteSuche.Size = new System.Drawing.Size(240, 233);
            this.tabPaletteSuche.Text = "VE-Suche";
            // 
            // chkPaletteSuchePalID
            // 
            this.chkPaletteSuchePalID.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkPaletteSuchePalID.Location = new System.Drawing.Point(11, 166);
            this.chkPaletteSuchePalID.Name = "chkPaletteSuchePalID";
            this.chkPaletteSuchePalID.Size = new System.Drawing.Size(217, 21);
            this.chkPaletteSuchePalID.TabIndex = 10;
            this.chkPaletteSuchePalID.Text = "PalID";
            // 
            // chkPaletteSucheBenutzerdefinierteSuche
            // 
            this.chkPaletteSucheBenutzerdefinierteSuche.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkPaletteSucheBenutzerdefinierteSuche.Location = new System.Drawing.Point(11, 144);
            this.chkPaletteSucheBenutzerdefinierteSuche.Name = "chkPaletteSucheBenutzerdefinierteSuche";
            this.chkPaletteSucheBenutzerdefinierteSuche.Size = new System.Drawing.Size(217, 21);
            this.chkPaletteSucheBenutzerdefinierteSuche.TabIndex = 8;
            this.chkPaletteSucheBenutzerdefinierteSuche.Text = "benutzerdefinierte Suche";
            // 
            // chkPaletteSucheCharge
            // 
            this.chkPaletteSucheCharge.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkPaletteSucheCharge.Location = new System.Drawing.Point(11, 122);
            this.chkPaletteSucheCharge.Name = "chkPaletteSucheCharge";
            this.chkPaletteSucheCharge.Size = new System.Drawing.Size(217, 21);
            this.chkPaletteSucheCharge.TabIndex = 6;
            this.chkPaletteSucheCharge.Text = "Charge";
            // 
            // lblPaletteSuche
            // 
            this.lblPaletteSuche.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblPaletteSuche.Location = new System.Drawing.Point(7, 4);
            this.lblPaletteSuche.Name = "lblPaletteSuche";
            this.lblPaletteSuche.Size = new System.Drawing.Size(216, 18);
            this.lblPaletteSuche.Text = "Palettesuche";
            this.lblPaletteSuche.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkPaletteSucheArtikelnummer
            // 
            this.chkPaletteSucheArtikelnummer.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkPaletteSucheArtikelnummer.Enabled = false;
            this.chkPaletteSucheArtikelnummer.Location = new System.Drawing.Point(11, 100);
            this.chkPaletteSucheArtikelnummer.Name = "chkPaletteSucheArtikelnummer";
            this.chkPaletteSucheArtikelnummer.Size = new System.Drawing.Size(217, 21);
            this.chkPaletteSucheArtikelnummer.TabIndex = 7;
            this.chkPaletteSucheArtikelnummer.Text = "Artikelnummer";
            // 
            // lblSuchbereich
            // 
            this.lblSuchbereich.Location = new System.Drawing.Point(28, 23);
            this.lblSuchbereich.Name = "lblSuchbereich";
            this.lblSuchbereich.Size = new System.Drawing.Size(176, 14);
            this.lblSuchbereich.Text = "Suchbereich ";
            this.lblSuchbereich.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblArtikelsuche
            // 
            this.lblArtikelsuche.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblArtikelsuche.Location = new System.Drawing.Point(7, 4);
            this.lblArtikelsuche.Name = "lblArtikelsuche";
            this.lblArtikelsuche.Size = new System.Drawing.Size(216, 18);
            this.lblArtikelsuche.Text = "Artikelsuche";
            this.lblArtikelsuche.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblInLokaleDB
            // 
            this.lblInLokaleDB.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblInLokaleDB.Location = new System.Drawing.Point(11, 40);
            this.lblInLokaleDB.Name = "lblInLokaleDB";
            this.lblInLokaleDB.Size = new System.Drawing.Size(100, 20);
            this.lblInLokaleDB.Text = "lokale DB";
            // 
            // lstSprache
            // 
            this.lstSprache.Location = new System.Drawing.Point(8, 121);
            this.lstSprache.Name = "lstSprache";
            this.lstSprache.Size = new System.Drawing.Size(216, 72);
            this.lstSprache.TabIndex = 0;
            this.lstSprache.SelectedIndexChanged += new System.EventHandler(this.lstSprache_SelectedIndexChanged);
            // 
            // chkInArtikelFeldEAN128Erlauben
            // 
            this.chkInArtikelFeldEAN128Erlauben.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkInArtikelFeldEAN128Erlauben.Location = new System.Drawing.Point(7, 125);
            this.chkInArtikelFeldEAN128Erlauben.Name = "chkInArtikelFeldEAN128Erlauben";
            this.chkInArtikelFeldEAN128Erlauben.Size = new System.Drawing.Size(222, 21);
            this.chkInArtikelFeldEAN128Erlauben.TabIndex = 1;
            this.chkInArtikelFeldEAN128Erlauben.Tag = "294";
            this.chkInArtikelFeldEAN128Erlauben.Text = "EAN 128 im Feld Artikel zulässig";
            this.chkInArtikelFeldEAN128Erlauben.CheckStateChanged += new System.EventHandler(this.chkInArtikelFeldEAN128Erlauben_CheckStateChanged);
            // 
            // lblSpracheInfo2
            // 
            this.lblSpracheInfo2.Location = new System.Drawing.Point(8, 81);
            this.lblSpracheInfo2.Name = "lblSpracheInfo2";
            this.lblSpracheInfo2.Size = new System.Drawing.Size(216, 32);
            this.lblSpracheInfo2.Text = "Wählen Sie die Sprachversion der Programme aus.";
            // 
            // lblSpracheInfo1
            // 
            this.lblSpracheInfo1.Location = new System.Drawing.Point(8, 26);
            this.lblSpracheInfo1.Name = "lblSpracheInfo1";
            this.lblSpracheInfo1.Size = new System.Drawing.Size(216, 52);
            this.lblSpracheInfo1.Text = "Mit dieser Einstellungen könen Menüs und Dialoge der Programme in der Landesspra" +
    "che angezeigt werden.";
            this.lblSpracheInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // panelMengeAusEAN
            // 
            this.panelMengeAusEAN.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panelMengeAusEAN.Controls.Add(this.rbtAI37);
            this.panelMengeAusEAN.Controls.Add(this.rbtAI30);
            this.panelMengeAusEAN.Location = new System.Drawing.Point(7, 29);
            this.panelMengeAusEAN.Name = "panelMengeAusEAN";
            this.panelMengeAusEAN.Size = new System.Drawing.Size(222, 73);
            this.panelMengeAusEAN.Visible = false;
            // 
            // rbtAI37
            // 
            this.rbtAI37.Location = new System.Drawing.Point(3, 41);
            this.rbtAI37.Name = "rbtAI37";
            this.rbtAI37.Size = new System.Drawing.Size(216, 20);
            this.rbtAI37.TabIndex = 1;
            this.rbtAI37.Tag = "292";
            this.rbtAI37.Text = "Menge Handelseinheit (AI 37)";
            // 
            // rbtAI30
            // 
            this.rbtAI30.Location = new System.Drawing.Point(3, 15);
            this.rbtAI30.Name = "rbtAI30";
            this.rbtAI30.Size = new System.Drawing.Size(216, 20);
            this.rbtAI30.TabIndex = 0;
            this.rbtAI30.Tag = "291";
            this.rbtAI30.Text = "Menge Verbrauchereinheit (AI 30)";
            // 
            // lblSprache
            // 
            this.lblSprache.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblSprache.Location = new System.Drawing.Point(7, 4);
            this.lblSprache.Name = "lblSprache";
            this.lblSprache.Size = new System.Drawing.Size(216, 18);
            this.lblSprache.Text = "Sprache";
            this.lblSprache.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tabSprache
            // 
            this.tabSprache.BackColor = System.Drawing.Color.White;
            this.tabSprache.Controls.Add(this.lstSprache);
            this.tabSprache.Controls.Add(this.lblSprache);
            this.tabSprache.Controls.Add(this.lblSpracheInfo2);
            this.tabSprache.Controls.Add(this.lblSpracheInfo1);
            this.tabSprache.Location = new System.Drawing.Point(0, 0);
            this.tabSprache.Name = "tabSprache";
            this.tabSprache.Size = new System.Drawing.Size(232, 231);
            this.tabSprache.Tag = "311";
            this.tabSprache.Text = "Sprache";
            // 
            // chkInMengeFeldEAN128Erlauben
            // 
            this.chkInMengeFeldEAN128Erlauben.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkInMengeFeldEAN128Erlauben.Location = new System.Drawing.Point(7, 7);
            this.chkInMengeFeldEAN128Erlauben.Name = "chkInMengeFeldEAN128Erlauben";
            this.chkInMengeFeldEAN128Erlauben.Size = new System.Drawing.Size(222, 21);
            this.chkInMengeFeldEAN128Erlauben.TabIndex = 0;
            this.chkInMengeFeldEAN128Erlauben.Tag = "290";
            this.chkInMengeFeldEAN128Erlauben.Text = "EAN 128 im Feld Menge zulässig";
            this.chkInMengeFeldEAN128Erlauben.CheckStateChanged += new System.EventHandler(this.chkInMengeFeldEAN128Erlauben_CheckStateChanged);
            // 
            // tabPosition
            // 
            this.tabPosition.BackColor = System.Drawing.Color.White;
            this.tabPosition.Controls.Add(this.chkInChargeFeldEAN128Erlauben);
            this.tabPosition.Controls.Add(this.chkInArtikelFeldSonderBarcodeErlauben);
            this.tabPosition.Controls.Add(this.chkAnzeigenBezeichnung2);
            this.tabPosition.Controls.Add(this.lbllagerAusBestandauskunftUbernemen);
            this.tabPosition.Controls.Add(this.chklagerAusBestandauskunftUbernemen);
            this.tabPosition.Controls.Add(this.chkInArtikelFeldEAN128Erlauben);
            this.tabPosition.Controls.Add(this.chkInMengeFeldEAN128Erlauben);
            this.tabPosition.Controls.Add(this.panelMengeAusEAN);
            this.tabPosition.Location = new System.Drawing.Point(0, 0);
            this.tabPosition.Name = "tabPosition";
            this.tabPosition.Size = new System.Drawing.Size(240, 233);
            this.tabPosition.Text = "Position";
            // 
            // chkInChargeFeldEAN128Erlauben
            // 
            this.chkInChargeFeldEAN128Erlauben.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkInChargeFeldEAN128Erlauben.Location = new System.Drawing.Point(7, 202);
            this.chkInChargeFeldEAN128Erlauben.Name = "chkInChargeFeldEAN128Erlauben";
            this.chkInChargeFeldEAN128Erlauben.Size = new System.Drawing.Size(222, 21);
            this.chkInChargeFeldEAN128Erlauben.TabIndex = 11;
            this.chkInChargeFeldEAN128Erlauben.Tag = "294";
            this.chkInChargeFeldEAN128Erlauben.Text = "EAN 128 im Feld Charge zulässig";
            // 
            // chkInArtikelFeldSonderBarcodeErlauben
            // 
            this.chkInArtikelFeldSonderBarcodeErlauben.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkInArtikelFeldSonderBarcodeErlauben.Location = new System.Drawing.Point(7, 103);
            this.chkInArtikelFeldSonderBarcodeErlauben.Name = "chkInArtikelFeldSonderBarcodeErlauben";
            this.chkInArtikelFeldSonderBarcodeErlauben.Size = new System.Drawing.Size(222, 21);
            this.chkInArtikelFeldSonderBarcodeErlauben.TabIndex = 8;
            this.chkInArtikelFeldSonderBarcodeErlauben.Tag = "293";
            this.chkInArtikelFeldSonderBarcodeErlauben.Text = "HIBC im Feld Artikel zulässig";
            this.chkInArtikelFeldSonderBarcodeErlauben.CheckStateChanged += new System.EventHandler(this.chkInArtikelFeldSonderBarcodeErlauben_CheckStateChanged);
            // 
            // chkAnzeigenBezeichnung2
            // 
            this.chkAnzeigenBezeichnung2.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkAnzeigenBezeichnung2.Location = new System.Drawing.Point(7, 180);
            this.chkAnzeigenBezeichnung2.Name = "chkAnzeigenBezeichnung2";
            this.chkAnzeigenBezeichnung2.Size = new System.Drawing.Size(222, 21);
            this.chkAnzeigenBezeichnung2.TabIndex = 5;
            this.chkAnzeigenBezeichnung2.Tag = "296";
            this.chkAnzeigenBezeichnung2.Text = "Bezeichnung 2  anzeigen";
            // 
            // lbllagerAusBestandauskunftUbernemen
            // 
            this.lbllagerAusBestandauskunftUbernemen.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lbllagerAusBestandauskunftUbernemen.Location = new System.Drawing.Point(35, 147);
            this.lbllagerAusBestandauskunftUbernemen.Name = "lbllagerAusBestandauskunftUbernemen";
            this.lbllagerAusBestandauskunftUbernemen.Size = new System.Drawing.Size(194, 32);
            this.lbllagerAusBestandauskunftUbernemen.Tag = "295";
            this.lbllagerAusBestandauskunftUbernemen.Text = "Lagerplatz aus Bestandsauskunft übernehmen";
            // 
            // chklagerAusBestandauskunftUbernemen
            // 
            this.chklagerAusBestandauskunftUbernemen.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chklagerAusBestandauskunftUbernemen.Location = new System.Drawing.Point(7, 147);
            this.chklagerAusBestandauskunftUbernemen.Name = "chklagerAusBestandauskunftUbernemen";
            this.chklagerAusBestandauskunftUbernemen.Size = new System.Drawing.Size(30, 25);
            this.chklagerAusBestandauskunftUbernemen.TabIndex = 3;
            this.chklagerAusBestandauskunftUbernemen.Text = " ";
            // 
            // chkArtikelSucheNichtVorhandeneArtikelZulaessig
            // 
            this.chkArtikelSucheNichtVorhandeneArtikelZulaessig.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkArtikelSucheNichtVorhandeneArtikelZulaessig.Location = new System.Drawing.Point(11, 180);
            this.chkArtikelSucheNichtVorhandeneArtikelZulaessig.Name = "chkArtikelSucheNichtVorhandeneArtikelZulaessig";
            this.chkArtikelSucheNichtVorhandeneArtikelZulaessig.Size = new System.Drawing.Size(217, 22);
            this.chkArtikelSucheNichtVorhandeneArtikelZulaessig.TabIndex = 8;
            this.chkArtikelSucheNichtVorhandeneArtikelZulaessig.Text = "Nicht Vorhandene Artikel zulässig";
            // 
            // tabArtikelSuche
            // 
            this.tabArtikelSuche.BackColor = System.Drawing.Color.White;
            this.tabArtikelSuche.Controls.Add(this.lblInLokaleDB);
            this.tabArtikelSuche.Controls.Add(this.lblInServerDB);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheInPublisherDbEANNummer);
            this.tabArtikelSuche.Controls.Add(this.chkchkArtikelSucheInPublisherDbBestellnummer);
            this.tabArtikelSuche.Controls.Add(this.chkchkArtikelSucheInPublisherDbArtikelnummer);
            this.tabArtikelSuche.Controls.Add(this.chkchkArtikelSucheInPublisherDbMatchcode);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheNveNummer);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheCharge);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheNichtVorhandeneArtikelZulaessig);
            this.tabArtikelSuche.Controls.Add(this.lblArtikelsuche);
            this.tabArtikelSuche.Controls.Add(this.lblSuchbereich);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheEAN);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheBestellnummer);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheArtikelnummer);
            this.tabArtikelSuche.Controls.Add(this.chkArtikelSucheMatchcode);
            this.tabArtikelSuche.Location = new System.Drawing.Point(0, 0);
            this.tabArtikelSuche.Name = "tabArtikelSuche";
            this.tabArtikelSuche.Size = new System.Drawing.Size(232, 231);
            this.tabArtikelSuche.Text = "Artikelsuche";
            // 
            // chkArtikelSucheInPublisherDbEANNummer
            // 
            this.chkArtikelSucheInPublisherDbEANNummer.BackColor = System.Drawing.Color.LightGreen;
            this.chkArtikelSucheInPublisherDbEANNummer.Location = new System.Drawing.Point(116, 65);
            this.chkArtikelSucheInPublisherDbEANNummer.Name = "chkArtikelSucheInPublisherDbEANNummer";
            this.chkArtikelSucheInPublisherDbEANNummer.Size = new System.Drawing.Size(100, 22);
            this.chkArtikelSucheInPublisherDbEANNummer.TabIndex = 26;
            this.chkArtikelSucheInPublisherDbEANNummer.Text = "EANNummer";
            // 
            // chkchkArtikelSucheInPublisherDbBestellnummer
            // 
            this.chkchkArtikelSucheInPublisherDbBestellnummer.BackColor = System.Drawing.Color.LightGreen;
            this.chkchkArtikelSucheInPublisherDbBestellnummer.Location = new System.Drawing.Point(116, 134);
            this.chkchkArtikelSucheInPublisherDbBestellnummer.Name = "chkchkArtikelSucheInPublisherDbBestellnummer";
            this.chkchkArtikelSucheInPublisherDbBestellnummer.Size = new System.Drawing.Size(100, 22);
            this.chkchkArtikelSucheInPublisherDbBestellnummer.TabIndex = 23;
            this.chkchkArtikelSucheInPublisherDbBestellnummer.Text = "Bestellnummer";
            this.chkchkArtikelSucheInPublisherDbBestellnummer.Visible = false;
            // 
            // chkchkArtikelSucheInPublisherDbArtikelnummer
            // 
            this.chkchkArtikelSucheInPublisherDbArtikelnummer.BackColor = System.Drawing.Color.LightGreen;
            this.chkchkArtikelSucheInPublisherDbArtikelnummer.Location = new System.Drawing.Point(116, 88);
            this.chkchkArtikelSucheInPublisherDbArtikelnummer.Name = "chkchkArtikelSucheInPublisherDbArtikelnummer";
            this.chkchkArtikelSucheInPublisherDbArtikelnummer.Size = new System.Drawing.Size(100, 22);
            this.chkchkArtikelSucheInPublisherDbArtikelnummer.TabIndex = 25;
            this.chkchkArtikelSucheInPublisherDbArtikelnummer.Text = "Artikelnummer";
            // 
            // chkchkArtikelSucheInPublisherDbMatchcode
            // 
            this.chkchkArtikelSucheInPublisherDbMatchcode.BackColor = System.Drawing.Color.LightGreen;
            this.chkchkArtikelSucheInPublisherDbMatchcode.Location = new System.Drawing.Point(116, 111);
            this.chkchkArtikelSucheInPublisherDbMatchcode.Name = "chkchkArtikelSucheInPublisherDbMatchcode";
            this.chkchkArtikelSucheInPublisherDbMatchcode.Size = new System.Drawing.Size(100, 22);
            this.chkchkArtikelSucheInPublisherDbMatchcode.TabIndex = 24;
            this.chkchkArtikelSucheInPublisherDbMatchcode.Text = "Matchcode";
            // 
            // chkArtikelSucheNveNummer
            // 
            this.chkArtikelSucheNveNummer.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkArtikelSucheNveNummer.Location = new System.Drawing.Point(11, 203);
            this.chkArtikelSucheNveNummer.Name = "chkArtikelSucheNveNummer";
            this.chkArtikelSucheNveNummer.Size = new System.Drawing.Size(217, 22);
            this.chkArtikelSucheNveNummer.TabIndex = 18;
            this.chkArtikelSucheNveNummer.Text = "VE Nummer";
            // 
            // chkArtikelSucheCharge
            // 
            this.chkArtikelSucheCharge.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkArtikelSucheCharge.Location = new System.Drawing.Point(11, 157);
            this.chkArtikelSucheCharge.Name = "chkArtikelSucheCharge";
            this.chkArtikelSucheCharge.Size = new System.Drawing.Size(100, 22);
            this.chkArtikelSucheCharge.TabIndex = 13;
            this.chkArtikelSucheCharge.Text = "Charge";
            // 
            // tab
            // 
            this.tab.Controls.Add(this.tabGrundlagen);
            this.tab.Controls.Add(this.tabArtikelSuche);
            this.tab.Controls.Add(this.tabPaletteSuche);
            this.tab.Controls.Add(this.tabPosition);
            this.tab.Controls.Add(this.tabInventur);
            this.tab.Controls.Add(this.tabChargenwareneinsatz);
            this.tab.Controls.Add(this.tabSprache);
            this.tab.Controls.Add(this.tabNetwork);
            this.tab.Controls.Add(this.tabPage1);
            this.tab.Controls.Add(this.tabAI);
            this.tab.Controls.Add(this.tabSpeicher);
            this.tab.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular);
            this.tab.Location = new System.Drawing.Point(0, 0);
            this.tab.Name = "tab";
            this.tab.SelectedIndex = 0;
            this.tab.Size = new System.Drawing.Size(240, 258);
            this.tab.TabIndex = 1;
            // 
            // tabGrundlagen
            // 
            this.tabGrundlagen.BackColor = System.Drawing.Color.White;
            this.tabGrundlagen.Controls.Add(this.label1);
            this.tabGrundlagen.Controls.Add(this.chkDatenaktualisierungNachAnmeldung);
            this.tabGrundlagen.Controls.Add(this.lblIP);
            this.tabGrundlagen.Controls.Add(this.lblHostIP);
            this.tabGrundlagen.Controls.Add(this.lblBelegJahr);
            this.tabGrundlagen.Controls.Add(this.cboBelegJahr);
            this.tabGrundlagen.Controls.Add(this.chkOnline);
            this.tabGrundlagen.Controls.Add(this.btnSpeichernUndSchliessen);
            this.tabGrundlagen.Controls.Add(this.lblPasswort);
            this.tabGrundlagen.Controls.Add(this.txtPasswort2);
            this.tabGrundlagen.Controls.Add(this.txtPasswort);
            this.tabGrundlagen.Controls.Add(this.lblPasswort2);
            this.tabGrundlagen.Controls.Add(this.chkMitPaletten);
            this.tabGrundlagen.Location = new System.Drawing.Point(0, 0);
            this.tabGrundlagen.Name = "tabGrundlagen";
            this.tabGrundlagen.Size = new System.Drawing.Size(240, 233);
            this.tabGrundlagen.Text = "Grundlagen";
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label1.Location = new System.Drawing.Point(26, 76);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(203, 44);
            this.label1.Text = "Datenaktualisierung nach Anmeldung";
            // 
            // chkDatenaktualisierungNachAnmeldung
            // 
            this.chkDatenaktualisierungNachAnmeldung.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkDatenaktualisierungNachAnmeldung.Checked = true;
            this.chkDatenaktualisierungNachAnmeldung.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkDatenaktualisierungNachAnmeldung.Location = new System.Drawing.Point(3, 76);
            this.chkDatenaktualisierungNachAnmeldung.Name = "chkDatenaktualisierungNachAnmeldung";
            this.chkDatenaktualisierungNachAnmeldung.Size = new System.Drawing.Size(33, 22);
            this.chkDatenaktualisierungNachAnmeldung.TabIndex = 23;
            // 
            // lblIP
            // 
            this.lblIP.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblIP.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Regular);
            this.lblIP.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblIP.Location = new System.Drawing.Point(3, 30);
            this.lblIP.Name = "lblIP";
            this.lblIP.Size = new System.Drawing.Size(82, 22);
            this.lblIP.Text = "IP";
            this.lblIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblHostIP
            // 
            this.lblHostIP.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblHostIP.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Regular);
            this.lblHostIP.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblHostIP.Location = new System.Drawing.Point(86, 30);
            this.lblHostIP.Name = "lblHostIP";
            this.lblHostIP.Size = new System.Drawing.Size(143, 22);
            this.lblHostIP.Text = "IP";
            this.lblHostIP.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblBelegJahr
            // 
            this.lblBelegJahr.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblBelegJahr.Location = new System.Drawing.Point(3, 7);
            this.lblBelegJahr.Name = "lblBelegJahr";
            this.lblBelegJahr.Size = new System.Drawing.Size(82, 22);
            this.lblBelegJahr.Tag = "179";
            this.lblBelegJahr.Text = "Geschäftsjahr";
            // 
            // cboBelegJahr
            // 
            this.cboBelegJahr.Location = new System.Drawing.Point(86, 7);
            this.cboBelegJahr.Name = "cboBelegJahr";
            this.cboBelegJahr.Size = new System.Drawing.Size(143, 22);
            this.cboBelegJahr.TabIndex = 20;
            // 
            // chkOnline
            // 
            this.chkOnline.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkOnline.Checked = true;
            this.chkOnline.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkOnline.Location = new System.Drawing.Point(3, 53);
            this.chkOnline.Name = "chkOnline";
            this.chkOnline.Size = new System.Drawing.Size(226, 22);
            this.chkOnline.TabIndex = 8;
            this.chkOnline.Tag = "Datenbank automatisch aktualisieren";
            this.chkOnline.Text = "Online";
            this.chkOnline.Click += new System.EventHandler(this.chkDBAutoRepl_Click);
            // 
            // btnSpeichernUndSchliessen
            // 
            this.btnSpeichernUndSchliessen.BackColor = System.Drawing.Color.LightGray;
            this.btnSpeichernUndSchliessen.Location = new System.Drawing.Point(7, 196);
            this.btnSpeichernUndSchliessen.Name = "btnSpeichernUndSchliessen";
            this.btnSpeichernUndSchliessen.Size = new System.Drawing.Size(222, 30);
            this.btnSpeichernUndSchliessen.TabIndex = 16;
            this.btnSpeichernUndSchliessen.Tag = "289";
            this.btnSpeichernUndSchliessen.Text = "Speichern und Schließen";
            this.btnSpeichernUndSchliessen.Click += new System.EventHandler(this.btnSpeichernUndSchliessen_Click);
            // 
            // lblPasswort
            // 
            this.lblPasswort.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblPasswort.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblPasswort.Location = new System.Drawing.Point(3, 144);
            this.lblPasswort.Name = "lblPasswort";
            this.lblPasswort.Size = new System.Drawing.Size(142, 21);
            this.lblPasswort.Text = "Kennwort  ";
            this.lblPasswort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPasswort2
            // 
            this.txtPasswort2.Location = new System.Drawing.Point(146, 166);
            this.txtPasswort2.Name = "txtPasswort2";
            this.txtPasswort2.PasswordChar = '*';
            this.txtPasswort2.Size = new System.Drawing.Size(83, 21);
            this.txtPasswort2.TabIndex = 14;
            // 
            // txtPasswort
            // 
            this.txtPasswort.Location = new System.Drawing.Point(146, 144);
            this.txtPasswort.Name = "txtPasswort";
            this.txtPasswort.PasswordChar = '*';
            this.txtPasswort.Size = new System.Drawing.Size(83, 21);
            this.txtPasswort.TabIndex = 11;
            // 
            // lblPasswort2
            // 
            this.lblPasswort2.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblPasswort2.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblPasswort2.Location = new System.Drawing.Point(3, 166);
            this.lblPasswort2.Name = "lblPasswort2";
            this.lblPasswort2.Size = new System.Drawing.Size(142, 21);
            this.lblPasswort2.Text = "Kennwort Bestätigen";
            this.lblPasswort2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkMitPaletten
            // 
            this.chkMitPaletten.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkMitPaletten.Checked = true;
            this.chkMitPaletten.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkMitPaletten.Location = new System.Drawing.Point(3, 121);
            this.chkMitPaletten.Name = "chkMitPaletten";
            this.chkMitPaletten.Size = new System.Drawing.Size(226, 22);
            this.chkMitPaletten.TabIndex = 9;
            this.chkMitPaletten.Text = "Palettennummer zulässig";
            // 
            // tabChargenwareneinsatz
            // 
            this.tabChargenwareneinsatz.BackColor = System.Drawing.Color.White;
            this.tabChargenwareneinsatz.Controls.Add(this.chkChargeWareneinsatzVerwendungNeuesteCharge);
            this.tabChargenwareneinsatz.Location = new System.Drawing.Point(0, 0);
            this.tabChargenwareneinsatz.Name = "tabChargenwareneinsatz";
            this.tabChargenwareneinsatz.Size = new System.Drawing.Size(232, 231);
            this.tabChargenwareneinsatz.Tag = "312";
            this.tabChargenwareneinsatz.Text = "Chargenwareneinsatz";
            // 
            // chkChargeWareneinsatzVerwendungNeuesteCharge
            // 
            this.chkChargeWareneinsatzVerwendungNeuesteCharge.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkChargeWareneinsatzVerwendungNeuesteCharge.Location = new System.Drawing.Point(7, 7);
            this.chkChargeWareneinsatzVerwendungNeuesteCharge.Name = "chkChargeWareneinsatzVerwendungNeuesteCharge";
            this.chkChargeWareneinsatzVerwendungNeuesteCharge.Size = new System.Drawing.Size(222, 26);
            this.chkChargeWareneinsatzVerwendungNeuesteCharge.TabIndex = 1;
            this.chkChargeWareneinsatzVerwendungNeuesteCharge.Tag = "305";
            this.chkChargeWareneinsatzVerwendungNeuesteCharge.Text = "Verwendung neueste Charge";
            // 
            // tabNetwork
            // 
            this.tabNetwork.BackColor = System.Drawing.Color.White;
            this.tabNetwork.Controls.Add(this.btnNetworkConnectionTest);
            this.tabNetwork.Controls.Add(this.txtAtomaticNetworkConnectionName);
            this.tabNetwork.Controls.Add(this.lblAutomaticNetworkConnection);
            this.tabNetwork.Controls.Add(this.lblGprsSettings);
            this.tabNetwork.Controls.Add(this.chkAutomaticNetworkConnection);
            this.tabNetwork.Location = new System.Drawing.Point(0, 0);
            this.tabNetwork.Name = "tabNetwork";
            this.tabNetwork.Size = new System.Drawing.Size(232, 231);
            this.tabNetwork.Text = "Network";
            // 
            // btnNetworkConnectionTest
            // 
            this.btnNetworkConnectionTest.Enabled = false;
            this.btnNetworkConnectionTest.Location = new System.Drawing.Point(7, 196);
            this.btnNetworkConnectionTest.Name = "btnNetworkConnectionTest";
            this.btnNetworkConnectionTest.Size = new System.Drawing.Size(222, 30);
            this.btnNetworkConnectionTest.TabIndex = 6;
            this.btnNetworkConnectionTest.Text = "Network connection test";
            this.btnNetworkConnectionTest.Click += new System.EventHandler(this.btnNetworkConnectionTest_Click);
            // 
            // txtAtomaticNetworkConnectionName
            // 
            this.txtAtomaticNetworkConnectionName.Enabled = false;
            this.txtAtomaticNetworkConnectionName.Location = new System.Drawing.Point(36, 119);
            this.txtAtomaticNetworkConnectionName.Name = "txtAtomaticNetworkConnectionName";
            this.txtAtomaticNetworkConnectionName.Size = new System.Drawing.Size(193, 21);
            this.txtAtomaticNetworkConnectionName.TabIndex = 5;
            // 
            // lblAutomaticNetworkConnection
            // 
            this.lblAutomaticNetworkConnection.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblAutomaticNetworkConnection.Location = new System.Drawing.Point(36, 69);
            this.lblAutomaticNetworkConnection.Name = "lblAutomaticNetworkConnection";
            this.lblAutomaticNetworkConnection.Size = new System.Drawing.Size(193, 49);
            this.lblAutomaticNetworkConnection.Tag = "306";
            this.lblAutomaticNetworkConnection.Text = "Geben Sie eine Netzwerkverbindung für die automatische Wahl  ein";
            // 
            // lblGprsSettings
            // 
            this.lblGprsSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblGprsSettings.Location = new System.Drawing.Point(7, 4);
            this.lblGprsSettings.Name = "lblGprsSettings";
            this.lblGprsSettings.Size = new System.Drawing.Size(216, 18);
            this.lblGprsSettings.Text = "Network connection settings";
            this.lblGprsSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // chkAutomaticNetworkConnection
            // 
            this.chkAutomaticNetworkConnection.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkAutomaticNetworkConnection.Location = new System.Drawing.Point(7, 38);
            this.chkAutomaticNetworkConnection.Name = "chkAutomaticNetworkConnection";
            this.chkAutomaticNetworkConnection.Size = new System.Drawing.Size(222, 26);
            this.chkAutomaticNetworkConnection.TabIndex = 0;
            this.chkAutomaticNetworkConnection.Text = "Automatic network connection";
            this.chkAutomaticNetworkConnection.CheckStateChanged += new System.EventHandler(this.chkAutomaticNetworkConnection_CheckStateChanged);
            // 
            // tabPage1
            // 
            this.tabPage1.BackColor = System.Drawing.Color.White;
            this.tabPage1.Controls.Add(this.chkRFID);
            this.tabPage1.Location = new System.Drawing.Point(0, 0);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Size = new System.Drawing.Size(232, 231);
            this.tabPage1.Text = "RFID";
            // 
            // chkRFID
            // 
            this.chkRFID.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkRFID.Location = new System.Drawing.Point(7, 13);
            this.chkRFID.Name = "chkRFID";
            this.chkRFID.Size = new System.Drawing.Size(222, 26);
            this.chkRFID.TabIndex = 2;
            this.chkRFID.Tag = "307";
            this.chkRFID.Text = "RFID aktivieren";
            // 
            // tabAI
            // 
            this.tabAI.BackColor = System.Drawing.Color.White;
            this.tabAI.Controls.Add(this.lstwAISChema);
            this.tabAI.Controls.Add(this.lblAISchemaInfo);
            this.tabAI.Location = new System.Drawing.Point(0, 0);
            this.tabAI.Name = "tabAI";
            this.tabAI.Size = new System.Drawing.Size(232, 231);
            this.tabAI.Text = "AI";
            // 
            // lstwAISChema
            // 
            this.lstwAISChema.Location = new System.Drawing.Point(7, 58);
            this.lstwAISChema.Name = "lstwAISChema";
            this.lstwAISChema.Size = new System.Drawing.Size(222, 134);
            this.lstwAISChema.TabIndex = 3;
            // 
            // lblAISchemaInfo
            // 
            this.lblAISchemaInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblAISchemaInfo.Font = new System.Drawing.Font("Tahoma", 14F, System.Drawing.FontStyle.Regular);
            this.lblAISchemaInfo.Location = new System.Drawing.Point(7, 29);
            this.lblAISchemaInfo.Name = "lblAISchemaInfo";
            this.lblAISchemaInfo.Size = new System.Drawing.Size(222, 26);
            this.lblAISchemaInfo.Text = "AI Schema";
            this.lblAISchemaInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tabSpeicher
            // 
            this.tabSpeicher.BackColor = System.Drawing.Color.White;
            this.tabSpeicher.Controls.Add(this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher);
            this.tabSpeicher.Controls.Add(this.chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher);
            this.tabSpeicher.Controls.Add(this.lblWarnungBeiNichtGenuegenfSpeicher);
            this.tabSpeicher.Controls.Add(this.chkWarnungBeiNichtGenuegenfSpeicher);
            this.tabSpeicher.Location = new System.Drawing.Point(0, 0);
            this.tabSpeicher.Name = "tabSpeicher";
            this.tabSpeicher.Size = new System.Drawing.Size(232, 231);
            this.tabSpeicher.Tag = "310";
            this.tabSpeicher.Text = "Speicher";
            // 
            // lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher
            // 
            this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Location = new System.Drawing.Point(37, 82);
            this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Name = "lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher";
            this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Size = new System.Drawing.Size(190, 49);
            this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Tag = "309";
            this.lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Text = "Automatisches Belegspeichern bei Prozessgröße >= 30 MB";
            // 
            // chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher
            // 
            this.chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Location = new System.Drawing.Point(7, 82);
            this.chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Name = "chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher";
            this.chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Size = new System.Drawing.Size(30, 23);
            this.chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.TabIndex = 7;
            // 
            // lblWarnungBeiNichtGenuegenfSpeicher
            // 
            this.lblWarnungBeiNichtGenuegenfSpeicher.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblWarnungBeiNichtGenuegenfSpeicher.Location = new System.Drawing.Point(37, 13);
            this.lblWarnungBeiNichtGenuegenfSpeicher.Name = "lblWarnungBeiNichtGenuegenfSpeicher";
            this.lblWarnungBeiNichtGenuegenfSpeicher.Size = new System.Drawing.Size(190, 49);
            this.lblWarnungBeiNichtGenuegenfSpeicher.Tag = "308";
            this.lblWarnungBeiNichtGenuegenfSpeicher.Text = "Warnung bei nicht genügend Speicher anzeigen";
            // 
            // chkWarnungBeiNichtGenuegenfSpeicher
            // 
            this.chkWarnungBeiNichtGenuegenfSpeicher.BackColor = System.Drawing.Color.LightSteelBlue;
            this.chkWarnungBeiNichtGenuegenfSpeicher.Location = new System.Drawing.Point(7, 13);
            this.chkWarnungBeiNichtGenuegenfSpeicher.Name = "chkWarnungBeiNichtGenuegenfSpeicher";
            this.chkWarnungBeiNichtGenuegenfSpeicher.Size = new System.Drawing.Size(30, 23);
            this.chkWarnungBeiNichtGenuegenfSpeicher.TabIndex = 3;
            // 
            // frmEnstellungen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Controls.Add(this.tab);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MinimizeBox = false;
            this.Name = "frmEnstellungen";
            this.Text = "Enstellungen";
            this.Deactivate += new System.EventHandler(this.frmEnstellungen_Deactivate);
            this.Activated += new System.EventHandler(this.frmEnstellungen_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmEnstellungen_Closing);
            this.Resize += new System.EventHandler(this.frmEnstellungen_Resize);
            this.tabInventur.ResumeLayout(false);
            this.tabPaletteSuche.ResumeLayout(false);
            this.panelMengeAusEAN.ResumeLayout(false);
            this.tabSprache.ResumeLayout(false);
            this.tabPosition.ResumeLayout(false);
            this.tabArtikelSuche.ResumeLayout(false);
            this.tab.ResumeLayout(false);
            this.tabGrundlagen.ResumeLayout(false);
            this.tabChargenwareneinsatz.ResumeLayout(false);
            this.tabNetwork.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabAI.ResumeLayout(false);
            this.tabSpeicher.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        #region Constructor

        /// <summary>
        /// Builds the form and loads it; the order of steps matters because several of them depend
        /// on fields or controls set up by earlier ones.
        /// </summary>
        public frmEnstellungen(Konfigurator konfigurator, DBManager dbManager)
        {
            // Controls must exist before anything below assigns their Text, Checked or Items.
            InitializeComponent();

            // Must be set before CaptionsInit, which reads the current program language from it.
            _konfigurator = konfigurator;

            // Not forced, so the German designer texts are kept when the language is Deutsch; any
            // other language replaces them from the string table.
            CaptionsInit(false);

            this.Location = Konfigurator.FormLocation;

            // Assigned before loadListMitAI, which returns early with the AI controls disabled
            // when this is null.
            _dbManager = dbManager;

            // Einstellungen
            loadEinstellungen();

            // Setting SelectedIndex inside this method raises lstSprache_SelectedIndexChanged,
            // which reapplies the language and runs CaptionsInit(true), so the captions are
            // refreshed even when the language is German.
            loadListBoxMitSprache();

            // Called directly so the AI 30/37 panel matches the checkbox even when loading the
            // setting did not change the check state and therefore raised no event.
            chkInMengeFeldEAN128Erlauben_CheckStateChanged(null, null);

            //Datum
            LoadBelegJahr();
            // Runs after LoadBelegJahr so that a stored year can override the default selection of
            // the current year; a stored year of 0 or one outside the listed range keeps the
            // current year selected.
            MarkBelegJahr();

            // Fills the AI schema list and preselects the stored schema; setAISChema later reads
            // the selection back.
            loadListMitAI();

            // Shows the device's host address next to the IP label on the basics tab.
            lblHostIP.Text = Konfigurator.HostIP();

            // resize
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            // The height is the shared form height plus 24 pixels.
            this.Size = new Size(Konfigurator.FormSize.Width, (Konfigurator.FormSize.Height + 24));

            this.WindowState = Konfigurator.WindowState;

        }

        #endregion

        #region Private Methoden

        /// <summary>
        /// Copies every stored setting into its control, with no validation. Some assignments raise
        /// change events, and the order of those assignments decides the result when two of the
        /// events interact.
        /// </summary>
        private void loadEinstellungen()
        {
            // Grundlagen

            // Palettenmode
            chkMitPaletten.Checked = _konfigurator.Settings.PalettenMode;

            // Online
            chkOnline.Checked = _konfigurator.Settings.Online;

            chkDatenaktualisierungNachAnmeldung.Checked = _konfigurator.Settings.DatenaktualisierungNachAnmeldung;

            // Passwort
            txtPasswort.Text = _konfigurator.Settings.PasswortZuEinstellungen;
            // Both password boxes get the stored value, so speichernUndSchliessen sees matching
            // entries unless the user edits one of them.
            txtPasswort2.Text = _konfigurator.Settings.PasswortZuEinstellungen;

            // Artikelsuche
            // lokale DB
            chkArtikelSucheEAN.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer;
            chkArtikelSucheArtikelnummer.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer;
            chkArtikelSucheMatchcode.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode;
            chkArtikelSucheBestellnummer.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer;
            chkArtikelSucheCharge.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge;
            chkArtikelSucheNveNummer.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer;

            // Publisher DB
            chkArtikelSucheInPublisherDbEANNummer.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer;
            chkchkArtikelSucheInPublisherDbArtikelnummer.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer;
            chkchkArtikelSucheInPublisherDbMatchcode.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode;
            chkchkArtikelSucheInPublisherDbBestellnummer.Checked = _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer;

            chkArtikelSucheNichtVorhandeneArtikelZulaessig.Checked = _konfigurator.ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig;

            // Palettensuche
            chkPaletteSucheCharge.Checked = _konfigurator.PaletteSucheEinstellungen.PaletteSucheByCharge;
            chkPaletteSucheArtikelnummer.Checked = _konfigurator.PaletteSucheEinstellungen.PaletteSucheByArtikelnummer;
            chkPaletteSucheBenutzerdefinierteSuche.Checked = _konfigurator.PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche;
            chkPaletteSuchePalID.Checked = _konfigurator.PaletteSucheEinstellungen.PaletteSucheByPalID;

            // EAN 128 Eingabe
            chkInMengeFeldEAN128Erlauben.Checked = _konfigurator.Settings.InMengeFeldEAN128Erlauben;
            // Setting this before chkInArtikelFeldEAN128Erlauben matters: if both stored flags are
            // true, assigning the EAN 128 box below raises its handler, which unchecks this box,
            // so only EAN 128 remains allowed.
            chkInArtikelFeldSonderBarcodeErlauben.Checked = _konfigurator.Settings.InArtikelFeldSonderBarcodeErlauben;
            rbtAI30.Checked = _konfigurator.Settings.InMengeFeldAI30Erlauben;
            rbtAI37.Checked = _konfigurator.Settings.InMengeFeldAI37Erlauben;

            // Anzeigen Bezeichnung 2
            chkAnzeigenBezeichnung2.Checked = _konfigurator.Settings.AnzeigenBezeichnung2;

            // Setting this to true while the HIBC box is already checked clears the HIBC box
            // through chkInArtikelFeldEAN128Erlauben_CheckStateChanged.
            chkInArtikelFeldEAN128Erlauben.Checked = _konfigurator.Settings.InArtikelFeldEAN128Erlauben;

            chkInChargeFeldEAN128Erlauben.Checked = _konfigurator.Settings.InChargeFeldEAN128Erlauben;

            // Inventur Abweichung
            txtMengeGegenPlatzID.Text = _konfigurator.Settings.MengeGegenPlatzID.ToString();
            txtMaxAbweichung.Text = _konfigurator.Settings.MaxAbweichung.ToString();
            txtInventurMaxProzentuelleAbweichung.Text = _konfigurator.Settings.InventurMengeMaxProzentuelleAbweichung.ToString();

            // Network Connection
            chkAutomaticNetworkConnection.Checked = _konfigurator.NetworkConnection.AutoNetworkConnection;
            txtAtomaticNetworkConnectionName.Text = _konfigurator.NetworkConnection.NetworkName;
            // Assigning Checked above already raises
            // chkAutomaticNetworkConnection_CheckStateChanged, which enables the same two
            // controls; this block sets them explicitly again.
            if (_konfigurator.NetworkConnection.AutoNetworkConnection)
            {
                txtAtomaticNetworkConnectionName.Enabled = true;
                txtAtomaticNetworkConnectionName.Text = _konfigurator.NetworkConnection.NetworkName;
                btnNetworkConnectionTest.Enabled = true;
            }

            // Lagerplatz aus Bestandsauskunft übernhemen
            chklagerAusBestandauskunftUbernemen.Checked = _konfigurator.Settings.LagerAusBestandauskunftUbernemen;
            // The inventory display flag is loaded here, next to the stock-location option,
            // although its checkbox sits on the inventory tab.
            chkVEMengeAnzeigen.Checked = _konfigurator.Settings.InventurVEMengeAnzeigen;

            // Verwendung neueste Charge
            chkChargeWareneinsatzVerwendungNeuesteCharge.Checked = _konfigurator.Chargenwareneinsatz.VerwendungNeuesteCharge;

            // RFID
            chkRFID.Checked = _konfigurator.RFID.Aktivieren;

            // RAM
            chkWarnungBeiNichtGenuegenfSpeicher.Checked = _konfigurator.Settings.WarnungBeiNichtGenuegendSpeicher;

            // RAM
            chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Checked = _konfigurator.Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher;

        }

        /// <summary>
        /// Writes each control back into the Konfigurator in a fixed order. A parse failure throws
        /// part-way through, so every setting assigned before the failing line is already stored.
        /// For example, if txtMaxAbweichung holds "abc", PalettenMode through MengeGegenPlatzID are
        /// already written when Int32.Parse throws, and speichernUndSchliessen catches the
        /// exception. The BelegJahr line parses the combo text as Int16 and can throw the same way.
        /// </summary>
        private void setEinstellungen()
        {
            // Palettenmode
            _konfigurator.Settings.PalettenMode = chkMitPaletten.Checked;

            // Online
            _konfigurator.Settings.Online = chkOnline.Checked;

            _konfigurator.Settings.DatenaktualisierungNachAnmeldung = chkDatenaktualisierungNachAnmeldung.Checked;
            
            // Belegjahr
            _konfigurator.Settings.BelegJahr = Int16.Parse(cboBelegJahr.Text);

            // Artikelsuche
            // lokale DB
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer = chkArtikelSucheEAN.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer = chkArtikelSucheArtikelnummer.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode = chkArtikelSucheMatchcode.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer = chkArtikelSucheBestellnummer.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge = chkArtikelSucheCharge.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer = chkArtikelSucheNveNummer.Checked;

            // Publisher DB
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer = chkArtikelSucheInPublisherDbEANNummer.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer = chkchkArtikelSucheInPublisherDbArtikelnummer.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode = chkchkArtikelSucheInPublisherDbMatchcode.Checked;
            _konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer = chkchkArtikelSucheInPublisherDbBestellnummer.Checked;

            _konfigurator.ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig = chkArtikelSucheNichtVorhandeneArtikelZulaessig.Checked;

            // Palettensuche
            _konfigurator.PaletteSucheEinstellungen.PaletteSucheByCharge = chkPaletteSucheCharge.Checked;
            _konfigurator.PaletteSucheEinstellungen.PaletteSucheByArtikelnummer = chkPaletteSucheArtikelnummer.Checked;
            _konfigurator.PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche = chkPaletteSucheBenutzerdefinierteSuche.Checked;
            _konfigurator.PaletteSucheEinstellungen.PaletteSucheByPalID = chkPaletteSuchePalID.Checked;

            // EAN 128 Eingabe
            _konfigurator.Settings.InMengeFeldEAN128Erlauben = chkInMengeFeldEAN128Erlauben.Checked;
            _konfigurator.Settings.InArtikelFeldSonderBarcodeErlauben = chkInArtikelFeldSonderBarcodeErlauben.Checked;
            _konfigurator.Settings.InMengeFeldAI30Erlauben = rbtAI30.Checked;
            _konfigurator.Settings.InMengeFeldAI37Erlauben = rbtAI37.Checked;

            _konfigurator.Settings.InArtikelFeldEAN128Erlauben = chkInArtikelFeldEAN128Erlauben.Checked;

            _konfigurator.Settings.InChargeFeldEAN128Erlauben = chkInChargeFeldEAN128Erlauben.Checked;

            // Anzeigen Bezeichnung 2
            _konfigurator.Settings.AnzeigenBezeichnung2 = chkAnzeigenBezeichnung2.Checked;

            // Inventur Abweichung
            _konfigurator.Settings.MengeGegenPlatzID = Int32.Parse(txtMengeGegenPlatzID.Text);
            // Int32.Parse throws on text that is empty or not an integer; the Validating handlers
            // normally reset such text to "0" when the field loses focus.
            _konfigurator.Settings.MaxAbweichung = Int32.Parse(txtMaxAbweichung.Text);
            _konfigurator.Settings.InventurMengeMaxProzentuelleAbweichung = Int32.Parse(txtInventurMaxProzentuelleAbweichung.Text);

            // Network Connection
            _konfigurator.NetworkConnection.AutoNetworkConnection = chkAutomaticNetworkConnection.Checked;
            // The name is stored even when automatic connection is off, so a name entered earlier
            // is kept for later use.
            _konfigurator.NetworkConnection.NetworkName = txtAtomaticNetworkConnectionName.Text;

            // An empty connection name forces automatic connection off after it was copied from
            // the checkbox; for example, a checked box with a blank name is saved as false.
            if (txtAtomaticNetworkConnectionName.Text.Equals(String.Empty) || txtAtomaticNetworkConnectionName.Text.Equals(null))
            {
                _konfigurator.NetworkConnection.AutoNetworkConnection = false;
            }

            // Lagerplatz aus Bestandsauskunft übernhemen
            _konfigurator.Settings.LagerAusBestandauskunftUbernemen = chklagerAusBestandauskunftUbernemen.Checked;
            _konfigurator.Settings.InventurVEMengeAnzeigen = chkVEMengeAnzeigen.Checked;

            // Verwendung neueste Charge
            _konfigurator.Chargenwareneinsatz.VerwendungNeuesteCharge = chkChargeWareneinsatzVerwendungNeuesteCharge.Checked;

            // RFID
            _konfigurator.RFID.Aktivieren = chkRFID.Checked;

            // RAM
            _konfigurator.Settings.WarnungBeiNichtGenuegendSpeicher = chkWarnungBeiNichtGenuegenfSpeicher.Checked;

            _konfigurator.Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher = chkAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Checked;

            // Runs last; it changes the stored schema only when exactly one row is selected.
            setAISChema();
        }

        /// <summary>
        /// Replaces the German designer captions with strings looked up by number for the current
        /// language. When erzwingen is false and the language is Deutsch, nothing changes. The
        /// language handler passes true so that switching back to German also reloads the texts
        /// from the string table.
        /// </summary>
        private void CaptionsInit(Boolean erzwingen)
        {
            // The constructor passes false, so a German start skips every lookup below.
            if (!erzwingen)
            {
                // Matches the language name exactly as stored, including case.
                if (_konfigurator.ProgrammSprache.Language == "Deutsch")
                {
                    return;
                }
            }

            //144, Titel
            this.Text = Strings.String("*", 144).String;

            //Registerkarte Grundlagen
            tabGrundlagen.Text = Strings.String("*", 269).String;
            chkMitPaletten.Text = Strings.String("*", 182).String;
            btnSpeichernUndSchliessen.Text = Strings.String("*", 289).String;
            lblBelegJahr.Text = Strings.String("*", 179).String;
            lblPasswort.Text = Strings.String("*", 271).String;
            lblPasswort2.Text = Strings.String("*", 272).String;
            lblInLokaleDB.Text = Strings.String("*", 339).String;
            lblInServerDB.Text = Strings.String("*", 340).String;

            //Registerkarte Artikelsuche
            tabArtikelSuche.Text = Strings.String("*", 153).String;
            lblArtikelsuche.Text = Strings.String("*", 153).String;
            lblSuchbereich.Text = Strings.String("*", 154).String;
            chkArtikelSucheEAN.Text = Strings.String("*", 155).String;            // EANNummer
            chkArtikelSucheArtikelnummer.Text = Strings.String("*", 156).String;   // Artikelnummer
            chkArtikelSucheMatchcode.Text = Strings.String("*", 157).String;       // Matchcode
            chkArtikelSucheBestellnummer.Text = Strings.String("*", 251).String;   // Bestellnummer
            chkArtikelSucheCharge.Text = Strings.String("*", 66).String;           // Charge
            chkArtikelSucheNveNummer.Text = Strings.String("*", 328).String;       // NVE-Nummer

            // The server database column reuses the local column's translated texts, so both
            // columns always read the same.
            chkArtikelSucheInPublisherDbEANNummer.Text = chkArtikelSucheEAN.Text;           // EANNummer
            chkchkArtikelSucheInPublisherDbArtikelnummer.Text = chkArtikelSucheArtikelnummer.Text;  // Artikelnummer
            chkchkArtikelSucheInPublisherDbMatchcode.Text = chkArtikelSucheMatchcode.Text;      // Matchcode
            chkchkArtikelSucheInPublisherDbBestellnummer.Text = chkArtikelSucheBestellnummer.Text;  // Bestellnummer

            chkArtikelSucheNichtVorhandeneArtikelZulaessig.Text = Strings.String("*", 266).String;

            //Registerkarte Sprache
            tabSprache.Text = Strings.String("*", 230).String;
            lblSprache.Text = Strings.String("*", 230).String;
            lblSpracheInfo1.Text = Strings.String("*", 231).String;
            lblSpracheInfo2.Text = Strings.String("*", 232).String;

            //Registerkarte Position
            tabPosition.Text = Strings.String("*", 277).String;

            //Menge
            chkInMengeFeldEAN128Erlauben.Text = Strings.String("*", 278).String;     // EAN 128 im Feld Menge zulässig
            rbtAI30.Text = Strings.String("*", 279).String;                        // Menge Verbrauchereinheit (AI 30)
            rbtAI37.Text = Strings.String("*", 280).String;                        // Menge Handelseinheit (AI 37)

            //Artikel
            tabPaletteSuche.Text = Strings.String("*", 329).String;  // VE-Suche
            lblPaletteSuche.Text = Strings.String("*", 285).String; // Palettesuche

            // Lagerplatz aus Bestandsauskunft übernhemen
            lbllagerAusBestandauskunftUbernemen.Text = Strings.String("*", 287).String;  // Lagerplatz aus Bestandsauskunft übernehmen

            // These assignments run after the 278–280 lookups above and replace them, so numbers
            // 290–292 decide the texts that are shown.
            chkInMengeFeldEAN128Erlauben.Text = Strings.String("*", 290).String;     // EAN 128 im Feld Menge zulässig
            rbtAI30.Text = Strings.String("*", 291).String;                        // Menge Verbrauchereinheit (AI 30)
            rbtAI37.Text = Strings.String("*", 292).String;                        // Menge Handelseinheit (AI 37)

            chkInArtikelFeldSonderBarcodeErlauben.Text = Strings.String("*", 293).String;          // HIBC im Feld Artikel zulässig
            chkInArtikelFeldEAN128Erlauben.Text = Strings.String("*", 294).String;            // EAN 128 im Feld Artikel zulässig
            // Replaces the text assigned from number 287 earlier in this method.
            lbllagerAusBestandauskunftUbernemen.Text = Strings.String("*", 295).String;        // Lagerplatz aus Bestandsauskunft übernehmen
            chkAnzeigenBezeichnung2.Text = Strings.String("*", 296).String;        // Bezeichnung 2  anzeigen

            //Registerkarte Inventur
            tabInventur.Text = Strings.String("*", 313).String;              // Inventur

            lblMengeGegenPlatzID.Text = Strings.String("*", 301).String;     // Lagerplatz der mit der angegebenen Menge während der Inventur verglichen werden soll.
            lblAbweichung.Text = Strings.String("*", 302).String;            // Maximale Abweichung zum eingegebenen Lagerplatz.
            lblAbweichung2.Text = Strings.String("*", 303).String;            // Maximale prozentuelle Abweichung zum Buchbestand der VE.
            chkVEMengeAnzeigen.Text = Strings.String("*", 304).String;             // VE-Menge Anzeigen

            //Registerkarte Chargenwareneinsatz
            tabChargenwareneinsatz.Text = Strings.String("*", 312).String;              // Chargenwareneinsatz

            chkChargeWareneinsatzVerwendungNeuesteCharge.Text = Strings.String("*", 305).String;           // Verwendung neueste Charge

            //Registerkarte Network
            tabNetwork.Text = Strings.String("*", 333).String;         // Network
            lblGprsSettings.Text = Strings.String("*", 330).String;         // Network connection settings
            lblAutomaticNetworkConnection.Text = Strings.String("*", 306).String;         // Geben Sie eine Netzwerkverbindung für die automatische Wahl  ein
            chkAutomaticNetworkConnection.Text = Strings.String("*", 331).String;       // Automatic network connection
            btnNetworkConnectionTest.Text = Strings.String("*", 332).String;         // Network connection test

            chkRFID.Text = Strings.String("*", 307).String;

            //Registerkarte Speicher
            tabSpeicher.Text = Strings.String("*", 310).String;         // Speicher
            lblWarnungBeiNichtGenuegenfSpeicher.Text = Strings.String("*", 308).String;     // Warnung bei nicht genügend Speicher anzeigen
            lblAutomatescheBelegSpeichernBeiNichtGenuegendSpeicher.Text = Strings.String("*", 309).String;         // Automatisches Belegspeichern bei Prozessgröße >= 30 MB

            chkPaletteSucheArtikelnummer.Text = Strings.String("*", 9).String;                 // Artikelnummer
            chkPaletteSucheCharge.Text = Strings.String("*", 66).String;                      // Charge
            chkPaletteSucheBenutzerdefinierteSuche.Text = Strings.String("*", 345).String;  // benutzerdefinierte Suche

            lblAISchemaInfo.Text = Strings.String("*", 327).String;     // AI schema

        }

        /// <summary>
        /// Fills the language list box with the languages Messages reports and selects the current
        /// program language.
        /// </summary>
        private void loadListBoxMitSprache()
        {
            List<String> sprachen = Messages.GetLanguages();
            String sprache = String.Empty;

            // Stays 0 when no language name matches, so the first entry is selected; with
            // duplicate names the last match wins.
            Int32 selectionIndex = 0;

            for (Int32 i = 0; i < sprachen.Count; i++)
            {
                sprache = sprachen[i];
                lstSprache.Items.Add(sprache);
                // Exact string comparison against the stored language name.
                if (_konfigurator.ProgrammSprache.Language == sprache)
                {
                    selectionIndex = i;
                }
            }

            // Changing the selection from none raises lstSprache_SelectedIndexChanged, which
            // applies the language and refreshes the captions.
            lstSprache.SelectedIndex = selectionIndex;
        }

        /// <summary>
        /// Lists years from ten years before the current year up to two years after it and selects
        /// the current year. For a current year Y, the loop adds Y-10 through Y+2, which is 13
        /// entries, and the second loop selects the entry equal to Y.
        /// </summary>
        private void LoadBelegJahr()
        {
            Int16 startYear = Int16.Parse(DateTime.Now.Year.ToString());
            // The end year is exclusive in the loop below, so Y+3 makes Y+2 the last entry.
            Int32 endYear = startYear + 3;

            // 10 Jahre zurueck
            Int32 startJahr = startYear - 10;
            cboBelegJahr.Items.Clear();
            // Items are stored as strings, which setEinstellungen later parses back from the combo
            // text.
            for (Int32 i = startJahr; i < endYear; i++)
            {
                cboBelegJahr.Items.Add(i.ToString());
            }
            // Searches by text rather than computing the index, and stops at the first match.
            for (Int32 i = 0; i < cboBelegJahr.Items.Count; i++)
            {
                if (startYear.ToString() == cboBelegJahr.Items[i].ToString())
                {
                    cboBelegJahr.SelectedIndex = i;
                    break;
                }
            }
        }

        /// <summary>
        /// Selects the stored document year if it appears in the list; a stored 0 means no year is
        /// set and is skipped.
        /// </summary>
        private void MarkBelegJahr()
        {
            // When the stored year is not in the list, the loop finds nothing and the selection
            // made by LoadBelegJahr stays.
            if (_konfigurator.Settings.BelegJahr != 0)
            {
                for (Int32 i = 0; i < cboBelegJahr.Items.Count; i++)
                {
                    if (cboBelegJahr.Items[i].ToString() == _konfigurator.Settings.BelegJahr.ToString())
                    {
                        cboBelegJahr.SelectedIndex = i;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Fills the AI schema list view from the local database table abaAiSchema, ordered by ID.
        /// It uses two columns: a hidden ID column and a name column. The row whose ID equals the
        /// stored schema is selected. A missing manager or an empty query result disables the
        /// controls, while a missing or closed connection leaves them enabled but empty.
        /// </summary>
        private void loadListMitAI()
        {
            // No database manager: the list cannot be filled, so its label and list are disabled.
            if (_dbManager == null)
            {
                lblAISchemaInfo.Enabled = false;
                lstwAISChema.Enabled = false;
                return;
            }

            // Without a local connection, the list is left empty and enabled.
            if (_dbManager.LokaleVerbindung == null)
            {
                return;
            }

            // The query is run only on an open connection; otherwise the list stays empty.
            if (_dbManager.LokaleVerbindung.State != System.Data.ConnectionState.Open)
            {
                return;
            }

            // Daten holen
            DataTable dtWorkingTable = _dbManager.getDataTableFromCE("SELECT AiSchemaID,Bezeichnung FROM abaAiSchema ORDER BY AiSchemaID", "abaAiSchema");

            // A null table from the query also disables the controls, the same way as a missing
            // manager.
            if (dtWorkingTable == null)
            {
                lblAISchemaInfo.Enabled = false;
                lstwAISChema.Enabled = false;
                return;
            }

            // Init ListView
            lstwAISChema.View = View.Details;
            lstwAISChema.CheckBoxes = false;

            lstwAISChema.FullRowSelect = true;
            // On Win32NT the list uses the form's own font size; on other platforms a fixed
            // 11.25-point font is used.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                lstwAISChema.Font = new Font("Microsoft Sans Serif", this.Font.Size, FontStyle.Bold);
            }
            else
            {
                lstwAISChema.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Bold);
            }

            // 1 Spalte (Hidden)
            ColumnHeader columnHeader0 = new ColumnHeader();
            columnHeader0.Text = "";
            // Zero width hides the ID column; setAISChema still reads the ID from each item's
            // Text.
            columnHeader0.Width = 0;
            columnHeader0.TextAlign = HorizontalAlignment.Left;
            lstwAISChema.Columns.Add(columnHeader0);

            ColumnHeader columnHeader1 = new ColumnHeader();
            columnHeader1.Text = "";
            columnHeader1.TextAlign = HorizontalAlignment.Left;
            columnHeader1.Width = -2; // Autosize
            lstwAISChema.Columns.Add(columnHeader1);

            String text;
            Int32 AISchemaID;
            ListViewItem item;
            for (Int32 i = 0; i < dtWorkingTable.Rows.Count; i++)
            {

                // A null name becomes an empty string so that the sub-item always exists.
                text = (dtWorkingTable.Rows[i].IsNull("Bezeichnung") ? String.Empty : (String)dtWorkingTable.Rows[i]["Bezeichnung"]);

                item = new ListViewItem();
                // The ID is read with a direct Int32 cast, so the column must arrive as a 32-bit
                // integer.
                AISchemaID = (Int32)dtWorkingTable.Rows[i]["AiSchemaID"];
                item.Text = AISchemaID.ToString();
                item.SubItems.Add(text);

                lstwAISChema.Items.Add(item);
                // Preselects the stored schema; if no ID matches, nothing is selected and
                // setAISChema later keeps the stored value.
                if (AISchemaID == _konfigurator.Settings.AiSchema)
                {
                    item.Selected = true;
                    lstwAISChema.Items[lstwAISChema.Items.Count - 1].Selected = true;
                }
            }
        }

        /// <summary>
        /// Copies the selected schema ID back into the settings.
        /// </summary>
        private void setAISChema()
        {
            // Auswahl ueberpruefen
            if (lstwAISChema.SelectedIndices.Count > 1 || lstwAISChema.SelectedIndices.Count == 0)
            {
                return;
            }

            // Only one selected index is possible at this point because of the check above.
            Int32 index = lstwAISChema.SelectedIndices[0];
            string cid = lstwAISChema.Items[index].Text;
            // The item Text holds the ID written by loadListMitAI, so the parse turns it back into
            // the same number.
            _konfigurator.Settings.AiSchema = Int32.Parse(cid);
        }




        #endregion

        #region Event
        /// <summary>
        /// Keeps at least one of the EAN, Artikelnummer and Matchcode boxes for the local database
        /// checked; Bestellnummer, Charge and VE Nummer do not count. It is wired to
        /// CheckStateChanged, so it also runs on programmatic changes.
        /// </summary>
        private void chkArtikelSucheMatchcode_Click(object sender, EventArgs e)
        {
            // Wird Uncheck geklickt ueberpruefen ob alle anderen uncheked sind. Erster muss dann
            if (chkArtikelSucheMatchcode.Checked)
                return;

            // If EAN and Artikelnummer are both unchecked, unchecking Matchcode is undone.
            // Re-checking it raises this handler again, which then returns at the first test.
            if (!chkArtikelSucheEAN.Checked && !chkArtikelSucheArtikelnummer.Checked)
                chkArtikelSucheMatchcode.Checked = true;

        }

        /// <summary>
        /// Same rule as the Matchcode handler: Artikelnummer is re-checked if it would leave EAN
        /// and Matchcode as the only options and both are off.
        /// </summary>
        private void chkArtikelSucheArtikelnummer_Click(object sender, EventArgs e)
        {
            // Wird Uncheck geklickt ueberpruefen ob alle anderen uncheked sind. Erster muss dann
            if (chkArtikelSucheArtikelnummer.Checked)
                return;

            if (!chkArtikelSucheEAN.Checked && !chkArtikelSucheMatchcode.Checked)
                chkArtikelSucheArtikelnummer.Checked = true;

        }

        /// <summary>
        /// Accepts only text that Int32.Parse can read; anything else is replaced with "0", message
        /// 407 is shown and focus is kept on the field.
        /// </summary>
        private void txtMengeGegenPlatzID_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Int32.Parse(txtMengeGegenPlatzID.Text);
            }
            catch (Exception)
            {
                // Resets before the message, so the field shows 0 when the user returns to it.
                txtMengeGegenPlatzID.Text = "0";
                Messages.ZeigeMeldung(407);

                // Cancelling the validation keeps focus in the text box; SelectAll then lets the
                // next input overwrite the 0.
                e.Cancel = true;
                txtMengeGegenPlatzID.SelectAll();
            }
        }

        /// <summary>
        /// Same validation as txtMengeGegenPlatzID_Validating, applied to the maximum deviation.
        /// </summary>
        private void txtMaxAbweichung_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Int32.Parse(txtMaxAbweichung.Text);
            }
            catch (Exception)
            {
                txtMaxAbweichung.Text = "0";
                Messages.ZeigeMeldung(407);

                e.Cancel = true;
                txtMaxAbweichung.SelectAll();

            }
        }

        /// <summary>
        /// Keeps EAN checked when both Artikelnummer and Matchcode are off, completing the rule
        /// that one of the three local search fields stays selected.
        /// </summary>
        private void chkArtikelSucheEAN_Click(object sender, EventArgs e)
        {
            // Wird Uncheck geklickt ueberpruefen ob alle anderen uncheked sind. Erster muss dann
            if (chkArtikelSucheEAN.Checked)
                return;

            if (!chkArtikelSucheArtikelnummer.Checked && !chkArtikelSucheMatchcode.Checked)
                chkArtikelSucheEAN.Checked = true;
        }

        /// <summary>
        /// Applies the chosen language at once, to the stored setting, to the string and message
        /// tables, and to this form's captions. It also runs during construction, when
        /// loadListBoxMitSprache sets the first selection.
        /// </summary>
        private void lstSprache_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstSprache.SelectedIndex == -1)
            {
                return;
            }

            // DoEvents lets the wait cursor appear before the language tables are switched.
            Cursor.Current = Cursors.WaitCursor;
            Application.DoEvents();

            // The items are the language names added by loadListBoxMitSprache, so the cast to
            // String holds.
            String sprache = (String)lstSprache.Items[lstSprache.SelectedIndex];
            _konfigurator.ProgrammSprache.Language = sprache;
            Strings.SetLanguage(sprache);
            Messages.SetLanguage(sprache);
            // Forced, so that switching to German reloads the texts instead of returning early.
            CaptionsInit(true);
            Cursor.Current = Cursors.Default;
            Application.DoEvents();
        }

        /// <summary>
        /// Shows the AI 30 / AI 37 choice only while EAN 128 is allowed in the quantity field. The
        /// constructor also calls it with null arguments, which it does not use.
        /// </summary>
        private void chkInMengeFeldEAN128Erlauben_CheckStateChanged(object sender, EventArgs e)
        {
            if (chkInMengeFeldEAN128Erlauben.Checked)
                panelMengeAusEAN.Visible = true;
            else
                panelMengeAusEAN.Visible = false;
        }

        /// <summary>
        /// Every close, including the window close button, goes through the save; a failed password
        /// check or parse cancels the close, leaving the form open.
        /// </summary>
        private void frmEnstellungen_Closing(object sender, CancelEventArgs e)
        {
            if (!speichernUndSchliessen())
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// The connection name box and the test button are usable only while automatic connection
        /// is checked.
        /// </summary>
        private void chkAutomaticNetworkConnection_CheckStateChanged(object sender, EventArgs e)
        {
            if (chkAutomaticNetworkConnection.Checked)
            {
                txtAtomaticNetworkConnectionName.Enabled = true;
                btnNetworkConnectionTest.Enabled = true;
            }
            else
            {
                txtAtomaticNetworkConnectionName.Enabled = false;
                btnNetworkConnectionTest.Enabled = false;
            }
        }

        /// <summary>
        /// Runs the connection test for the entered name.
        /// </summary>
        private void btnNetworkConnectionTest_Click(object sender, EventArgs e)
        {
            if (txtAtomaticNetworkConnectionName.Text.Equals(""))
            {
                Messages.ZeigeMeldung(407);
            }

            // Message 407 does not stop the test; validateNetworkConnection still runs, even when
            // the name is empty.
            validateNetworkConnection(txtAtomaticNetworkConnectionName.Text);
        }

        /// <summary>
        /// Tests a RAS connection by name and reports the result by message number. A state of 0
        /// shows 5222 and returns without dialing. Otherwise RasDial is tried: a nonzero return
        /// shows 5223 and closes the connection, an exception shows 5224 with its text, and success
        /// closes the connection again and shows 5225.
        /// </summary>
        private void validateNetworkConnection(String networkName)
        {
            Boolean success = true;

            try
            {
                Int32 rasconnectionStatus = 0;
                rasconnectionStatus = (Int32)RAS.ConnectionState(networkName);
                // This return skips the success block at the end, so neither a close nor a success
                // message follows.
                if (rasconnectionStatus == 0)
                {
                    Messages.ZeigeMeldung(5222);
                    return;
                }

                Cursor.Current = Cursors.WaitCursor;
                IntPtr phRasConn;
                // The empty strings are passed for the remaining RasDial arguments, and the
                // returned handle is not used afterwards; closing is done by name.
                uint nRet = RAS.RasDial(networkName, "", "", "", out phRasConn);
                Cursor.Current = Cursors.Default;
                // A nonzero result counts as failure; the connection is closed here, so the block
                // below does not close it a second time.
                if (nRet != 0)
                {
                    success = false;
                    Messages.ZeigeMeldung(5223);
                    CloseNetworkConnection(networkName);
                }
            }
            catch (Exception ex)
            {
                // The cursor is reset here because the exception can occur after the wait cursor
                // was set and before the normal reset.
                success = false;
                Cursor.Current = Cursors.Default;
                Messages.ZeigeMeldung(5224, ex.Message);
            }

            // On success, the test connection is closed right away; the test does not leave it
            // open.
            if (success)
            {
                CloseNetworkConnection(networkName);
                Messages.ZeigeMeldung(5225);
            }
        }

        /// <summary>
        /// Closes a RAS connection by name; errors are shown directly in a message box instead of
        /// being passed to the caller.
        /// </summary>
        public void CloseNetworkConnection(string networkName)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                RAS.CloseConnection(networkName);
                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                // Uses a plain MessageBox with a fixed title instead of the numbered Messages used
                // elsewhere in this form.
                MessageBox.Show(ex.Message, "MDE Belege");
            }



        }

        /// <summary>
        /// Saves all settings and reports whether that worked. Mismatched passwords clear both
        /// boxes and return false before anything is written. A parse error in setEinstellungen
        /// returns false after the settings before it were already written. On success it sets
        /// DialogResult to OK.
        /// </summary>
        private Boolean speichernUndSchliessen()
        {
            Boolean ok = true;

            // Equal entries, including both empty, become the new settings password.
            if (txtPasswort.Text == txtPasswort2.Text)
            {
                _konfigurator.Settings.PasswortZuEinstellungen = txtPasswort.Text;
            }
            else
            {
                // Always true in this branch, because the branch is reached only when the two
                // texts differ.
                if (txtPasswort.Text != txtPasswort2.Text)
                {
                    txtPasswort.Text = "";
                    txtPasswort2.Text = "";

                    Messages.ZeigeMeldung(5226);
                    return false;
                }
            }

            try
            {
                // Any exception, such as a failed Int16 or Int32 parse, is turned into message 407
                // and a false result.
                setEinstellungen();
            }
            catch (Exception)
            {
                Messages.ZeigeMeldung(407);
                return false;
            }
            // When the form is shown modally, setting DialogResult closes it, which raises Closing
            // and runs this save a second time.
            this.DialogResult = DialogResult.OK;
            return ok;
        }

        /// <summary>
        /// The return value is ignored here; on success, closing follows from DialogResult, and on
        /// failure the form simply stays open.
        /// </summary>
        private void btnSpeichernUndSchliessen_Click(object sender, EventArgs e)
        {
            speichernUndSchliessen();
        }

        /// <summary>
        /// Parses the percentage and stores its absolute value, so "-15" becomes "15". Text that
        /// cannot be parsed resets to "0", shows message 407 and keeps focus.
        /// </summary>
        private void txtInventurMaxProzentuelleAbweichung_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Int32 i = Int32.Parse(txtInventurMaxProzentuelleAbweichung.Text);
                // Math.Abs throws OverflowException for "-2147483648", which the catch below turns
                // into "0" and message 407.
                i = Math.Abs(i);
                txtInventurMaxProzentuelleAbweichung.Text = i.ToString();
            }
            catch (Exception)
            {
                // Same reset, message, cancel and select sequence as the other two numeric fields.
                txtInventurMaxProzentuelleAbweichung.Text = "0";
                Messages.ZeigeMeldung(407);

                e.Cancel = true;
                txtInventurMaxProzentuelleAbweichung.SelectAll();
            }
        }

        /// <summary>
        /// Selects the whole text on focus, so typing replaces the value instead of appending to
        /// it.
        /// </summary>
        private void txtInventurMaxProzentuelleAbweichung_GotFocus(object sender, EventArgs e)
        {
            txtInventurMaxProzentuelleAbweichung.SelectAll();
            txtInventurMaxProzentuelleAbweichung.Focus();
        }

        private void txtMaxAbweichung_GotFocus(object sender, EventArgs e)
        {
            txtMaxAbweichung.SelectAll();
            txtMaxAbweichung.Focus();
        }

        private void txtMengeGegenPlatzID_GotFocus(object sender, EventArgs e)
        {
            txtMengeGegenPlatzID.SelectAll();
            txtMengeGegenPlatzID.Focus();
        }



        /// <summary>
        /// Makes HIBC and EAN 128 in the article field exclusive: checking HIBC unchecks EAN 128.
        /// Unchecking does nothing, so both may be off.
        /// </summary>
        private void chkInArtikelFeldSonderBarcodeErlauben_CheckStateChanged(object sender, EventArgs e)
        {
            if (!chkInArtikelFeldSonderBarcodeErlauben.Checked)
            {
                return;
            }

            if (chkInArtikelFeldEAN128Erlauben.Checked)
            {
                chkInArtikelFeldEAN128Erlauben.Checked = false;
            }
        }

        /// <summary>
        /// Counterpart of the HIBC handler: checking EAN 128 unchecks HIBC. The change raised there
        /// returns at once, because HIBC is then unchecked.
        /// </summary>
        private void chkInArtikelFeldEAN128Erlauben_CheckStateChanged(object sender, EventArgs e)
        {
            if (!chkInArtikelFeldEAN128Erlauben.Checked)
            {
                return;
            }

            if (chkInArtikelFeldSonderBarcodeErlauben.Checked)
            {
                chkInArtikelFeldSonderBarcodeErlauben.Checked = false;
            }
        }
        /// <summary>
        /// Stores the form's position in the shared Konfigurator field, so the next form activated
        /// opens at the same place.
        /// </summary>
        private void frmEnstellungen_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;

            // The following lines should remain at the end of the event handler
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        /// <summary>
        /// Moves the form to the shared position and makes it visible. On Win32NT it also hides the
        /// form recorded as FormParent, unless that form has this form's Name.
        /// </summary>
        private void frmEnstellungen_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            // The following lines should remain at the end of the event handler
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT
                && Konfigurator.FormParent != null
                && Konfigurator.FormParent.Name != this.Name)
            {
                // The Name comparison keeps the form from hiding itself when it was the last one
                // to record itself as parent.
                Konfigurator.FormParent.Visible = false;
            }
        }

        /// <summary>
        /// On Win32NT every resize is reset to the shared form size, so the user cannot resize the
        /// window; other platforms keep the new size.
        /// </summary>
        private void frmEnstellungen_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }

            // This also overrides the taller size set in the constructor on Win32NT whenever a
            // resize event fires.
            this.Size = Konfigurator.FormSize;
        }

        #endregion

        /// <summary>
        /// Wired to chkOnline's Click event, so it runs only on user clicks, not when
        /// loadEinstellungen sets Checked. Going offline clears and disables the update-after-login
        /// option; going online only enables it again and leaves it unchecked.
        /// </summary>
        private void chkDBAutoRepl_Click(object sender, EventArgs e)
        {
            if (chkOnline.Checked)
            {
                chkDatenaktualisierungNachAnmeldung.Enabled = true;
            }
            else
            {
                chkDatenaktualisierungNachAnmeldung.Checked = false;
                chkDatenaktualisierungNachAnmeldung.Enabled = false;
            }
        }
    }
}
