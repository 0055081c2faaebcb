namespace belnetor.MDE.Device.App
{
    using System;
    using System.Drawing;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Forms;
    using belnetor.MDE.Device.App.Properties;

    public class frmLagerBestand : System.Windows.Forms.Form
    {
        #region Members

        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.Label lblMatchcode;
        public System.Windows.Forms.ListView lstView;
        public System.Windows.Forms.Label lblBesatand;
        private System.Windows.Forms.Label lblSummeBesatand;
        public System.Windows.Forms.Label lblBestellnummer;
        public System.Windows.Forms.Label lblArtikel;
        private System.Windows.Forms.Label lblArtikelNummer;
        public System.Windows.Forms.Label lblAuspraegungText;
        public System.Windows.Forms.Label lblBestellNr;
        public System.Windows.Forms.Label lblHauptlagerplatz;
        public System.Windows.Forms.Label lblHauptlager;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;
        Dictionary<System.Windows.Forms.PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        Dictionary<System.Windows.Forms.PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();
        #endregion

        public frmLagerBestand()
        {
            InitializeComponent();

            // Captionstexte wegen MultiLingual
            CaptionsInit();

            initPictureButtons();

            // Passt die Groeße von Labels und Buttons an, so dass alles sichtbar ist (bei QVGA automatische Anpassung)
            FormScaler.Instance.ResizeForm(this, 10);

            // Skalliert die FormGroeße an das jeweilige Displayformat
            FormScaler.Instance.ScaleForm(this);

            // Groeßen des Forms sichern
            this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.lblAuspraegungText.Text = this.Size.Height.ToString() + "  " + this.Size.Width.ToString();

            // Windowstatus vom Mutterform übernehmen
            this.WindowState = Konfigurator.WindowState;
        }

        private void CaptionsInit()
        {
            this.Text = Strings.String("*", 134).String;
            this.lblArtikelNummer.Text = Strings.String("*", 129).String;
            this.lblHauptlager.Text = Strings.String("*", 334).String;
            this.lblBestellNr.Text = Strings.String("*", 251).String;
            this.lblSummeBesatand.Text = Strings.String("*", 132).String;
        }

        private void initPictureButtons()
        {
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)       // VGA
            {
                initVGAPictureButtons();
            }
            else                                                    // QVGA
            {
                initQVGAPictureButtons();
            }

            foreach (KeyValuePair<PictureBox, Image> i in _upImages)
            {
                i.Key.Image = i.Value;
            }

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> i in _upImages)
                {
                    i.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        private void initQVGAPictureButtons()
        {
            _upImages.Add(imgOK, QVGAResources.ok);
            _downImages.Add(imgOK, QVGAResources.ok_f);
            _upImages.Add(imgAbbrechen, QVGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, QVGAResources.abbrechen_f);
        }

        private void initVGAPictureButtons()
        {
            _upImages.Add(imgOK, VGAResources.ok);
            _downImages.Add(imgOK, VGAResources.ok_f);
            _upImages.Add(imgAbbrechen, VGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, VGAResources.abbrechen_f);
        }

        private void clickImage(object sender, bool down)
        {
            Image img = null;

            if (down)
                img = _downImages[sender as PictureBox];
            else
                img = _upImages[sender as PictureBox];

            if (img != null)
            {
                (sender as PictureBox).Image = img;
            }
        }

        private void frmLagerBestand_Deactivate(object sender, EventArgs e)
        {
            // Speichert die Location des Forms
            Konfigurator.FormLocation = this.Location;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // Setzt das aktuelle Fenster als Parentform
                Konfigurator.FormParent = this;
            }
        }

        private void frmLagerBestand_Activated(object sender, EventArgs e)
        {
            // Setzt die Location des Forms
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
            {
                Konfigurator.FormParent.Visible = false;
            }
        }

        private void frmLagerBestand_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;

            this.Size = Konfigurator.FormSize;
        }

        private void imgOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
		#endregion

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLagerBestand));
            this.lblMatchcode = new System.Windows.Forms.Label();
            this.lstView = new System.Windows.Forms.ListView();
            this.lblBesatand = new System.Windows.Forms.Label();
            this.lblSummeBesatand = new System.Windows.Forms.Label();
            this.lblBestellnummer = new System.Windows.Forms.Label();
            this.lblBestellNr = new System.Windows.Forms.Label();
            this.lblArtikel = new System.Windows.Forms.Label();
            this.lblArtikelNummer = new System.Windows.Forms.Label();
            this.lblAuspraegungText = new System.Windows.Forms.Label();
            this.lblHauptlagerplatz = new System.Windows.Forms.Label();
            this.lblHauptlager = new System.Windows.Forms.Label();
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.SuspendLayout();
            // 
            // lblMatchcode
            // 
            this.lblMatchcode.BackColor = System.Drawing.Color.Linen;
            this.lblMatchcode.ForeColor = System.Drawing.Color.Blue;
            this.lblMatchcode.Location = new System.Drawing.Point(3, 20);
            this.lblMatchcode.Name = "lblMatchcode";
            this.lblMatchcode.Size = new System.Drawing.Size(228, 15);
            this.lblMatchcode.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(3, 106);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(230, 136);
            this.lstView.TabIndex = 15;
            this.lstView.View = System.Windows.Forms.View.Details;
            // 
            // lblBesatand
            // 
            this.lblBesatand.BackColor = System.Drawing.Color.Linen;
            this.lblBesatand.ForeColor = System.Drawing.Color.Blue;
            this.lblBesatand.Location = new System.Drawing.Point(103, 88);
            this.lblBesatand.Name = "lblBesatand";
            this.lblBesatand.Size = new System.Drawing.Size(128, 15);
            this.lblBesatand.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblSummeBesatand
            // 
            this.lblSummeBesatand.BackColor = System.Drawing.Color.Linen;
            this.lblSummeBesatand.Location = new System.Drawing.Point(3, 88);
            this.lblSummeBesatand.Name = "lblSummeBesatand";
            this.lblSummeBesatand.Size = new System.Drawing.Size(98, 15);
            this.lblSummeBesatand.Text = "Summe Bestand";
            // 
            // lblBestellnummer
            // 
            this.lblBestellnummer.BackColor = System.Drawing.Color.Linen;
            this.lblBestellnummer.ForeColor = System.Drawing.Color.Blue;
            this.lblBestellnummer.Location = new System.Drawing.Point(103, 71);
            this.lblBestellnummer.Name = "lblBestellnummer";
            this.lblBestellnummer.Size = new System.Drawing.Size(128, 15);
            this.lblBestellnummer.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblBestellNr
            // 
            this.lblBestellNr.BackColor = System.Drawing.Color.Linen;
            this.lblBestellNr.Location = new System.Drawing.Point(3, 71);
            this.lblBestellNr.Name = "lblBestellNr";
            this.lblBestellNr.Size = new System.Drawing.Size(98, 15);
            this.lblBestellNr.Text = "Bestellnummer";
            // 
            // lblArtikel
            // 
            this.lblArtikel.BackColor = System.Drawing.Color.Linen;
            this.lblArtikel.ForeColor = System.Drawing.Color.Blue;
            this.lblArtikel.Location = new System.Drawing.Point(55, 3);
            this.lblArtikel.Name = "lblArtikel";
            this.lblArtikel.Size = new System.Drawing.Size(176, 15);
            this.lblArtikel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblArtikelNummer
            // 
            this.lblArtikelNummer.BackColor = System.Drawing.Color.Linen;
            this.lblArtikelNummer.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lblArtikelNummer.Location = new System.Drawing.Point(3, 3);
            this.lblArtikelNummer.Name = "lblArtikelNummer";
            this.lblArtikelNummer.Size = new System.Drawing.Size(50, 15);
            this.lblArtikelNummer.Text = "Artikel";
            // 
            // lblAuspraegungText
            // 
            this.lblAuspraegungText.BackColor = System.Drawing.Color.Linen;
            this.lblAuspraegungText.ForeColor = System.Drawing.Color.Blue;
            this.lblAuspraegungText.Location = new System.Drawing.Point(3, 37);
            this.lblAuspraegungText.Name = "lblAuspraegungText";
            this.lblAuspraegungText.Size = new System.Drawing.Size(228, 15);
            this.lblAuspraegungText.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblHauptlagerplatz
            // 
            this.lblHauptlagerplatz.BackColor = System.Drawing.Color.Linen;
            this.lblHauptlagerplatz.ForeColor = System.Drawing.Color.Blue;
            this.lblHauptlagerplatz.Location = new System.Drawing.Point(103, 54);
            this.lblHauptlagerplatz.Name = "lblHauptlagerplatz";
            this.lblHauptlagerplatz.Size = new System.Drawing.Size(128, 15);
            this.lblHauptlagerplatz.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblHauptlager
            // 
            this.lblHauptlager.BackColor = System.Drawing.Color.Linen;
            this.lblHauptlager.Location = new System.Drawing.Point(3, 54);
            this.lblHauptlager.Name = "lblHauptlager";
            this.lblHauptlager.Size = new System.Drawing.Size(98, 15);
            this.lblHauptlager.Text = "Hauptlagerplatz";
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(3, 247);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(119, 247);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // frmLagerBestand
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(238, 294);
            this.Controls.Add(this.imgOK);
            this.Controls.Add(this.imgAbbrechen);
            this.Controls.Add(this.lblHauptlagerplatz);
            this.Controls.Add(this.lblHauptlager);
            this.Controls.Add(this.lblAuspraegungText);
            this.Controls.Add(this.lblMatchcode);
            this.Controls.Add(this.lstView);
            this.Controls.Add(this.lblBesatand);
            this.Controls.Add(this.lblSummeBesatand);
            this.Controls.Add(this.lblBestellnummer);
            this.Controls.Add(this.lblBestellNr);
            this.Controls.Add(this.lblArtikel);
            this.Controls.Add(this.lblArtikelNummer);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmLagerBestand";
            this.Text = "LagerBestand";
            this.Deactivate += new System.EventHandler(this.frmLagerBestand_Deactivate);
            this.Activated += new System.EventHandler(this.frmLagerBestand_Activated);
            this.Resize += new System.EventHandler(this.frmLagerBestand_Resize);
            this.ResumeLayout(false);
        }
    }
}
// namespace belnetor.MDE.Device.App
