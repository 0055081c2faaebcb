/*
 * A modal dialog for picking pallet positions: the OK and Cancel picture buttons set the
 * DialogResult and close the form, and pressing Enter in the scan box passes its trimmed text to
 * the search method. The picture buttons switch between a resting image and a pressed image on
 * mouse down and up. The image set is chosen by screen width. The constructor builds the controls
 * first, then loads the images, then takes position, scaling, size and window state from
 * Konfigurator and FormScaler, and finally focuses the scan box.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using belnetor.MDE.Device.App.Properties;
using belnetor.MDE.Shared;

using System.Collections.Generic;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Auswahldialog für die Palettenpositionen
    /// </summary>
    public class frmPalettePositionenAuswahl : Form
    {
        #region fields

        private IContainer components;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;
        public ListView lstView;
        private Label lblScan;
        private TextBox txtScanFeld;

        /// <summary>
        /// Maps each picture button to its pressed image, while _upImages holds its resting image.
        /// Both are filled once by initPictureButtons and read by clickImage.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        #endregion

        #region public methods

        public frmPalettePositionenAuswahl()
        {
            // This must run first, because the picture boxes used as dictionary keys in
            // initPictureButtons are created here.
            InitializeComponent();
            
            initPictureButtons();

            Location = Konfigurator.FormLocation;
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            // The height is 24 pixels more than the configured size and the width is unchanged.
            // For example, a configured 240x294 becomes 240x318. It is set after scaling, so it
            // replaces whatever size the scaler produced.
            Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            WindowState = Konfigurator.WindowState;

            txtScanFeld.Focus();
        }
        #endregion

        #region private methods

        private void initPictureButtons()
        {
            // A 480-pixel-wide working area loads the VGA images and a 240-pixel one loads the
            // QVGA images. A width of exactly 300 counts as QVGA.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
                this.initVGAPictureButtons();
            else
                this.initQVGAPictureButtons();

            foreach (KeyValuePair<PictureBox, Image> pair in this._upImages)
                pair.Key.Image = pair.Value;

            // Only on Win32NT are the images stretched to fill their boxes; other platforms keep
            // the default size mode.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> pair in this._upImages)
                    pair.Key.SizeMode = PictureBoxSizeMode.StretchImage;
            }
        }

        /// <summary>
        /// Dictionary.Add throws on a duplicate key, so only one of the two init methods may run,
        /// which initPictureButtons ensures.
        /// </summary>
        private void initQVGAPictureButtons()
        {
            this._upImages.Add(imgOK, QVGAResources.ok);
            this._downImages.Add(imgOK, QVGAResources.ok_f);

            this._upImages.Add(imgAbbrechen, QVGAResources.abbrechen);
            this._downImages.Add(imgAbbrechen, QVGAResources.abbrechen_f);
        }

        private void initVGAPictureButtons()
        {
            this._upImages.Add(imgOK, VGAResources.ok);
            this._downImages.Add(imgOK, VGAResources.ok_f);

            this._upImages.Add(imgAbbrechen, VGAResources.abbrechen);
            this._downImages.Add(imgAbbrechen, VGAResources.abbrechen_f);
        }

        private void clickImage(Object sender, Boolean down)
        {
            Image image = null;
            if (down)
            {
                // The indexer throws KeyNotFoundException for a sender that was never registered.
                // Only imgOK and imgAbbrechen are wired to call this method.
                image = this._downImages[sender as PictureBox];
            }
            else
            {
                image = this._upImages[sender as PictureBox];
            }
            // When the stored image is null, the current image stays shown.
            if (image != null)
            {
                (sender as PictureBox).Image = image;
            }
        }

        private void suchePalettePosition(string artikel)
        {
            if (string.IsNullOrEmpty(artikel))
                return;
        }
        #endregion

        #region events

        private void imgOK_Click(object sender, EventArgs e)
        {
            // Setting DialogResult lets the caller of ShowDialog read OK after Close ends the
            // modal loop.
            this.DialogResult = DialogResult.OK;
            Close();
        }

        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        private void txtScanFeld_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Only a carriage return, as sent by Enter or by a scanner suffix, starts the search.
            // Other keys reach the text box unchanged.
            if (e.KeyChar != '\r')
                return;

            suchePalettePosition(txtScanFeld.Text.Trim());
        }

        #endregion

        #region designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmPalettePositionenAuswahl));
            this.imgOK = new PictureBox();
            this.imgAbbrechen = new PictureBox();
            this.lstView = new ListView();
            this.lblScan = new Label();
            this.txtScanFeld = new TextBox();
            this.SuspendLayout();
            // 
            // imgOK
            // 
            this.imgOK.BackColor = Color.White;
            this.imgOK.Location = new Point(3, 254);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new Point(123, 254);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // lstView
            // 
            this.lstView.Location = new Point(3, 53);
            this.lstView.Name = "lstView";
            this.lstView.Size = new Size(234, 197);
            this.lstView.TabIndex = 8;
            this.lstView.View = View.Details;
            // 
            // lblScan
            // 
            this.lblScan.BackColor = SystemColors.Info;
            this.lblScan.ForeColor = Color.Black;
            this.lblScan.Location = new Point(4, 11);
            this.lblScan.Name = "lblScan";
            this.lblScan.Size = new Size(232, 15);
            this.lblScan.Text = "Artikelnummer";
            // 
            // txtScanFeld
            // 
            this.txtScanFeld.Location = new Point(3, 30);
            this.txtScanFeld.Name = "txtScanFeld";
            this.txtScanFeld.Size = new Size(232, 21);
            this.txtScanFeld.TabIndex = 21;
            this.txtScanFeld.KeyPress += new KeyPressEventHandler(this.txtScanFeld_KeyPress);
            // 
            // frmPalettePositionenAuswahl
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.BackColor = Color.White;
            this.ClientSize = new Size(240, 294);
            this.Controls.Add(this.lblScan);
            this.Controls.Add(this.txtScanFeld);
            this.Controls.Add(this.imgOK);
            this.Controls.Add(this.imgAbbrechen);
            this.Controls.Add(this.lstView);
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmPalettePositionenAuswahl";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
