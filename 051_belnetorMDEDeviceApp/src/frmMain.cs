/*
 * Builds the form's four hidden 240x300 panels, placed side by side, plus two menus and their
 * event wiring.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using NORDIC_MHL;



namespace belnetor.MDE.Device.App
{
	public partial class frmMain : System.Windows.Forms.Form
	{
        #region Windows Form Designer generated code
        /// <summary>
        /// Attaches only anmeldungsMenu to the form; belegPosMenu is built here but not assigned.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.anmeldungsMenu = new System.Windows.Forms.MainMenu();
            this.anmeldungsMenuAnmelden = new System.Windows.Forms.MenuItem();
            this.anmeldungsMenuEnstellungen = new System.Windows.Forms.MenuItem();
            this.anmeldungsMenuDatenSenden = new System.Windows.Forms.MenuItem();
            this.anmeldungsMenuBeenden = new System.Windows.Forms.MenuItem();
            this.belegPosMenu = new System.Windows.Forms.MainMenu();
            this.BelPosMenu = new System.Windows.Forms.MenuItem();
            this.menuItem5 = new System.Windows.Forms.MenuItem();
            this.menuItem7 = new System.Windows.Forms.MenuItem();
            this.BelPosMenuNeu = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.BelPosMenuSpeichern = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.BelPosMenuAbbrechen = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.BelPosMenuFenster = new System.Windows.Forms.MenuItem();
            this.BelPosBelegdetails = new System.Windows.Forms.MenuItem();
            this.BelPosSollbelegDetails = new System.Windows.Forms.MenuItem();
            this.BelPosMemo = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.BelPosMenuBlattern = new System.Windows.Forms.MenuItem();
            this.menuItem6 = new System.Windows.Forms.MenuItem();
            this.BelPosMenuPosition = new System.Windows.Forms.MenuItem();
            this.BelPosMenuLagerBestand = new System.Windows.Forms.MenuItem();
            this.BelPosMenuAltestesMHD = new System.Windows.Forms.MenuItem();
            this.BelPosMenuSeriennummern = new System.Windows.Forms.MenuItem();
            this.BelPosMenuChargen = new System.Windows.Forms.MenuItem();
            this.BelPosMenuVKPreise = new System.Windows.Forms.MenuItem();
            this.BelPosMenuSollpositionErsetzen = new System.Windows.Forms.MenuItem();
            this.BelPosMenuEanAnlegen = new System.Windows.Forms.MenuItem();
            this.BelPosMenuMischpaletteErstellen = new System.Windows.Forms.MenuItem();
            this.BelPosMenuPause = new System.Windows.Forms.MenuItem();
            this.BelPosMenuNechsteSollPosition = new System.Windows.Forms.MenuItem();
            this.BelPosMenuNechsteLagerplatz = new System.Windows.Forms.MenuItem();
            this.BelPosMenuAnzahlEtiketten = new System.Windows.Forms.MenuItem();
            this.BelPosMenuMemo = new System.Windows.Forms.MenuItem();
            this.BelPosMenuEinstellungen = new System.Windows.Forms.MenuItem();
            this.panelBelegartAuswahl = new System.Windows.Forms.Panel();
            this.imgBelegartAuswahlZurueck = new System.Windows.Forms.PictureBox();
            this.lstBelegarten = new System.Windows.Forms.ListBox();
            this.panelMain = new System.Windows.Forms.Panel();
            this.imgMainAbmelden = new System.Windows.Forms.PictureBox();
            this.imgMainDatenSenden = new System.Windows.Forms.PictureBox();
            this.imgEtikettierung = new System.Windows.Forms.PictureBox();
            this.imgProduktion = new System.Windows.Forms.PictureBox();
            this.imgMainSondereBelege = new System.Windows.Forms.PictureBox();
            this.imgMainLager = new System.Windows.Forms.PictureBox();
            this.imgMainVerkauf = new System.Windows.Forms.PictureBox();
            this.imgMainEinkauf = new System.Windows.Forms.PictureBox();
            this.panelAnmeldung = new System.Windows.Forms.Panel();
            this.lblHostIP = new System.Windows.Forms.Label();
            this.imgAnmeldungOpenFileDialog = new System.Windows.Forms.PictureBox();
            this.imgLogo = new System.Windows.Forms.PictureBox();
            this.imgAnmeldungAnmelden = new System.Windows.Forms.PictureBox();
            this.imgBeenden = new System.Windows.Forms.PictureBox();
            this.imgAnmeldungMandant = new System.Windows.Forms.PictureBox();
            this.imgAnmeldungErfasser = new System.Windows.Forms.PictureBox();
            this.imgAnmeldungPasswort = new System.Windows.Forms.PictureBox();
            this.imgDatenbank = new System.Windows.Forms.PictureBox();
            this.lblVersion = new System.Windows.Forms.Label();
            this.txtAnmeldungPasswort = new System.Windows.Forms.TextBox();
            this.cboAnmeldungErfasser = new System.Windows.Forms.ComboBox();
            this.cboAnmeldungMandant = new System.Windows.Forms.ComboBox();
            this.txtAnmeldungDBPath = new System.Windows.Forms.TextBox();
            this.panelBelegPosition = new System.Windows.Forms.Panel();
            this.lblPosInfo4 = new System.Windows.Forms.Label();
            this.lblPosInfo3 = new System.Windows.Forms.Label();
            this.lblPosInfo2 = new System.Windows.Forms.Label();
            this.btnPosArtikelSuche = new System.Windows.Forms.Button();
            this.txtPosArtikel = new System.Windows.Forms.TextBox();
            this.txtVE_temp = new System.Windows.Forms.TextBox();
            this.lblPosRestColliPos = new System.Windows.Forms.Label();
            this.btnPosPaletteEnde = new System.Windows.Forms.Button();
            this.lblPosFreigabeart2 = new System.Windows.Forms.Label();
            this.lblPosMengeneinheit = new System.Windows.Forms.Label();
            this.lblPosSpeicherStatus = new System.Windows.Forms.Label();
            this.btnPosBuchenOnlineProduktion = new System.Windows.Forms.Button();
            this.btnPosAufloesenOnlineProduktion = new System.Windows.Forms.Button();
            this.btnPosSchliessen = new System.Windows.Forms.Button();
            this.btnPosPaletteStart = new System.Windows.Forms.Button();
            this.lblPosFreigabeartStatus = new System.Windows.Forms.Label();
            this.lblPosStatustext = new System.Windows.Forms.Label();
            this.lblPosBelegPosMege = new System.Windows.Forms.Label();
            this.btnPosFreigegebeArt = new System.Windows.Forms.Button();
            this.btnPosEinenVor = new System.Windows.Forms.Button();
            this.btnPosEinenZurueck = new System.Windows.Forms.Button();
            this.btnPosAbbrechen = new System.Windows.Forms.Button();
            this.btnPosBelegSpeichern = new System.Windows.Forms.Button();
            this.btnPosNeu = new System.Windows.Forms.Button();
            this.lblPosRestMengePos = new System.Windows.Forms.Label();
            this.lblPosRestMenge = new System.Windows.Forms.Label();
            this.txtPosMenge2 = new System.Windows.Forms.TextBox();
            this.txtPosMenge = new System.Windows.Forms.TextBox();
            this.lblPosMenge = new System.Windows.Forms.Label();
            this.lblPosInfo1 = new System.Windows.Forms.Label();
            this.lblPosArtikel = new System.Windows.Forms.Label();
            this.btnPosLagerplatzauswahl = new System.Windows.Forms.Button();
            this.txtPosLagerplatz = new System.Windows.Forms.TextBox();
            this.lblPosLagerplatz = new System.Windows.Forms.Label();
            this.panelBelegartAuswahl.SuspendLayout();
            this.panelMain.SuspendLayout();
            this.panelAnmeldung.SuspendLayout();
            this.panelBelegPosition.SuspendLayout();
            this.SuspendLayout();
            // 
            // anmeldungsMenu
            // 
            this.anmeldungsMenu.MenuItems.Add(this.anmeldungsMenuAnmelden);
            this.anmeldungsMenu.MenuItems.Add(this.anmeldungsMenuBeenden);
            // 
            // anmeldungsMenuAnmelden
            // 
            this.anmeldungsMenuAnmelden.MenuItems.Add(this.anmeldungsMenuEnstellungen);
            this.anmeldungsMenuAnmelden.MenuItems.Add(this.anmeldungsMenuDatenSenden);
            this.anmeldungsMenuAnmelden.Text = "Menu";
            this.anmeldungsMenuAnmelden.Popup += new System.EventHandler(this.anmeldungsMenuAnmelden_Popup);
            // 
            // anmeldungsMenuEnstellungen
            // 
            this.anmeldungsMenuEnstellungen.Text = "Einstellungen";
            this.anmeldungsMenuEnstellungen.Click += new System.EventHandler(this.anmeldungsMenuEnstellungen_Click);
            // 
            // anmeldungsMenuDatenSenden
            // 
            this.anmeldungsMenuDatenSenden.Text = "Daten senden";
            this.anmeldungsMenuDatenSenden.Click += new System.EventHandler(this.anmeldungsMenuDatenSenden_Click);
            // 
            // anmeldungsMenuBeenden
            // 
            this.anmeldungsMenuBeenden.Text = "Beenden";
            this.anmeldungsMenuBeenden.Click += new System.EventHandler(this.anmeldungsMenuBeenden_Click);
            // 
            // belegPosMenu
            // 
            this.belegPosMenu.MenuItems.Add(this.BelPosMenu);
            this.belegPosMenu.MenuItems.Add(this.BelPosMenuPosition);
            this.belegPosMenu.MenuItems.Add(this.BelPosMenuEinstellungen);
            // 
            // BelPosMenu
            // 
            this.BelPosMenu.MenuItems.Add(this.menuItem5);
            this.BelPosMenu.MenuItems.Add(this.menuItem7);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuNeu);
            this.BelPosMenu.MenuItems.Add(this.menuItem1);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuSpeichern);
            this.BelPosMenu.MenuItems.Add(this.menuItem2);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuAbbrechen);
            this.BelPosMenu.MenuItems.Add(this.menuItem3);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuFenster);
            this.BelPosMenu.MenuItems.Add(this.menuItem4);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuBlattern);
            this.BelPosMenu.MenuItems.Add(this.menuItem6);
            this.BelPosMenu.Text = "Menu";
            this.BelPosMenu.Popup += new System.EventHandler(this.BelPosMenu_Popup);
            // 
            // menuItem5
            // 
            this.menuItem5.Text = "";
            // 
            // menuItem7
            // 
            this.menuItem7.Text = "";
            // 
            // BelPosMenuNeu
            // 
            this.BelPosMenuNeu.Text = "0 Neu";
            this.BelPosMenuNeu.Click += new System.EventHandler(this.btnPosNeu_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.Text = "";
            // 
            // BelPosMenuSpeichern
            // 
            this.BelPosMenuSpeichern.Text = "1 Speichern";
            this.BelPosMenuSpeichern.Click += new System.EventHandler(this.btnBelegSpeichern_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "";
            // 
            // BelPosMenuAbbrechen
            // 
            this.BelPosMenuAbbrechen.Text = "2 Abbrechen";
            this.BelPosMenuAbbrechen.Click += new System.EventHandler(this.btnPosAbbrechen_Click);
            // 
            // menuItem3
            // 
            this.menuItem3.Text = "";
            // 
            // BelPosMenuFenster
            // 
            this.BelPosMenuFenster.MenuItems.Add(this.BelPosBelegdetails);
            this.BelPosMenuFenster.MenuItems.Add(this.BelPosSollbelegDetails);
            this.BelPosMenuFenster.MenuItems.Add(this.BelPosMemo);
            this.BelPosMenuFenster.Text = "  Fenster";
            // 
            // BelPosBelegdetails
            // 
            this.BelPosBelegdetails.Text = "Belegdetails";
            this.BelPosBelegdetails.Click += new System.EventHandler(this.BelPosBelegdetails_Click);
            // 
            // BelPosSollbelegDetails
            // 
            this.BelPosSollbelegDetails.Text = "Sollbelegdetails";
            this.BelPosSollbelegDetails.Click += new System.EventHandler(this.BelPosSollbelegDetails_Click);
            // 
            // BelPosMemo
            // 
            this.BelPosMemo.Text = "Memo";
            this.BelPosMemo.Click += new System.EventHandler(this.BelPosMemo_Click);
            // 
            // menuItem4
            // 
            this.menuItem4.Text = "";
            // 
            // BelPosMenuBlattern
            // 
            this.BelPosMenuBlattern.Text = "3 Blättern";
            this.BelPosMenuBlattern.Click += new System.EventHandler(this.BelPosMenuBlattern_Click);
            // 
            // menuItem6
            // 
            this.menuItem6.Text = "";
            // 
            // BelPosMenuPosition
            // 
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuLagerBestand);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuAltestesMHD);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuSeriennummern);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuChargen);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuVKPreise);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuSollpositionErsetzen);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuEanAnlegen);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuMischpaletteErstellen);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuPause);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuNechsteSollPosition);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuNechsteLagerplatz);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuAnzahlEtiketten);
            this.BelPosMenuPosition.MenuItems.Add(this.BelPosMenuMemo);
            this.BelPosMenuPosition.Text = "Position";
            this.BelPosMenuPosition.Popup += new System.EventHandler(this.BelPosMenuPosition_Popup);
            // 
            // BelPosMenuLagerBestand
            // 
            this.BelPosMenuLagerBestand.Text = "5 Lagerbestand";
            this.BelPosMenuLagerBestand.Click += new System.EventHandler(this.BelPosMenuLagerBestand_Click);
            // 
            // BelPosMenuAltestesMHD
            // 
            this.BelPosMenuAltestesMHD.Text = "6 Ältestes MHD";
            this.BelPosMenuAltestesMHD.Click += new System.EventHandler(this.BelPosMenuAltestesMHD_Click);
            // 
            // BelPosMenuSeriennummern
            // 
            this.BelPosMenuSeriennummern.Text = "7 Seriennummern";
            this.BelPosMenuSeriennummern.Click += new System.EventHandler(this.BelPosMenuSeriennummern_Click);
            // 
            // BelPosMenuChargen
            // 
            this.BelPosMenuChargen.Text = "8 Chargen";
            this.BelPosMenuChargen.Click += new System.EventHandler(this.BelPosMenuChargen_Click);
            // 
            // BelPosMenuVKPreise
            // 
            this.BelPosMenuVKPreise.Text = "9 VK Preise";
            this.BelPosMenuVKPreise.Click += new System.EventHandler(this.BelPosMenuVKPreise_Click);
            // 
            // BelPosMenuSollpositionErsetzen
            // 
            this.BelPosMenuSollpositionErsetzen.Text = "Sollposition ersetzen";
            this.BelPosMenuSollpositionErsetzen.Click += new System.EventHandler(this.BelPosMenuSollpositionErsetzen_Click);
            // 
            // BelPosMenuEanAnlegen
            // 
            this.BelPosMenuEanAnlegen.Text = "EAN Anlegen";
            this.BelPosMenuEanAnlegen.Click += new System.EventHandler(this.BelPosMenuEanAnlegen_Click);
            // 
            // BelPosMenuMischpaletteErstellen
            // 
            this.BelPosMenuMischpaletteErstellen.Text = "Mischpalette erstellen";
            this.BelPosMenuMischpaletteErstellen.Click += new System.EventHandler(this.BelPosMenuMischpaletteErstellen_Click);
            // 
            // BelPosMenuPause
            // 
            this.BelPosMenuPause.Text = "Pause";
            this.BelPosMenuPause.Click += new System.EventHandler(this.BelPosMenuPause_Click);
            // 
            // BelPosMenuNechsteSollPosition
            // 
            this.BelPosMenuNechsteSollPosition.Text = "Nächste Sollposition";
            this.BelPosMenuNechsteSollPosition.Click += new System.EventHandler(this.BelPosMenuNechsteSollPosition_Click);
            // 
            // BelPosMenuNechsteLagerplatz
            // 
            this.BelPosMenuNechsteLagerplatz.Text = "Nächster Lagerplatz";
            this.BelPosMenuNechsteLagerplatz.Click += new System.EventHandler(this.BelPosMenuNechsteLagerplatz_Click);
            // 
            // BelPosMenuAnzahlEtiketten
            // 
            this.BelPosMenuAnzahlEtiketten.Text = "Artikel-Etiketten drucken";
            this.BelPosMenuAnzahlEtiketten.Click += new System.EventHandler(this.BelPosMenuAnzahlEtiketten_Click);
            // 
            // BelPosMenuMemo
            // 
            this.BelPosMenuMemo.Text = "Memo";
            this.BelPosMenuMemo.Click += new System.EventHandler(this.BelPosMenuMemo_Click);
            // 
            // BelPosMenuEinstellungen
            // 
            this.BelPosMenuEinstellungen.Text = "Einstellungen";
            this.BelPosMenuEinstellungen.Click += new System.EventHandler(this.BelPosMenuEinstellungen_Click);
            // 
            // panelBelegartAuswahl
            // 
            this.panelBelegartAuswahl.BackColor = System.Drawing.Color.White;
            this.panelBelegartAuswahl.Controls.Add(this.imgBelegartAuswahlZurueck);
            this.panelBelegartAuswahl.Controls.Add(this.lstBelegarten);
            this.panelBelegartAuswahl.Location = new System.Drawing.Point(515, 0);
            this.panelBelegartAuswahl.Name = "panelBelegartAuswahl";
            this.panelBelegartAuswahl.Size = new System.Drawing.Size(240, 300);
            this.panelBelegartAuswahl.Visible = false;
            // 
            // imgBelegartAuswahlZurueck
            // 
            this.imgBelegartAuswahlZurueck.BackColor = System.Drawing.Color.White;
            this.imgBelegartAuswahlZurueck.Location = new System.Drawing.Point(4, 239);
            this.imgBelegartAuswahlZurueck.Name = "imgBelegartAuswahlZurueck";
            this.imgBelegartAuswahlZurueck.Size = new System.Drawing.Size(230, 35);
            this.imgBelegartAuswahlZurueck.Tag = "";
            this.imgBelegartAuswahlZurueck.Click += new System.EventHandler(this.imgBelegartAuswahlZurueck_Click);
            this.imgBelegartAuswahlZurueck.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgBelegartAuswahlZurueck_MouseDown);
            this.imgBelegartAuswahlZurueck.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgBelegartAuswahlZurueck_MouseUp);
            // 
            // lstBelegarten
            // 
            this.lstBelegarten.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lstBelegarten.Location = new System.Drawing.Point(2, 0);
            this.lstBelegarten.Name = "lstBelegarten";
            this.lstBelegarten.Size = new System.Drawing.Size(234, 230);
            this.lstBelegarten.TabIndex = 7;
            this.lstBelegarten.SelectedIndexChanged += new System.EventHandler(this.lstBelegarten_SelectedIndexChanged);
            // 
            // panelMain
            // 
            this.panelMain.BackColor = System.Drawing.Color.White;
            this.panelMain.Controls.Add(this.imgMainAbmelden);
            this.panelMain.Controls.Add(this.imgMainDatenSenden);
            this.panelMain.Controls.Add(this.imgEtikettierung);
            this.panelMain.Controls.Add(this.imgProduktion);
            this.panelMain.Controls.Add(this.imgMainSondereBelege);
            this.panelMain.Controls.Add(this.imgMainLager);
            this.panelMain.Controls.Add(this.imgMainVerkauf);
            this.panelMain.Controls.Add(this.imgMainEinkauf);
            this.panelMain.Location = new System.Drawing.Point(259, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(240, 300);
            this.panelMain.Visible = false;
            // 
            // imgMainAbmelden
            // 
            this.imgMainAbmelden.Location = new System.Drawing.Point(5, 216);
            this.imgMainAbmelden.Name = "imgMainAbmelden";
            this.imgMainAbmelden.Size = new System.Drawing.Size(113, 47);
            this.imgMainAbmelden.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgMainAbmelden.Tag = "Abmelden";
            this.imgMainAbmelden.Click += new System.EventHandler(this.btnMainAbmelden_Click);
            this.imgMainAbmelden.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgMainAbmelden.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgMainAbmelden.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgMainDatenSenden
            // 
            this.imgMainDatenSenden.Location = new System.Drawing.Point(121, 216);
            this.imgMainDatenSenden.Name = "imgMainDatenSenden";
            this.imgMainDatenSenden.Size = new System.Drawing.Size(113, 47);
            this.imgMainDatenSenden.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgMainDatenSenden.Tag = "Daten senden";
            this.imgMainDatenSenden.Click += new System.EventHandler(this.btnMainDatenSenden_Click);
            this.imgMainDatenSenden.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgMainDatenSenden.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgMainDatenSenden.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgEtikettierung
            // 
            this.imgEtikettierung.Location = new System.Drawing.Point(5, 145);
            this.imgEtikettierung.Name = "imgEtikettierung";
            this.imgEtikettierung.Size = new System.Drawing.Size(113, 67);
            this.imgEtikettierung.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgEtikettierung.Tag = "Etikettierung";
            this.imgEtikettierung.Click += new System.EventHandler(this.belegartenClic);
            this.imgEtikettierung.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgEtikettierung.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgEtikettierung.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgProduktion
            // 
            this.imgProduktion.Location = new System.Drawing.Point(121, 74);
            this.imgProduktion.Name = "imgProduktion";
            this.imgProduktion.Size = new System.Drawing.Size(113, 67);
            this.imgProduktion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgProduktion.Tag = "Produktion";
            this.imgProduktion.Click += new System.EventHandler(this.belegartenClic);
            this.imgProduktion.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgProduktion.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgProduktion.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgMainSondereBelege
            // 
            this.imgMainSondereBelege.Location = new System.Drawing.Point(121, 145);
            this.imgMainSondereBelege.Name = "imgMainSondereBelege";
            this.imgMainSondereBelege.Size = new System.Drawing.Size(113, 67);
            this.imgMainSondereBelege.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgMainSondereBelege.Tag = "Sonderbelege";
            this.imgMainSondereBelege.Click += new System.EventHandler(this.belegartenClic);
            this.imgMainSondereBelege.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgMainSondereBelege.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgMainSondereBelege.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgMainLager
            // 
            this.imgMainLager.Location = new System.Drawing.Point(5, 74);
            this.imgMainLager.Name = "imgMainLager";
            this.imgMainLager.Size = new System.Drawing.Size(113, 67);
            this.imgMainLager.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgMainLager.Tag = "Lager";
            this.imgMainLager.Click += new System.EventHandler(this.belegartenClic);
            this.imgMainLager.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgMainLager.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgMainLager.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgMainVerkauf
            // 
            this.imgMainVerkauf.Location = new System.Drawing.Point(121, 4);
            this.imgMainVerkauf.Name = "imgMainVerkauf";
            this.imgMainVerkauf.Size = new System.Drawing.Size(113, 67);
            this.imgMainVerkauf.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgMainVerkauf.Tag = "Verkauf";
            this.imgMainVerkauf.Click += new System.EventHandler(this.belegartenClic);
            this.imgMainVerkauf.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgMainVerkauf.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgMainVerkauf.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgMainEinkauf
            // 
            this.imgMainEinkauf.Location = new System.Drawing.Point(5, 4);
            this.imgMainEinkauf.Name = "imgMainEinkauf";
            this.imgMainEinkauf.Size = new System.Drawing.Size(113, 67);
            this.imgMainEinkauf.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgMainEinkauf.Tag = "Einkauf";
            this.imgMainEinkauf.Click += new System.EventHandler(this.belegartenClic);
            this.imgMainEinkauf.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgMainEinkauf.Paint += new System.Windows.Forms.PaintEventHandler(this.imgMainEinkauf_Paint);
            this.imgMainEinkauf.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // panelAnmeldung
            // 
            this.panelAnmeldung.BackColor = System.Drawing.Color.White;
            this.panelAnmeldung.Controls.Add(this.lblHostIP);
            this.panelAnmeldung.Controls.Add(this.imgAnmeldungOpenFileDialog);
            this.panelAnmeldung.Controls.Add(this.imgLogo);
            this.panelAnmeldung.Controls.Add(this.imgAnmeldungAnmelden);
            this.panelAnmeldung.Controls.Add(this.imgBeenden);
            this.panelAnmeldung.Controls.Add(this.imgAnmeldungMandant);
            this.panelAnmeldung.Controls.Add(this.imgAnmeldungErfasser);
            this.panelAnmeldung.Controls.Add(this.imgAnmeldungPasswort);
            this.panelAnmeldung.Controls.Add(this.imgDatenbank);
            this.panelAnmeldung.Controls.Add(this.lblVersion);
            this.panelAnmeldung.Controls.Add(this.txtAnmeldungPasswort);
            this.panelAnmeldung.Controls.Add(this.cboAnmeldungErfasser);
            this.panelAnmeldung.Controls.Add(this.cboAnmeldungMandant);
            this.panelAnmeldung.Controls.Add(this.txtAnmeldungDBPath);
            this.panelAnmeldung.Location = new System.Drawing.Point(0, 0);
            this.panelAnmeldung.Name = "panelAnmeldung";
            this.panelAnmeldung.Size = new System.Drawing.Size(240, 300);
            this.panelAnmeldung.Visible = false;
            // 
            // lblHostIP
            // 
            this.lblHostIP.BackColor = System.Drawing.Color.White;
            this.lblHostIP.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Regular);
            this.lblHostIP.Location = new System.Drawing.Point(2, 159);
            this.lblHostIP.Name = "lblHostIP";
            this.lblHostIP.Size = new System.Drawing.Size(234, 15);
            this.lblHostIP.Text = "IP";
            this.lblHostIP.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // imgAnmeldungOpenFileDialog
            // 
            this.imgAnmeldungOpenFileDialog.Location = new System.Drawing.Point(206, 55);
            this.imgAnmeldungOpenFileDialog.Name = "imgAnmeldungOpenFileDialog";
            this.imgAnmeldungOpenFileDialog.Size = new System.Drawing.Size(23, 23);
            this.imgAnmeldungOpenFileDialog.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.imgAnmeldungOpenFileDialog.Click += new System.EventHandler(this.btnAnmeldungOpenFileDialog_Click);
            this.imgAnmeldungOpenFileDialog.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgAnmeldungOpenFileDialog.Paint += new System.Windows.Forms.PaintEventHandler(this.pictureBox1_Paint);
            this.imgAnmeldungOpenFileDialog.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgLogo
            // 
            this.imgLogo.Image = ((System.Drawing.Image)(resources.GetObject("imgLogo.Image")));
            this.imgLogo.Location = new System.Drawing.Point(37, 4);
            this.imgLogo.Name = "imgLogo";
            this.imgLogo.Size = new System.Drawing.Size(185, 49);
            this.imgLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            // 
            // imgAnmeldungAnmelden
            // 
            this.imgAnmeldungAnmelden.BackColor = System.Drawing.Color.White;
            this.imgAnmeldungAnmelden.Location = new System.Drawing.Point(2, 182);
            this.imgAnmeldungAnmelden.Name = "imgAnmeldungAnmelden";
            this.imgAnmeldungAnmelden.Size = new System.Drawing.Size(115, 30);
            this.imgAnmeldungAnmelden.Tag = "";
            this.imgAnmeldungAnmelden.Click += new System.EventHandler(this.btnAnmeldungAnmelden_Click);
            this.imgAnmeldungAnmelden.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgAnmeldungAnmelden.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgBeenden
            // 
            this.imgBeenden.Location = new System.Drawing.Point(121, 182);
            this.imgBeenden.Name = "imgBeenden";
            this.imgBeenden.Size = new System.Drawing.Size(115, 30);
            this.imgBeenden.Tag = "";
            this.imgBeenden.Click += new System.EventHandler(this.btnBeenden_Click);
            this.imgBeenden.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseDown);
            this.imgBeenden.Paint += new System.Windows.Forms.PaintEventHandler(this.imgBeenden_Paint);
            this.imgBeenden.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgMainEinkauf_MouseUp);
            // 
            // imgAnmeldungMandant
            // 
            this.imgAnmeldungMandant.Location = new System.Drawing.Point(8, 79);
            this.imgAnmeldungMandant.Name = "imgAnmeldungMandant";
            this.imgAnmeldungMandant.Size = new System.Drawing.Size(27, 22);
            // 
            // imgAnmeldungErfasser
            // 
            this.imgAnmeldungErfasser.Location = new System.Drawing.Point(8, 104);
            this.imgAnmeldungErfasser.Name = "imgAnmeldungErfasser";
            this.imgAnmeldungErfasser.Size = new System.Drawing.Size(27, 22);
            // 
            // imgAnmeldungPasswort
            // 
            this.imgAnmeldungPasswort.Location = new System.Drawing.Point(8, 129);
            this.imgAnmeldungPasswort.Name = "imgAnmeldungPasswort";
            this.imgAnmeldungPasswort.Size = new System.Drawing.Size(27, 22);
            // 
            // imgDatenbank
            // 
            this.imgDatenbank.Location = new System.Drawing.Point(8, 55);
            this.imgDatenbank.Name = "imgDatenbank";
            this.imgDatenbank.Size = new System.Drawing.Size(27, 22);
            // 
            // lblVersion
            // 
            this.lblVersion.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.lblVersion.BackColor = System.Drawing.Color.White;
            this.lblVersion.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblVersion.Location = new System.Drawing.Point(2, 216);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(234, 16);
            this.lblVersion.Text = "Version";
            this.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // txtAnmeldungPasswort
            // 
            this.txtAnmeldungPasswort.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.txtAnmeldungPasswort.Location = new System.Drawing.Point(37, 129);
            this.txtAnmeldungPasswort.Name = "txtAnmeldungPasswort";
            this.txtAnmeldungPasswort.PasswordChar = '*';
            this.txtAnmeldungPasswort.Size = new System.Drawing.Size(192, 21);
            this.txtAnmeldungPasswort.TabIndex = 10;
            this.txtAnmeldungPasswort.GotFocus += new System.EventHandler(this.txtAnmeldungPasswort_GotFocus);
            this.txtAnmeldungPasswort.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtAnmeldungPasswort_KeyPress);
            // 
            // cboAnmeldungErfasser
            // 
            this.cboAnmeldungErfasser.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.cboAnmeldungErfasser.Location = new System.Drawing.Point(37, 104);
            this.cboAnmeldungErfasser.Name = "cboAnmeldungErfasser";
            this.cboAnmeldungErfasser.Size = new System.Drawing.Size(192, 22);
            this.cboAnmeldungErfasser.TabIndex = 12;
            this.cboAnmeldungErfasser.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cboAnmeldungErfasser_KeyPress);
            this.cboAnmeldungErfasser.TextChanged += new System.EventHandler(this.cboAnmeldungErfasser_TextChanged);
            // 
            // cboAnmeldungMandant
            // 
            this.cboAnmeldungMandant.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.cboAnmeldungMandant.Location = new System.Drawing.Point(37, 79);
            this.cboAnmeldungMandant.Name = "cboAnmeldungMandant";
            this.cboAnmeldungMandant.Size = new System.Drawing.Size(192, 22);
            this.cboAnmeldungMandant.TabIndex = 13;
            this.cboAnmeldungMandant.SelectedIndexChanged += new System.EventHandler(this.cboAnmeldungMandant_SelectedIndexChanged);
            // 
            // txtAnmeldungDBPath
            // 
            this.txtAnmeldungDBPath.Enabled = false;
            this.txtAnmeldungDBPath.Location = new System.Drawing.Point(37, 55);
            this.txtAnmeldungDBPath.Name = "txtAnmeldungDBPath";
            this.txtAnmeldungDBPath.Size = new System.Drawing.Size(167, 21);
            this.txtAnmeldungDBPath.TabIndex = 14;
            // 
            // panelBelegPosition
            // 
            this.panelBelegPosition.BackColor = System.Drawing.Color.White;
            this.panelBelegPosition.Controls.Add(this.lblPosInfo4);
            this.panelBelegPosition.Controls.Add(this.lblPosInfo3);
            this.panelBelegPosition.Controls.Add(this.lblPosInfo2);
            this.panelBelegPosition.Controls.Add(this.btnPosArtikelSuche);
            this.panelBelegPosition.Controls.Add(this.txtPosArtikel);
            this.panelBelegPosition.Controls.Add(this.txtVE_temp);
            this.panelBelegPosition.Controls.Add(this.lblPosRestColliPos);
            this.panelBelegPosition.Controls.Add(this.btnPosPaletteEnde);
            this.panelBelegPosition.Controls.Add(this.lblPosFreigabeart2);
            this.panelBelegPosition.Controls.Add(this.lblPosMengeneinheit);
            this.panelBelegPosition.Controls.Add(this.lblPosSpeicherStatus);
            this.panelBelegPosition.Controls.Add(this.btnPosBuchenOnlineProduktion);
            this.panelBelegPosition.Controls.Add(this.btnPosAufloesenOnlineProduktion);
            this.panelBelegPosition.Controls.Add(this.btnPosSchliessen);
            this.panelBelegPosition.Controls.Add(this.btnPosPaletteStart);
            this.panelBelegPosition.Controls.Add(this.lblPosFreigabeartStatus);
            this.panelBelegPosition.Controls.Add(this.lblPosStatustext);
            this.panelBelegPosition.Controls.Add(this.lblPosBelegPosMege);
            this.panelBelegPosition.Controls.Add(this.btnPosFreigegebeArt);
            this.panelBelegPosition.Controls.Add(this.btnPosEinenVor);
            this.panelBelegPosition.Controls.Add(this.btnPosEinenZurueck);
            this.panelBelegPosition.Controls.Add(this.btnPosAbbrechen);
            this.panelBelegPosition.Controls.Add(this.btnPosBelegSpeichern);
            this.panelBelegPosition.Controls.Add(this.btnPosNeu);
            this.panelBelegPosition.Controls.Add(this.lblPosRestMengePos);
            this.panelBelegPosition.Controls.Add(this.lblPosRestMenge);
            this.panelBelegPosition.Controls.Add(this.txtPosMenge2);
            this.panelBelegPosition.Controls.Add(this.txtPosMenge);
            this.panelBelegPosition.Controls.Add(this.lblPosMenge);
            this.panelBelegPosition.Controls.Add(this.lblPosInfo1);
            this.panelBelegPosition.Controls.Add(this.lblPosArtikel);
            this.panelBelegPosition.Controls.Add(this.btnPosLagerplatzauswahl);
            this.panelBelegPosition.Controls.Add(this.txtPosLagerplatz);
            this.panelBelegPosition.Controls.Add(this.lblPosLagerplatz);
            this.panelBelegPosition.Location = new System.Drawing.Point(770, 0);
            this.panelBelegPosition.Name = "panelBelegPosition";
            this.panelBelegPosition.Size = new System.Drawing.Size(240, 300);
            this.panelBelegPosition.Visible = false;
            // 
            // lblPosInfo4
            // 
            this.lblPosInfo4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosInfo4.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblPosInfo4.Location = new System.Drawing.Point(5, 97);
            this.lblPosInfo4.Name = "lblPosInfo4";
            this.lblPosInfo4.Size = new System.Drawing.Size(230, 15);
            // 
            // lblPosInfo3
            // 
            this.lblPosInfo3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosInfo3.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblPosInfo3.Location = new System.Drawing.Point(5, 81);
            this.lblPosInfo3.Name = "lblPosInfo3";
            this.lblPosInfo3.Size = new System.Drawing.Size(230, 15);
            // 
            // lblPosInfo2
            // 
            this.lblPosInfo2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosInfo2.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblPosInfo2.Location = new System.Drawing.Point(5, 65);
            this.lblPosInfo2.Name = "lblPosInfo2";
            this.lblPosInfo2.Size = new System.Drawing.Size(230, 15);
            this.lblPosInfo2.Tag = "";
            // 
            // btnPosArtikelSuche
            // 
            this.btnPosArtikelSuche.BackColor = System.Drawing.Color.LightGray;
            this.btnPosArtikelSuche.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular);
            this.btnPosArtikelSuche.Location = new System.Drawing.Point(208, 26);
            this.btnPosArtikelSuche.Name = "btnPosArtikelSuche";
            this.btnPosArtikelSuche.Size = new System.Drawing.Size(27, 22);
            this.btnPosArtikelSuche.TabIndex = 5;
            this.btnPosArtikelSuche.Text = "...";
            this.btnPosArtikelSuche.Click += new System.EventHandler(this.btnArtikelSuche_Click);
            // 
            // txtPosArtikel
            // 
            this.txtPosArtikel.AcceptsTab = true;
            this.txtPosArtikel.Location = new System.Drawing.Point(75, 25);
            this.txtPosArtikel.Name = "txtPosArtikel";
            this.txtPosArtikel.Size = new System.Drawing.Size(133, 21);
            this.txtPosArtikel.TabIndex = 5;
            this.txtPosArtikel.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPosArtikel_KeyPress);
            this.txtPosArtikel.Validating += new System.ComponentModel.CancelEventHandler(this.txtPosEAN_Validating);
            // 
            // txtVE_temp
            // 
            this.txtVE_temp.AcceptsTab = true;
            this.txtVE_temp.Location = new System.Drawing.Point(75, 32);
            this.txtVE_temp.Name = "txtVE_temp";
            this.txtVE_temp.Size = new System.Drawing.Size(160, 21);
            this.txtVE_temp.TabIndex = 58;
            this.txtVE_temp.Visible = false;
            // 
            // lblPosRestColliPos
            // 
            this.lblPosRestColliPos.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosRestColliPos.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblPosRestColliPos.Location = new System.Drawing.Point(156, 138);
            this.lblPosRestColliPos.Name = "lblPosRestColliPos";
            this.lblPosRestColliPos.Size = new System.Drawing.Size(79, 18);
            // 
            // btnPosPaletteEnde
            // 
            this.btnPosPaletteEnde.BackColor = System.Drawing.Color.LightGray;
            this.btnPosPaletteEnde.Location = new System.Drawing.Point(164, 249);
            this.btnPosPaletteEnde.Name = "btnPosPaletteEnde";
            this.btnPosPaletteEnde.Size = new System.Drawing.Size(70, 34);
            this.btnPosPaletteEnde.TabIndex = 44;
            this.btnPosPaletteEnde.Text = "VE Ende";
            this.btnPosPaletteEnde.Visible = false;
            this.btnPosPaletteEnde.Click += new System.EventHandler(this.btnPosPaletteEnde_Click);
            // 
            // lblPosFreigabeart2
            // 
            this.lblPosFreigabeart2.BackColor = System.Drawing.Color.White;
            this.lblPosFreigabeart2.Location = new System.Drawing.Point(98, 288);
            this.lblPosFreigabeart2.Name = "lblPosFreigabeart2";
            this.lblPosFreigabeart2.Size = new System.Drawing.Size(72, 16);
            this.lblPosFreigabeart2.Text = "FreigabeStatus";
            this.lblPosFreigabeart2.Visible = false;
            // 
            // lblPosMengeneinheit
            // 
            this.lblPosMengeneinheit.BackColor = System.Drawing.Color.White;
            this.lblPosMengeneinheit.Location = new System.Drawing.Point(47, 119);
            this.lblPosMengeneinheit.Name = "lblPosMengeneinheit";
            this.lblPosMengeneinheit.Size = new System.Drawing.Size(28, 16);
            this.lblPosMengeneinheit.Text = "VPEEE";
            // 
            // lblPosSpeicherStatus
            // 
            this.lblPosSpeicherStatus.BackColor = System.Drawing.Color.Transparent;
            this.lblPosSpeicherStatus.ForeColor = System.Drawing.Color.Blue;
            this.lblPosSpeicherStatus.Location = new System.Drawing.Point(85, 194);
            this.lblPosSpeicherStatus.Name = "lblPosSpeicherStatus";
            this.lblPosSpeicherStatus.Size = new System.Drawing.Size(148, 15);
            this.lblPosSpeicherStatus.Visible = false;
            // 
            // btnPosBuchenOnlineProduktion
            // 
            this.btnPosBuchenOnlineProduktion.BackColor = System.Drawing.Color.LightGray;
            this.btnPosBuchenOnlineProduktion.Location = new System.Drawing.Point(127, 249);
            this.btnPosBuchenOnlineProduktion.Name = "btnPosBuchenOnlineProduktion";
            this.btnPosBuchenOnlineProduktion.Size = new System.Drawing.Size(70, 34);
            this.btnPosBuchenOnlineProduktion.TabIndex = 34;
            this.btnPosBuchenOnlineProduktion.Text = "Buchen";
            this.btnPosBuchenOnlineProduktion.Visible = false;
            this.btnPosBuchenOnlineProduktion.Click += new System.EventHandler(this.btnPosBuchen_Click);
            // 
            // btnPosAufloesenOnlineProduktion
            // 
            this.btnPosAufloesenOnlineProduktion.BackColor = System.Drawing.Color.LightGray;
            this.btnPosAufloesenOnlineProduktion.Location = new System.Drawing.Point(86, 249);
            this.btnPosAufloesenOnlineProduktion.Name = "btnPosAufloesenOnlineProduktion";
            this.btnPosAufloesenOnlineProduktion.Size = new System.Drawing.Size(70, 34);
            this.btnPosAufloesenOnlineProduktion.TabIndex = 33;
            this.btnPosAufloesenOnlineProduktion.Text = "Auflösen";
            this.btnPosAufloesenOnlineProduktion.Visible = false;
            this.btnPosAufloesenOnlineProduktion.Click += new System.EventHandler(this.btnPosAufloesen_Click);
            // 
            // btnPosSchliessen
            // 
            this.btnPosSchliessen.BackColor = System.Drawing.Color.LightGray;
            this.btnPosSchliessen.Location = new System.Drawing.Point(43, 249);
            this.btnPosSchliessen.Name = "btnPosSchliessen";
            this.btnPosSchliessen.Size = new System.Drawing.Size(70, 34);
            this.btnPosSchliessen.TabIndex = 32;
            this.btnPosSchliessen.Tag = "203";
            this.btnPosSchliessen.Text = "Schliessen";
            this.btnPosSchliessen.Visible = false;
            this.btnPosSchliessen.Click += new System.EventHandler(this.btnPosSchliessen_Click);
            // 
            // btnPosPaletteStart
            // 
            this.btnPosPaletteStart.BackColor = System.Drawing.Color.LightGray;
            this.btnPosPaletteStart.Location = new System.Drawing.Point(5, 199);
            this.btnPosPaletteStart.Name = "btnPosPaletteStart";
            this.btnPosPaletteStart.Size = new System.Drawing.Size(70, 34);
            this.btnPosPaletteStart.TabIndex = 31;
            this.btnPosPaletteStart.Text = "VE Start";
            this.btnPosPaletteStart.Visible = false;
            this.btnPosPaletteStart.Click += new System.EventHandler(this.btnPosPaletteStart_Click);
            // 
            // lblPosFreigabeartStatus
            // 
            this.lblPosFreigabeartStatus.BackColor = System.Drawing.Color.White;
            this.lblPosFreigabeartStatus.Location = new System.Drawing.Point(3, 288);
            this.lblPosFreigabeartStatus.Name = "lblPosFreigabeartStatus";
            this.lblPosFreigabeartStatus.Size = new System.Drawing.Size(72, 16);
            this.lblPosFreigabeartStatus.Text = "FreigabeStatus";
            this.lblPosFreigabeartStatus.Visible = false;
            // 
            // lblPosStatustext
            // 
            this.lblPosStatustext.BackColor = System.Drawing.Color.White;
            this.lblPosStatustext.ForeColor = System.Drawing.Color.Blue;
            this.lblPosStatustext.Location = new System.Drawing.Point(7, 233);
            this.lblPosStatustext.Name = "lblPosStatustext";
            this.lblPosStatustext.Size = new System.Drawing.Size(228, 15);
            this.lblPosStatustext.Text = "Statustext";
            // 
            // lblPosBelegPosMege
            // 
            this.lblPosBelegPosMege.BackColor = System.Drawing.Color.Transparent;
            this.lblPosBelegPosMege.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
            this.lblPosBelegPosMege.Location = new System.Drawing.Point(124, 215);
            this.lblPosBelegPosMege.Name = "lblPosBelegPosMege";
            this.lblPosBelegPosMege.Size = new System.Drawing.Size(70, 14);
            this.lblPosBelegPosMege.Text = "000/000";
            this.lblPosBelegPosMege.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnPosFreigegebeArt
            // 
            this.btnPosFreigegebeArt.BackColor = System.Drawing.Color.LightGray;
            this.btnPosFreigegebeArt.Location = new System.Drawing.Point(3, 249);
            this.btnPosFreigegebeArt.Name = "btnPosFreigegebeArt";
            this.btnPosFreigegebeArt.Size = new System.Drawing.Size(70, 34);
            this.btnPosFreigegebeArt.TabIndex = 24;
            this.btnPosFreigegebeArt.Tag = "202";
            this.btnPosFreigegebeArt.Text = "Sperren";
            this.btnPosFreigegebeArt.Visible = false;
            this.btnPosFreigegebeArt.Click += new System.EventHandler(this.btnPosFreigabe_Click);
            // 
            // btnPosEinenVor
            // 
            this.btnPosEinenVor.BackColor = System.Drawing.Color.LightGray;
            this.btnPosEinenVor.Location = new System.Drawing.Point(199, 213);
            this.btnPosEinenVor.Name = "btnPosEinenVor";
            this.btnPosEinenVor.Size = new System.Drawing.Size(35, 20);
            this.btnPosEinenVor.TabIndex = 22;
            this.btnPosEinenVor.Text = ">";
            this.btnPosEinenVor.Click += new System.EventHandler(this.btnPosEinenVor_Click);
            // 
            // btnPosEinenZurueck
            // 
            this.btnPosEinenZurueck.BackColor = System.Drawing.Color.LightGray;
            this.btnPosEinenZurueck.Location = new System.Drawing.Point(85, 213);
            this.btnPosEinenZurueck.Name = "btnPosEinenZurueck";
            this.btnPosEinenZurueck.Size = new System.Drawing.Size(35, 20);
            this.btnPosEinenZurueck.TabIndex = 21;
            this.btnPosEinenZurueck.Text = "<";
            this.btnPosEinenZurueck.Click += new System.EventHandler(this.btnPosEinenZurueck_Click);
            // 
            // btnPosAbbrechen
            // 
            this.btnPosAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnPosAbbrechen.Location = new System.Drawing.Point(165, 158);
            this.btnPosAbbrechen.Name = "btnPosAbbrechen";
            this.btnPosAbbrechen.Size = new System.Drawing.Size(70, 34);
            this.btnPosAbbrechen.TabIndex = 19;
            this.btnPosAbbrechen.Tag = "184";
            this.btnPosAbbrechen.Text = "Abbrechen";
            this.btnPosAbbrechen.Click += new System.EventHandler(this.btnPosAbbrechen_Click);
            // 
            // btnPosBelegSpeichern
            // 
            this.btnPosBelegSpeichern.BackColor = System.Drawing.Color.LightGray;
            this.btnPosBelegSpeichern.Location = new System.Drawing.Point(85, 158);
            this.btnPosBelegSpeichern.Name = "btnPosBelegSpeichern";
            this.btnPosBelegSpeichern.Size = new System.Drawing.Size(70, 34);
            this.btnPosBelegSpeichern.TabIndex = 18;
            this.btnPosBelegSpeichern.Tag = "201";
            this.btnPosBelegSpeichern.Text = "Speichern";
            this.btnPosBelegSpeichern.Click += new System.EventHandler(this.btnBelegSpeichern_Click);
            // 
            // btnPosNeu
            // 
            this.btnPosNeu.BackColor = System.Drawing.Color.LightGray;
            this.btnPosNeu.Location = new System.Drawing.Point(5, 158);
            this.btnPosNeu.Name = "btnPosNeu";
            this.btnPosNeu.Size = new System.Drawing.Size(70, 34);
            this.btnPosNeu.TabIndex = 17;
            this.btnPosNeu.Tag = "200";
            this.btnPosNeu.Text = "Neu";
            this.btnPosNeu.Click += new System.EventHandler(this.btnPosNeu_Click);
            // 
            // lblPosRestMengePos
            // 
            this.lblPosRestMengePos.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosRestMengePos.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblPosRestMengePos.Location = new System.Drawing.Point(75, 138);
            this.lblPosRestMengePos.Name = "lblPosRestMengePos";
            this.lblPosRestMengePos.Size = new System.Drawing.Size(79, 18);
            // 
            // lblPosRestMenge
            // 
            this.lblPosRestMenge.BackColor = System.Drawing.Color.White;
            this.lblPosRestMenge.Location = new System.Drawing.Point(5, 138);
            this.lblPosRestMenge.Name = "lblPosRestMenge";
            this.lblPosRestMenge.Size = new System.Drawing.Size(70, 18);
            this.lblPosRestMenge.Tag = "199";
            this.lblPosRestMenge.Text = "Restmenge";
            this.lblPosRestMenge.Visible = false;
            // 
            // txtPosMenge2
            // 
            this.txtPosMenge2.Location = new System.Drawing.Point(156, 114);
            this.txtPosMenge2.Name = "txtPosMenge2";
            this.txtPosMenge2.Size = new System.Drawing.Size(79, 21);
            this.txtPosMenge2.TabIndex = 14;
            this.txtPosMenge2.GotFocus += new System.EventHandler(this.txtPosMenge2_GotFocus);
            this.txtPosMenge2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
            this.txtPosMenge2.Validating += new System.ComponentModel.CancelEventHandler(this.txtPosMenge2_Validating);
            // 
            // txtPosMenge
            // 
            this.txtPosMenge.Location = new System.Drawing.Point(75, 114);
            this.txtPosMenge.Name = "txtPosMenge";
            this.txtPosMenge.Size = new System.Drawing.Size(79, 21);
            this.txtPosMenge.TabIndex = 13;
            this.txtPosMenge.GotFocus += new System.EventHandler(this.txtPosMenge_GotFokus);
            this.txtPosMenge.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPosMenge_KeyPress);
            this.txtPosMenge.LostFocus += new System.EventHandler(this.txtPosMenge_LostFocus);
            this.txtPosMenge.Validating += new System.ComponentModel.CancelEventHandler(this.txtPosMenge_Validating);
            // 
            // lblPosMenge
            // 
            this.lblPosMenge.BackColor = System.Drawing.Color.White;
            this.lblPosMenge.Location = new System.Drawing.Point(5, 119);
            this.lblPosMenge.Name = "lblPosMenge";
            this.lblPosMenge.Size = new System.Drawing.Size(41, 16);
            this.lblPosMenge.Tag = "196";
            this.lblPosMenge.Text = "Menge";
            // 
            // lblPosInfo1
            // 
            this.lblPosInfo1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosInfo1.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblPosInfo1.Location = new System.Drawing.Point(5, 49);
            this.lblPosInfo1.Name = "lblPosInfo1";
            this.lblPosInfo1.Size = new System.Drawing.Size(230, 15);
            // 
            // lblPosArtikel
            // 
            this.lblPosArtikel.BackColor = System.Drawing.Color.White;
            this.lblPosArtikel.Location = new System.Drawing.Point(5, 30);
            this.lblPosArtikel.Name = "lblPosArtikel";
            this.lblPosArtikel.Size = new System.Drawing.Size(70, 16);
            this.lblPosArtikel.Text = "Artikel";
            // 
            // btnPosLagerplatzauswahl
            // 
            this.btnPosLagerplatzauswahl.BackColor = System.Drawing.Color.LightGray;
            this.btnPosLagerplatzauswahl.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular);
            this.btnPosLagerplatzauswahl.Location = new System.Drawing.Point(208, 4);
            this.btnPosLagerplatzauswahl.Name = "btnPosLagerplatzauswahl";
            this.btnPosLagerplatzauswahl.Size = new System.Drawing.Size(27, 22);
            this.btnPosLagerplatzauswahl.TabIndex = 2;
            this.btnPosLagerplatzauswahl.Text = "...";
            this.btnPosLagerplatzauswahl.Click += new System.EventHandler(this.btnPosLagerplatzauswahl_Click);
            // 
            // txtPosLagerplatz
            // 
            this.txtPosLagerplatz.AcceptsReturn = true;
            this.txtPosLagerplatz.Enabled = false;
            this.txtPosLagerplatz.Location = new System.Drawing.Point(75, 3);
            this.txtPosLagerplatz.Name = "txtPosLagerplatz";
            this.txtPosLagerplatz.Size = new System.Drawing.Size(133, 21);
            this.txtPosLagerplatz.TabIndex = 2;
            this.txtPosLagerplatz.GotFocus += new System.EventHandler(this.txtPosLagerplatz_GotFocus);
            this.txtPosLagerplatz.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPosLagerplatz_KeyPress);
            this.txtPosLagerplatz.Validating += new System.ComponentModel.CancelEventHandler(this.txtPosLagerplatz_Validating);
            // 
            // lblPosLagerplatz
            // 
            this.lblPosLagerplatz.BackColor = System.Drawing.Color.White;
            this.lblPosLagerplatz.Location = new System.Drawing.Point(5, 8);
            this.lblPosLagerplatz.Name = "lblPosLagerplatz";
            this.lblPosLagerplatz.Size = new System.Drawing.Size(70, 16);
            this.lblPosLagerplatz.Tag = "193";
            this.lblPosLagerplatz.Text = "Lagerplatz";
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(1126, 396);
            this.Controls.Add(this.panelBelegPosition);
            this.Controls.Add(this.panelBelegartAuswahl);
            this.Controls.Add(this.panelMain);
            this.Controls.Add(this.panelAnmeldung);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Menu = this.anmeldungsMenu;
            this.Name = "frmMain";
            this.Tag = "174";
            this.Text = "belnetor MDE";
            this.Deactivate += new System.EventHandler(this.frmMain_Deactivate);
            this.Activated += new System.EventHandler(this.frmMain_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmMain_Closing);
            this.Resize += new System.EventHandler(this.frmMain_Resize);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmMain_KeyDown);
            this.panelBelegartAuswahl.ResumeLayout(false);
            this.panelMain.ResumeLayout(false);
            this.panelAnmeldung.ResumeLayout(false);
            this.panelBelegPosition.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
	}
}
