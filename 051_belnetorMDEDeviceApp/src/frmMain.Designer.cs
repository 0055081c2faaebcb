namespace belnetor.MDE.Device.App
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        /// <summary>
        /// Erforderlich für die Designerunterstützung
        /// </summary>
        private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.MainMenu anmeldungsMenu;
        private System.Windows.Forms.MenuItem anmeldungsMenuAnmelden;
        private System.Windows.Forms.MenuItem anmeldungsMenuEnstellungen;
        private System.Windows.Forms.MenuItem anmeldungsMenuDatenSenden;
        private System.Windows.Forms.MenuItem anmeldungsMenuBeenden;
        private System.Windows.Forms.MainMenu belegPosMenu;
        private System.Windows.Forms.MenuItem BelPosMenu;
        private System.Windows.Forms.MenuItem BelPosMenuNeu;
        private System.Windows.Forms.MenuItem BelPosMenuSpeichern;
        private System.Windows.Forms.MenuItem BelPosMenuAbbrechen;
        private System.Windows.Forms.MenuItem BelPosMenuFenster;
        private System.Windows.Forms.MenuItem BelPosBelegdetails;
        private System.Windows.Forms.MenuItem BelPosSollbelegDetails;
        private System.Windows.Forms.MenuItem BelPosMemo;
        private System.Windows.Forms.MenuItem BelPosMenuBlattern;
        private System.Windows.Forms.MenuItem BelPosMenuPosition;
        private System.Windows.Forms.MenuItem BelPosMenuLagerBestand;
        private System.Windows.Forms.MenuItem BelPosMenuAltestesMHD;
        private System.Windows.Forms.MenuItem BelPosMenuSeriennummern;
        private System.Windows.Forms.MenuItem BelPosMenuChargen;
        private System.Windows.Forms.MenuItem BelPosMenuVKPreise;
        private System.Windows.Forms.MenuItem BelPosMenuSollpositionErsetzen;
        private System.Windows.Forms.MenuItem BelPosMenuEanAnlegen;
        private System.Windows.Forms.MenuItem BelPosMenuEinstellungen;
		private System.Windows.Forms.Panel panelBelegartAuswahl;
		private System.Windows.Forms.ListBox lstBelegarten;
        private System.Windows.Forms.Panel panelMain;
        private System.Windows.Forms.Panel panelAnmeldung;
        private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.TextBox txtAnmeldungPasswort;
        private System.Windows.Forms.ComboBox cboAnmeldungErfasser;
        private System.Windows.Forms.ComboBox cboAnmeldungMandant;
        private System.Windows.Forms.TextBox txtAnmeldungDBPath;
        private System.Windows.Forms.Panel panelBelegPosition;
        private System.Windows.Forms.Button btnPosEinenVor;
        private System.Windows.Forms.Button btnPosEinenZurueck;
        private System.Windows.Forms.Button btnPosAbbrechen;
        private System.Windows.Forms.Button btnPosBelegSpeichern;
        private System.Windows.Forms.Button btnPosNeu;
        private System.Windows.Forms.TextBox txtPosMenge2;
        private System.Windows.Forms.TextBox txtPosMenge;
        private System.Windows.Forms.Label lblPosMenge;
        private System.Windows.Forms.Button btnPosArtikelSuche;
        private System.Windows.Forms.TextBox txtPosArtikel;
        private System.Windows.Forms.Button btnPosLagerplatzauswahl;
        private System.Windows.Forms.TextBox txtPosLagerplatz;
        private System.Windows.Forms.Label lblPosLagerplatz;
        private System.Windows.Forms.Button btnPosBuchenOnlineProduktion;
        private System.Windows.Forms.Button btnPosAufloesenOnlineProduktion;
        private System.Windows.Forms.Button btnPosSchliessen;
        private System.Windows.Forms.Button btnPosPaletteStart;
        private System.Windows.Forms.Label lblPosFreigabeartStatus;
        private System.Windows.Forms.Label lblPosStatustext;
        private System.Windows.Forms.Label lblPosBelegPosMege;
        private System.Windows.Forms.Button btnPosFreigegebeArt;
        private System.Windows.Forms.Label lblPosSpeicherStatus;
        private System.Windows.Forms.Label lblPosMengeneinheit;
        private System.Windows.Forms.Label lblPosFreigabeart2;
        private System.Windows.Forms.MenuItem BelPosMenuMischpaletteErstellen;
        private System.Windows.Forms.MenuItem BelPosMenuPause;
        private System.Windows.Forms.MenuItem BelPosMenuNechsteSollPosition;
        private System.Windows.Forms.Label lblPosArtikel;
        private System.Windows.Forms.MenuItem BelPosMenuNechsteLagerplatz;
        private System.Windows.Forms.MenuItem BelPosMenuMemo;
        private System.Windows.Forms.Button btnPosPaletteEnde;
        private System.Windows.Forms.Label lblPosRestMenge;
        private System.Windows.Forms.Label lblPosRestMengePos;
        private System.Windows.Forms.PictureBox imgMainEinkauf;
        private System.Windows.Forms.PictureBox imgMainVerkauf;
        private System.Windows.Forms.PictureBox imgMainSondereBelege;
        private System.Windows.Forms.PictureBox imgMainLager;
        private System.Windows.Forms.PictureBox imgProduktion;
        private System.Windows.Forms.PictureBox imgEtikettierung;
        private System.Windows.Forms.PictureBox imgMainAbmelden;
        private System.Windows.Forms.PictureBox imgMainDatenSenden;
        private System.Windows.Forms.PictureBox imgDatenbank;
        private System.Windows.Forms.PictureBox imgAnmeldungMandant;
        private System.Windows.Forms.PictureBox imgAnmeldungErfasser;
        private System.Windows.Forms.PictureBox imgAnmeldungPasswort;
        private System.Windows.Forms.PictureBox imgAnmeldungAnmelden;
        private System.Windows.Forms.PictureBox imgBeenden;
        private System.Windows.Forms.PictureBox imgLogo;
        private System.Windows.Forms.PictureBox imgAnmeldungOpenFileDialog;
        private System.Windows.Forms.Label lblPosRestColliPos;
        public System.Windows.Forms.Label lblPosInfo1;
        private System.Windows.Forms.MenuItem BelPosMenuAnzahlEtiketten;
        private System.Windows.Forms.PictureBox imgBelegartAuswahlZurueck;
        private System.Windows.Forms.Label lblHostIP;
        private System.Windows.Forms.TextBox txtVE_temp;
        public System.Windows.Forms.Label lblPosInfo3;
        public System.Windows.Forms.Label lblPosInfo2;
        public System.Windows.Forms.Label lblPosInfo4;
        private System.Windows.Forms.MenuItem menuItem1;
        private System.Windows.Forms.MenuItem menuItem2;
        private System.Windows.Forms.MenuItem menuItem3;
        private System.Windows.Forms.MenuItem menuItem4;
        private System.Windows.Forms.MenuItem menuItem6;
        private System.Windows.Forms.MenuItem menuItem5;
        private System.Windows.Forms.MenuItem menuItem7;


        #region benutzerdefinierte Variablen



        private Konfigurator _konfigurator = null;
        private DBManager _dbManager;
        private Session _session;
        private short _mandantId;
        private BelegPosition _aktuelleBelegPosition;
        private BelegPosition _aktuelleBelegPositionSoll;
        private int _aktuelleLagerplatzId;
        private bool _autoSync;
        private Tools _tools;
        private Mandant _mandant;
        private Belegarten _belegarten;
        private System.Text.StringBuilder _artikelBarCode = null;
        private System.Text.StringBuilder _mengeBarCode = null;
        private belnetor.MDE.Device.App.MDEGeraet _mdeGeraet;
        private bool _istBearbeitenPosition;
        private Engine _engine;
        private belnetor.MDE.Device.App.RFID.NordicRFID _nordicRFID;
        private bool _IstPalettenmode;

        private bool _menge_enter_KeyPress_Cancel;                      // bool wenn Menge KeyPress den Fokus ändern darf
        private bool _menge_validating_Cancel;                          // bool wenn Menge den Fokus ändern darf
        private bool _colli_menge_enter_KeyPress_Cancel;                // bool wenn Menge KeyPress den Fokus ändern darf
        private bool _istPositionAutoInitCancel;                        // bool wenn ListPos ausgewählt werden muss 
        private bool _istPanelBelegPositionDisabled;                    // bool wenn panelBelegPosition noch nicht aktiv ist
        private Enumerations.ShowControllOnlineKommissionierung _showControllOnlineKommissionierung; 
        private System.Windows.Forms.Timer _timer;
        private System.Windows.Forms.Timer _timerPosition;
        private System.Windows.Forms.Timer _timerHostIP;

        #endregion

        private System.Drawing.Brush captionBrash; 


        /// <summary>
        /// Räumt die von uns verwendeten Ressourcen auf.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
