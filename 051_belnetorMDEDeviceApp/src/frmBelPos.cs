/*
 * Builds a Windows Forms screen for one document position, with storage location, article,
 * description, two quantity boxes, save and cancel buttons, navigation arrows and a three-part
 * main menu. All controls sit on one panel that starts hidden. The constructor lays out the
 * controls, scales the form through FormScaler, and then applies the size and window state stored
 * in Konfigurator. On Win32NT, the Resize handler snaps the form back to Konfigurator.FormSize
 * whenever it is resized.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Data.SqlClient;


using belnetor.Waage.Core;

using NORDIC_MHL;
using System.ServiceModel.Configuration;
using Microsoft.WindowsCE.Forms;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Only InitializeComponent, the constructor and frmBelPos_Resize do any work; the Resize event
    /// is the only handler that InitializeComponent subscribes.
    /// </summary>
    public class frmBelPos : Form
    {
        /// <summary>
        /// Disposed in Dispose when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Holds every control on the form, so the form's own Controls collection contains only
        /// this panel; its designer size is 474 by 320 inside a 526 by 374 client area.
        /// </summary>
        private Panel panelBelegposition;
        /// <summary>
        /// Starts hidden, as do the Buchen, VE, Sperren and Schliessen buttons and the status,
        /// release and remaining-quantity labels.
        /// </summary>
        private Button btnPosAufloesen;
        private Button btnPosBuchen;
        /// <summary>
        /// Grey bold label under the quantity row, at the same x (75) and width (79) as
        /// txtPosMenge.
        /// </summary>
        private Label lblPosRestMengePos;
        private Label lblPosBezeichnung;
        private Button btnPosPalette;
        private Label lblPosSpeicherStatus;
        private Label lblPosLagerplatz;
        /// <summary>
        /// Starts disabled; btnPosLagerplatzauswahl sits to its right on the same row.
        /// </summary>
        private TextBox txtPosLagerplatz;
        private Button btnPosLagerplatzauswahl;
        private Label lblPosArtikel;
        /// <summary>
        /// AcceptsReturn and AcceptsTab are set, so Enter and Tab keystrokes go to this box instead
        /// of moving focus or triggering a default button.
        /// </summary>
        private TextBox txtPosArtikel;
        private Button btnPosArtikelSuche;
        private Label lblPosMenge;
        private Label lblPosMengeneinheit;
        private TextBox txtPosMenge;
        /// <summary>
        /// Second quantity box on the same row as txtPosMenge, at x 156, with the next tab index
        /// (14).
        /// </summary>
        private TextBox txtPosMenge2;
        private Button btnPosNeu;
        private Button btnPosBelegSpeichern;
        private Button btnPosAbbrechen;
        private Button btnPosZumAnfang;
        private Button btnPosEinenZurueck;
        /// <summary>
        /// Sits between the back and forward arrow buttons and shows centered bold text.
        /// </summary>
        private Label lblPosBelegPosMege;
        private Button btnPosEinenVor;
        private Button btnPosZumEnde;
        private Label lblPosStatustext;
        private Label lblPosFreigabeartStatus;
        private Label lblPosFreigabeart2;
        private Label lblPosRestMenge;
        private Button btnPosFreigegebeArt;
        private Button btnPosSchliessen;

        /// <summary>
        /// Becomes Form.Menu in InitializeComponent and has three top-level entries: BelPosMenu,
        /// BelPosMenuPosition and BelPosMenuEinstellungen.
        /// </summary>
        private MainMenu belegPosMenu;
        private MenuItem BelPosMenu;
        private MenuItem BelPosMenuNeu;
        private MenuItem BelPosMenuSpeichern;
        private MenuItem BelPosMenuAbbrechen;
        /// <summary>
        /// Submenu that groups the Belegdetails, Sollbelegdetails and Memo entries.
        /// </summary>
        private MenuItem BelPosMenuFenster;
        private MenuItem BelPosBelegdetails;
        private MenuItem BelPosSollbelegDetails;
        private MenuItem BelPosMemo;
        private MenuItem BelPosMenuBlattern;
        private MenuItem BelPosMenuReplicationRun;
        /// <summary>
        /// Submenu that groups seven position entries, from Lagerbestand to EAN Anlegen.
        /// </summary>
        private MenuItem BelPosMenuPosition;
        private MenuItem BelPosMenuLagerBestand;
        private MenuItem BelPosMenuAltestesMHD;
        private MenuItem BelPosMenuSeriennummern;
        private MenuItem BelPosMenuChargen;
        private MenuItem BelPosMenuVKPreise;
        private MenuItem BelPosMenuSollpositionErsetzen;
        private MenuItem BelPosMenuEanAnlegen;
        private MenuItem BelPosMenuEinstellungen;

        /// <summary> 
        /// Die verwendeten Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose (disposing is true), not
            // from the finalizer path.
            if (disposing && (components != null)) {
                components.Dispose();
            }
            // Runs in both cases, so the base form always frees its own handles.
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmBelPos));
            this.panelBelegposition = new Panel();
            this.btnPosAufloesen = new Button();
            this.btnPosBuchen = new Button();
            this.lblPosRestMengePos = new Label();
            this.lblPosBezeichnung = new Label();
            this.btnPosPalette = new Button();
            this.lblPosSpeicherStatus = new Label();
            this.lblPosLagerplatz = new Label();
            this.txtPosLagerplatz = new TextBox();
            this.btnPosLagerplatzauswahl = new Button();
            this.lblPosArtikel = new Label();
            this.txtPosArtikel = new TextBox();
            this.btnPosArtikelSuche = new Button();
            this.lblPosMenge = new Label();
            this.lblPosMengeneinheit = new Label();
            this.txtPosMenge = new TextBox();
            this.txtPosMenge2 = new TextBox();
            this.btnPosNeu = new Button();
            this.btnPosBelegSpeichern = new Button();
            this.btnPosAbbrechen = new Button();
            this.btnPosZumAnfang = new Button();
            this.btnPosEinenZurueck = new Button();
            this.lblPosBelegPosMege = new Label();
            this.btnPosEinenVor = new Button();
            this.btnPosZumEnde = new Button();
            this.lblPosStatustext = new Label();
            this.lblPosFreigabeartStatus = new Label();
            this.lblPosFreigabeart2 = new Label();
            this.lblPosRestMenge = new Label();
            this.btnPosFreigegebeArt = new Button();
            this.btnPosSchliessen = new Button();
            this.belegPosMenu = new MainMenu();
            this.BelPosMenu = new MenuItem();
            this.BelPosMenuNeu = new MenuItem();
            this.BelPosMenuSpeichern = new MenuItem();
            this.BelPosMenuAbbrechen = new MenuItem();
            this.BelPosMenuFenster = new MenuItem();
            this.BelPosBelegdetails = new MenuItem();
            this.BelPosSollbelegDetails = new MenuItem();
            this.BelPosMemo = new MenuItem();
            this.BelPosMenuBlattern = new MenuItem();
            this.BelPosMenuReplicationRun = new MenuItem();
            this.BelPosMenuPosition = new MenuItem();
            this.BelPosMenuLagerBestand = new MenuItem();
            this.BelPosMenuAltestesMHD = new MenuItem();
            this.BelPosMenuSeriennummern = new MenuItem();
            this.BelPosMenuChargen = new MenuItem();
            this.BelPosMenuVKPreise = new MenuItem();
            this.BelPosMenuSollpositionErsetzen = new MenuItem();
            this.BelPosMenuEanAnlegen = new MenuItem();
            this.BelPosMenuEinstellungen = new MenuItem();
            panelBelegposition.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelBelegposition
            // 
            this.panelBelegposition.BackColor = SystemColors.ActiveCaptionText;
            this.panelBelegposition.Controls.Add(this.btnPosAufloesen);
            this.panelBelegposition.Controls.Add(this.btnPosBuchen);
            this.panelBelegposition.Controls.Add(this.lblPosRestMengePos);
            this.panelBelegposition.Controls.Add(this.lblPosBezeichnung);
            this.panelBelegposition.Controls.Add(this.btnPosPalette);
            this.panelBelegposition.Controls.Add(this.lblPosSpeicherStatus);
            this.panelBelegposition.Controls.Add(this.lblPosLagerplatz);
            this.panelBelegposition.Controls.Add(this.txtPosLagerplatz);
            this.panelBelegposition.Controls.Add(this.btnPosLagerplatzauswahl);
            this.panelBelegposition.Controls.Add(this.lblPosArtikel);
            this.panelBelegposition.Controls.Add(this.txtPosArtikel);
            this.panelBelegposition.Controls.Add(this.btnPosArtikelSuche);
            this.panelBelegposition.Controls.Add(this.lblPosMenge);
            this.panelBelegposition.Controls.Add(this.lblPosMengeneinheit);
            this.panelBelegposition.Controls.Add(this.txtPosMenge);
            this.panelBelegposition.Controls.Add(this.txtPosMenge2);
            this.panelBelegposition.Controls.Add(this.btnPosNeu);
            this.panelBelegposition.Controls.Add(this.btnPosBelegSpeichern);
            this.panelBelegposition.Controls.Add(this.btnPosAbbrechen);
            this.panelBelegposition.Controls.Add(this.btnPosZumAnfang);
            this.panelBelegposition.Controls.Add(this.btnPosEinenZurueck);
            this.panelBelegposition.Controls.Add(this.lblPosBelegPosMege);
            this.panelBelegposition.Controls.Add(this.btnPosEinenVor);
            this.panelBelegposition.Controls.Add(this.btnPosZumEnde);
            this.panelBelegposition.Controls.Add(this.lblPosStatustext);
            this.panelBelegposition.Controls.Add(this.lblPosFreigabeartStatus);
            this.panelBelegposition.Controls.Add(this.lblPosFreigabeart2);
            this.panelBelegposition.Controls.Add(this.lblPosRestMenge);
            this.panelBelegposition.Controls.Add(this.btnPosFreigegebeArt);
            this.panelBelegposition.Controls.Add(this.btnPosSchliessen);
            this.panelBelegposition.Location = new Point(0, 0);
            this.panelBelegposition.Name = "panelBelegposition";
            this.panelBelegposition.Size = new Size(474, 320);
            this.panelBelegposition.Visible = false;
            // 
            // btnPosAufloesen
            // 
            this.btnPosAufloesen.Location = new Point(257, 253);
            this.btnPosAufloesen.Name = "btnPosAufloesen";
            this.btnPosAufloesen.Size = new Size(70, 36);
            this.btnPosAufloesen.TabIndex = 59;
            this.btnPosAufloesen.Text = "Auflösen";
            this.btnPosAufloesen.Visible = false;
            // 
            // btnPosBuchen
            // 
            this.btnPosBuchen.Location = new Point(346, 253);
            this.btnPosBuchen.Name = "btnPosBuchen";
            this.btnPosBuchen.Size = new Size(70, 36);
            this.btnPosBuchen.TabIndex = 45;
            this.btnPosBuchen.Text = "Buchen";
            this.btnPosBuchen.Visible = false;
            // 
            // lblPosRestMengePos
            // 
            this.lblPosRestMengePos.BackColor = Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosRestMengePos.Font = new Font("Tahoma", 10f, FontStyle.Bold);
            this.lblPosRestMengePos.Location = new Point(75, 132);
            this.lblPosRestMengePos.Name = "lblPosRestMengePos";
            this.lblPosRestMengePos.Size = new Size(79, 20);
            // 
            // lblPosBezeichnung
            // 
            this.lblPosBezeichnung.BackColor = Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.lblPosBezeichnung.Font = new Font("Tahoma", 9f, FontStyle.Bold);
            this.lblPosBezeichnung.Location = new Point(3, 48);
            this.lblPosBezeichnung.Name = "lblPosBezeichnung";
            this.lblPosBezeichnung.Size = new Size(234, 60);
            this.lblPosBezeichnung.Tag = "75; 56";
            // 
            // btnPosPalette
            // 
            this.btnPosPalette.Location = new Point(257, 204);
            this.btnPosPalette.Name = "btnPosPalette";
            this.btnPosPalette.Size = new Size(70, 36);
            this.btnPosPalette.TabIndex = 33;
            this.btnPosPalette.Tag = "";
            this.btnPosPalette.Text = "VE";
            this.btnPosPalette.Visible = false;
            // 
            // lblPosSpeicherStatus
            // 
            this.lblPosSpeicherStatus.ForeColor = Color.Blue;
            this.lblPosSpeicherStatus.Location = new Point(7, 195);
            this.lblPosSpeicherStatus.Name = "lblPosSpeicherStatus";
            this.lblPosSpeicherStatus.Size = new Size(226, 14);
            this.lblPosSpeicherStatus.Visible = false;
            // 
            // lblPosLagerplatz
            // 
            this.lblPosLagerplatz.BackColor = Color.White;
            this.lblPosLagerplatz.Location = new Point(3, 6);
            this.lblPosLagerplatz.Name = "lblPosLagerplatz";
            this.lblPosLagerplatz.Size = new Size(70, 16);
            this.lblPosLagerplatz.Tag = "193";
            this.lblPosLagerplatz.Text = "Lagerplatz";
            // 
            // txtPosLagerplatz
            // 
            this.txtPosLagerplatz.Enabled = false;
            this.txtPosLagerplatz.Location = new Point(75, 3);
            this.txtPosLagerplatz.Name = "txtPosLagerplatz";
            this.txtPosLagerplatz.Size = new Size(132, 21);
            this.txtPosLagerplatz.TabIndex = 2;
            // 
            // btnPosLagerplatzauswahl
            // 
            this.btnPosLagerplatzauswahl.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Regular);
            this.btnPosLagerplatzauswahl.Location = new Point(210, 3);
            this.btnPosLagerplatzauswahl.Name = "btnPosLagerplatzauswahl";
            this.btnPosLagerplatzauswahl.Size = new Size(27, 20);
            this.btnPosLagerplatzauswahl.TabIndex = 3;
            this.btnPosLagerplatzauswahl.Text = "...";
            // 
            // lblPosArtikel
            // 
            this.lblPosArtikel.BackColor = Color.White;
            this.lblPosArtikel.Location = new Point(3, 29);
            this.lblPosArtikel.Name = "lblPosArtikel";
            this.lblPosArtikel.Size = new Size(70, 16);
            this.lblPosArtikel.Text = "Artikel";
            // 
            // txtPosArtikel
            // 
            this.txtPosArtikel.AcceptsReturn = true;
            this.txtPosArtikel.AcceptsTab = true;
            this.txtPosArtikel.Location = new Point(75, 25);
            this.txtPosArtikel.Name = "txtPosArtikel";
            this.txtPosArtikel.Size = new Size(132, 21);
            this.txtPosArtikel.TabIndex = 5;
            // 
            // btnPosArtikelSuche
            // 
            this.btnPosArtikelSuche.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Regular);
            this.btnPosArtikelSuche.Location = new Point(210, 25);
            this.btnPosArtikelSuche.Name = "btnPosArtikelSuche";
            this.btnPosArtikelSuche.Size = new Size(27, 20);
            this.btnPosArtikelSuche.TabIndex = 6;
            this.btnPosArtikelSuche.Text = "...";
            this.btnPosArtikelSuche.Visible = false;
            // 
            // lblPosMenge
            // 
            this.lblPosMenge.BackColor = Color.White;
            this.lblPosMenge.Location = new Point(3, 114);
            this.lblPosMenge.Name = "lblPosMenge";
            this.lblPosMenge.Size = new Size(41, 16);
            this.lblPosMenge.Tag = "196";
            this.lblPosMenge.Text = "Menge";
            // 
            // lblPosMengeneinheit
            // 
            this.lblPosMengeneinheit.BackColor = Color.White;
            this.lblPosMengeneinheit.Location = new Point(46, 114);
            this.lblPosMengeneinheit.Name = "lblPosMengeneinheit";
            this.lblPosMengeneinheit.Size = new Size(28, 16);
            // 
            // txtPosMenge
            // 
            this.txtPosMenge.Font = new Font("Microsoft Sans Serif", 9f, FontStyle.Regular);
            this.txtPosMenge.Location = new Point(75, 111);
            this.txtPosMenge.Name = "txtPosMenge";
            this.txtPosMenge.Size = new Size(79, 20);
            this.txtPosMenge.TabIndex = 13;
            // 
            // txtPosMenge2
            // 
            this.txtPosMenge2.Font = new Font("Microsoft Sans Serif", 9f, FontStyle.Regular);
            this.txtPosMenge2.Location = new Point(156, 111);
            this.txtPosMenge2.Name = "txtPosMenge2";
            this.txtPosMenge2.Size = new Size(79, 20);
            this.txtPosMenge2.TabIndex = 14;
            // 
            // btnPosNeu
            // 
            this.btnPosNeu.Location = new Point(5, 158);
            this.btnPosNeu.Name = "btnPosNeu";
            this.btnPosNeu.Size = new Size(70, 36);
            this.btnPosNeu.TabIndex = 17;
            this.btnPosNeu.Tag = "200";
            this.btnPosNeu.Text = "Neu";
            // 
            // btnPosBelegSpeichern
            // 
            this.btnPosBelegSpeichern.Location = new Point(85, 158);
            this.btnPosBelegSpeichern.Name = "btnPosBelegSpeichern";
            this.btnPosBelegSpeichern.Size = new Size(70, 36);
            this.btnPosBelegSpeichern.TabIndex = 18;
            this.btnPosBelegSpeichern.Tag = "201";
            this.btnPosBelegSpeichern.Text = "Speichern";
            // 
            // btnPosAbbrechen
            // 
            this.btnPosAbbrechen.Location = new Point(165, 158);
            this.btnPosAbbrechen.Name = "btnPosAbbrechen";
            this.btnPosAbbrechen.Size = new Size(70, 36);
            this.btnPosAbbrechen.TabIndex = 19;
            this.btnPosAbbrechen.Tag = "184";
            this.btnPosAbbrechen.Text = "Abbrechen";
            // 
            // btnPosZumAnfang
            // 
            this.btnPosZumAnfang.Location = new Point(5, 212);
            this.btnPosZumAnfang.Name = "btnPosZumAnfang";
            this.btnPosZumAnfang.Size = new Size(35, 20);
            this.btnPosZumAnfang.TabIndex = 20;
            this.btnPosZumAnfang.Text = "<<";
            // 
            // btnPosEinenZurueck
            // 
            this.btnPosEinenZurueck.Location = new Point(50, 212);
            this.btnPosEinenZurueck.Name = "btnPosEinenZurueck";
            this.btnPosEinenZurueck.Size = new Size(35, 20);
            this.btnPosEinenZurueck.TabIndex = 21;
            this.btnPosEinenZurueck.Text = "<";
            // 
            // lblPosBelegPosMege
            // 
            this.lblPosBelegPosMege.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold);
            this.lblPosBelegPosMege.Location = new Point(85, 214);
            this.lblPosBelegPosMege.Name = "lblPosBelegPosMege";
            this.lblPosBelegPosMege.Size = new Size(70, 18);
            this.lblPosBelegPosMege.Text = "3000/3000";
            this.lblPosBelegPosMege.TextAlign = ContentAlignment.TopCenter;
            // 
            // btnPosEinenVor
            // 
            this.btnPosEinenVor.Location = new Point(155, 212);
            this.btnPosEinenVor.Name = "btnPosEinenVor";
            this.btnPosEinenVor.Size = new Size(35, 20);
            this.btnPosEinenVor.TabIndex = 23;
            this.btnPosEinenVor.Text = ">";
            // 
            // btnPosZumEnde
            // 
            this.btnPosZumEnde.Location = new Point(200, 212);
            this.btnPosZumEnde.Name = "btnPosZumEnde";
            this.btnPosZumEnde.Size = new Size(35, 20);
            this.btnPosZumEnde.TabIndex = 24;
            this.btnPosZumEnde.Text = ">>";
            // 
            // lblPosStatustext
            // 
            this.lblPosStatustext.ForeColor = Color.Blue;
            this.lblPosStatustext.Location = new Point(7, 233);
            this.lblPosStatustext.Name = "lblPosStatustext";
            this.lblPosStatustext.Size = new Size(228, 15);
            this.lblPosStatustext.Text = "Statustext";
            // 
            // lblPosFreigabeartStatus
            // 
            this.lblPosFreigabeartStatus.Location = new Point(248, 73);
            this.lblPosFreigabeartStatus.Name = "lblPosFreigabeartStatus";
            this.lblPosFreigabeartStatus.Size = new Size(72, 16);
            this.lblPosFreigabeartStatus.Tag = "198";
            this.lblPosFreigabeartStatus.Text = "Status";
            this.lblPosFreigabeartStatus.Visible = false;
            // 
            // lblPosFreigabeart2
            // 
            this.lblPosFreigabeart2.Font = new Font("Microsoft Sans Serif", 9f, FontStyle.Bold);
            this.lblPosFreigabeart2.Location = new Point(327, 75);
            this.lblPosFreigabeart2.Name = "lblPosFreigabeart2";
            this.lblPosFreigabeart2.Size = new Size(136, 16);
            this.lblPosFreigabeart2.Visible = false;
            // 
            // lblPosRestMenge
            // 
            this.lblPosRestMenge.Location = new Point(3, 135);
            this.lblPosRestMenge.Name = "lblPosRestMenge";
            this.lblPosRestMenge.Size = new Size(70, 16);
            this.lblPosRestMenge.Tag = "199";
            this.lblPosRestMenge.Text = "Restmenge";
            this.lblPosRestMenge.Visible = false;
            // 
            // btnPosFreigegebeArt
            // 
            this.btnPosFreigegebeArt.Location = new Point(257, 158);
            this.btnPosFreigegebeArt.Name = "btnPosFreigegebeArt";
            this.btnPosFreigegebeArt.Size = new Size(70, 36);
            this.btnPosFreigegebeArt.TabIndex = 31;
            this.btnPosFreigegebeArt.Tag = "202";
            this.btnPosFreigegebeArt.Text = "Sperren";
            this.btnPosFreigegebeArt.Visible = false;
            // 
            // btnPosSchliessen
            // 
            this.btnPosSchliessen.Location = new Point(346, 158);
            this.btnPosSchliessen.Name = "btnPosSchliessen";
            this.btnPosSchliessen.Size = new Size(70, 36);
            this.btnPosSchliessen.TabIndex = 32;
            this.btnPosSchliessen.Tag = "203";
            this.btnPosSchliessen.Text = "Schliessen";
            this.btnPosSchliessen.Visible = false;
            // 
            // belegPosMenu
            // 
            this.belegPosMenu.MenuItems.Add(this.BelPosMenu);
            this.belegPosMenu.MenuItems.Add(this.BelPosMenuPosition);
            this.belegPosMenu.MenuItems.Add(this.BelPosMenuEinstellungen);
            // 
            // BelPosMenu
            // 
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuNeu);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuSpeichern);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuAbbrechen);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuFenster);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuBlattern);
            this.BelPosMenu.MenuItems.Add(this.BelPosMenuReplicationRun);
            this.BelPosMenu.Text = "Menu";
            // 
            // BelPosMenuNeu
            // 
            this.BelPosMenuNeu.Text = "0 Neu";
            // 
            // BelPosMenuSpeichern
            // 
            this.BelPosMenuSpeichern.Text = "1 Speichern";
            // 
            // BelPosMenuAbbrechen
            // 
            this.BelPosMenuAbbrechen.Text = "2 Abbrechen";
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
            // 
            // BelPosSollbelegDetails
            // 
            this.BelPosSollbelegDetails.Text = "Sollbelegdetails";
            // 
            // BelPosMemo
            // 
            this.BelPosMemo.Text = "Memo";
            // 
            // BelPosMenuBlattern
            // 
            this.BelPosMenuBlattern.Text = "3 Blättern";
            // 
            // BelPosMenuReplicationRun
            // 
            this.BelPosMenuReplicationRun.Text = "4 Daten senden";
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
            this.BelPosMenuPosition.Text = "Position";
            // 
            // BelPosMenuLagerBestand
            // 
            this.BelPosMenuLagerBestand.Text = "5 Lagerbestand";
            // 
            // BelPosMenuAltestesMHD
            // 
            this.BelPosMenuAltestesMHD.Text = "6 Ältestes MHD";
            // 
            // BelPosMenuSeriennummern
            // 
            this.BelPosMenuSeriennummern.Text = "7 Seriennummern";
            // 
            // BelPosMenuChargen
            // 
            this.BelPosMenuChargen.Text = "8 Chargen";
            // 
            // BelPosMenuVKPreise
            // 
            this.BelPosMenuVKPreise.Text = "9 VK Preise";
            // 
            // BelPosMenuSollpositionErsetzen
            // 
            this.BelPosMenuSollpositionErsetzen.Text = "Sollposition ersetzen";
            // 
            // BelPosMenuEanAnlegen
            // 
            this.BelPosMenuEanAnlegen.Text = "EAN Anlegen";
            // 
            // BelPosMenuEinstellungen
            // 
            this.BelPosMenuEinstellungen.Text = "Einstellungen";
            // 
            // frmBelPos
            // 
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new Size(526, 374);
            this.Controls.Add(this.panelBelegposition);
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.belegPosMenu;
            this.Name = "frmBelPos";
            this.Text = "frmBelPos";
            this.Resize += new System.EventHandler(this.frmBelPos_Resize);
            panelBelegposition.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion

        public frmBelPos()
        {
            // Must run first so the controls exist before FormScaler is called on the form.
            InitializeComponent();
            // Resizing runs before ScaleForm; the argument 10 is passed through unchanged.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            // Assigned after both scaler calls, so the configured size wins over any size the
            // scaler left on the form.
            this.Size = Konfigurator.FormSize;
            // Window state is applied last, so a maximized state from Konfigurator takes effect
            // after the explicit size has been set.
            this.WindowState = Konfigurator.WindowState;
        }

        private void btnPosAufloesen_Click(object sender, EventArgs e)
        {

        }

        private void btnPosBuchen_Click(object sender, EventArgs e)
        {

        }

        private void btnPosPalette_Click(object sender, EventArgs e)
        {

        }

        private void txtPosLagerplatz_GotFocus(object sender, EventArgs e)
        {

        }

        private void txtPosLagerplatz_KeyPress(object sender, KeyPressEventArgs e)
        {

        }

        private void txtPosLagerplatz_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {

        }

        private void btnPosLagerplatzauswahl_Click(object sender, EventArgs e)
        {

        }

        private void txtPosArtikel_KeyPress(object sender, KeyPressEventArgs e)
        {

        }

        private void txtPosEAN_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {

        }

        private void btnArtikelSuche_Click(object sender, EventArgs e)
        {

        }

        private void txtPosMenge_GotFokus(object sender, EventArgs e)
        {

        }

        private void txtPosMenge_KeyPress(object sender, KeyPressEventArgs e)
        {

        }

        private void txtPosMenge_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {

        }

        private void txtPosMenge2_GotFocus(object sender, EventArgs e)
        {

        }

        private void KeyPress_abfangen(object sender, KeyPressEventArgs e)
        {

        }

        private void txtPosMenge2_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {

        }

        private void btnPosNeu_Click(object sender, EventArgs e)
        {

        }

        private void btnBelegSpeichern_Click(object sender, EventArgs e)
        {

        }

        private void btnPosAbbrechen_Click(object sender, EventArgs e)
        {

        }

        private void btnPosZumAnfang_Click(object sender, EventArgs e)
        {

        }

        private void btnPosEinenZurueck_Click(object sender, EventArgs e)
        {

        }

        private void btnPosEinenVor_Click(object sender, EventArgs e)
        {

        }

        private void btnPosZumEnde_Click(object sender, EventArgs e)
        {

        }

        private void btnPosFreigabe_Click(object sender, EventArgs e)
        {

        }

        private void btnPosSchliessen_Click(object sender, EventArgs e)
        {

        }

        private void BelPosBelegdetails_Click(object sender, EventArgs e)
        {

        }

        private void BelPosSollbelegDetails_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMemo_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenuBlattern_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenuReplicationRun_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenu_Popup(object sender, EventArgs e)
        {

        }

        private void BelPosMenuLagerBestand_Click_1(object sender, EventArgs e)
        {

        }

        private void BelPosMenuAltestesMHD_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenuSeriennummern_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenuChargen_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenuVKPreise_Click(object sender, EventArgs e)
        {


        }
        private void BelPosMenuSollpositionErsetzen_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenuEanAnlegen_Click(object sender, EventArgs e)
        {

        }

        private void BelPosMenuPosition_Popup(object sender, EventArgs e)
        {

        }

        private void BelPosMenuEinstellungen_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Subscribed to Resize in InitializeComponent; it keeps the desktop window at a fixed
        /// size.
        /// </summary>
        private void frmBelPos_Resize(object sender, System.EventArgs e)
        {
            // On any platform other than Win32NT the handler does nothing, so resizing there is
            // left as it is.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }
            // Restores the configured size after every resize on Win32NT; for example, if a user
            // drags the window larger, it is set back to Konfigurator.FormSize.
            this.Size = Konfigurator.FormSize;
        }
    }
}
