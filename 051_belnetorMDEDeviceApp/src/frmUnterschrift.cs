/*
 * Captures a hand-drawn signature. The user draws on a white bitmap shown in pictureBox; imgOK
 * closes the form with DialogResult.OK, and imgAbbrechen swaps in a fresh white bitmap. The
 * constructor builds the layout, picks VGA or QVGA button images and scales the form through
 * FormScaler. Only after that does it create the bitmap, so the bitmap's size matches the scaled
 * picture box. The mouse handlers share _isDraw and the last point to join successive positions
 * into line segments, while the activation and resize handlers keep the window in step with the
 * shared Konfigurator state.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace belnetor.MDE.Device.App
{
    public class frmUnterschrift : Form
    {
        #region Felder

        public PictureBox pictureBox;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;
        /// <summary>
        /// Stroke pen used for every segment drawn on _screenBitmap.
        /// </summary>
        Pen _pen = new Pen(Color.Black, 3);
        private bool _isDraw = false;
        /// <summary>
        /// Together with _lastY, this holds the previous mouse position; (0,0) is the sentinel for
        /// "no previous point", which suppresses the next segment.
        /// </summary>
        private int _lastX = 0;
        private int _lastY = 0;
        /// <summary>
        /// Backing image for the signature; it is replaced by a new blank bitmap whenever the
        /// drawing is cleared.
        /// </summary>
        private Bitmap _screenBitmap;
        IContainer components;
        /// <summary>
        /// Pressed-state images per button, read by clickImage on MouseDown.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        /// <summary>
        /// Released-state images per button, applied at startup and by clickImage on MouseUp.
        /// </summary>
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();
        private Panel panelMain;
        #endregion

        public frmUnterschrift()
        {
            InitializeComponent();
            this.initPictureButtons();
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            pictureBox.MouseMove += new MouseEventHandler(pictureBox_MouseMove);
            pictureBox.MouseDown += new MouseEventHandler(pictureBox_MouseDown);
            pictureBox.MouseUp += new MouseEventHandler(pictureBox_MouseUp);
            // This must run after FormScaler has resized the controls, so the bitmap covers the
            // picture box's final scaled size.
            _screenBitmap = new Bitmap(pictureBox.Width, pictureBox.Height);
            Graphics g = Graphics.FromImage(_screenBitmap);
            g.Clear(Color.White);
            pictureBox.Image = _screenBitmap;
            pictureBox.Refresh();
            //Hack: For some reason the height ist 24 pixels too small at startup
            this.Size = new Size(Konfigurator.FormSize.Width,Konfigurator.FormSize.Height+24);
            this.WindowState = Konfigurator.WindowState;
        }




        #region Event Handlers
        void pictureBox_MouseDown(object sender, MouseEventArgs e)
        {
            this._isDraw = true;
            // This re-attaches the bitmap in case it was replaced. It does not record the press
            // position, so the first segment starts only after a following move.
            pictureBox.Image = _screenBitmap;
        }

        void pictureBox_MouseUp(object sender, MouseEventArgs e)
        {
            _isDraw = false;
            // Resetting to the (0,0) sentinel keeps the next stroke from being joined to the end
            // of this one.
            this._lastX = 0;
            this._lastY = 0;
        }

        void pictureBox_MouseMove(object sender, MouseEventArgs e)
        {
            if (_isDraw)
            {
                // Example: after a release the last point is (0,0), so a move to (12,15) draws
                // nothing and only stores that point; the next move to (14,18) then draws the
                // segment (12,15)-(14,18).
                if (_lastX != 0 || _lastY != 0)
                {
                    Graphics g = null;
                    try
                    {
                        // Each segment gets its own Graphics, which the finally block disposes
                        // even if drawing throws.
                        g = Graphics.FromImage(_screenBitmap);
                        g.DrawLine(_pen, _lastX, _lastY, e.X, e.Y);
                        pictureBox.Image = _screenBitmap;
                        pictureBox.Refresh();
                        this.Refresh();
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message);
                    }
                    finally
                    {
                        if(g != null)
                        {
                            g.Dispose();
                            g = null;
                        }
                    }
                }
            }
            // The point is stored on every move, whether drawing or not, so it always holds the
            // latest pointer position.
            _lastX = e.X;
            _lastY = e.Y;
        }
        #endregion


        #region Methods

        private void initPictureButtons()
        {
            // Picks the image set by screen width: a working area 240 wide gets the QVGA images,
            // and anything over 300 gets the VGA ones.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
                this.initVGAPictureButtons();
            else
                this.initQVGAPictureButtons();

            foreach (KeyValuePair<PictureBox, Image> kvp in this._upImages)
            {
                kvp.Key.Image = kvp.Value;
            }

            // On desktop Windows the button images are stretched to fill the scaled boxes.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> kvp in this._upImages)
                {
                    kvp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }
        private void initQVGAPictureButtons()
        {
            this._upImages.Add(imgOK, Properties.QVGAResources.ok);
            this._downImages.Add(imgOK, Properties.QVGAResources.ok_f);
            this._upImages.Add(imgAbbrechen, Properties.QVGAResources.abbrechen);
            this._downImages.Add(imgAbbrechen, Properties.QVGAResources.abbrechen_f);
        }
        private void initVGAPictureButtons()
        {
            this._upImages.Add(imgOK, Properties.VGAResources.ok);
            this._downImages.Add(imgOK, Properties.VGAResources.ok_f);
            this._upImages.Add(imgAbbrechen, Properties.VGAResources.abbrechen);
            this._downImages.Add(imgAbbrechen, Properties.VGAResources.abbrechen_f);
        }
        /// <summary>
        /// Swaps a button's image for its pressed or released version. The Dictionary indexer
        /// throws KeyNotFoundException for a sender that was never registered.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            Image nv = null;
            if (down)
            {
                nv = _downImages[sender as PictureBox];
            }
            else
            {
                nv = _upImages[sender as PictureBox];
            }

            if (nv != null)
            {
                (sender as PictureBox).Image = nv;

            }

        }



        #endregion

        #region OK-Button

        private void imgOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        #endregion

        #region Abbrechen-Button

        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            // Despite the button's name, this clears the drawing: a new white bitmap sized to the
            // current picture box replaces the old one, and the form stays open.
            _screenBitmap = new Bitmap(pictureBox.Width, pictureBox.Height);
            Graphics g = Graphics.FromImage(_screenBitmap);
            g.Clear(Color.White);
            pictureBox.Image = _screenBitmap;
            pictureBox.Refresh();
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        #endregion

        private void btnOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
        }

        #region Zeichnung löschen-Button

        private void btnLoeschen_Click(object sender, EventArgs e)
        {
            // This clear uses a fixed 234x252 bitmap rather than the picture box's size.
            _screenBitmap = new Bitmap(234, 252);
            Graphics g = Graphics.FromImage(_screenBitmap);
            g.Clear(Color.White);
            pictureBox.Image = _screenBitmap;
            pictureBox.Refresh();
        }
        #endregion

        #region Form-Verhalten
        private void frmUnterschrift_Deactivate(object sender, EventArgs e)
        {
            // The location is saved on deactivation so that another activation can restore it.
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void frmUnterschrift_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && Konfigurator.FormParent != null)
            { 
                // On desktop Windows, the form recorded as FormParent is hidden when it is not
                // this form, so only one of them stays visible.
                if(Konfigurator.FormParent.Name != this.Name)
                {
                    Konfigurator.FormParent.Visible = false;
                }
            }
        }
        private void frmUnterschrift_Resize(object sender, EventArgs e)
        {
            //size können sich schnell im Win32 ändern, bitte berücksichtigen.!!!!!
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;

            //normal
            this.Size = Konfigurator.FormSize;
        }

        #endregion

        private void btnMainAbmelden_Click(object sender, EventArgs e)
        {
        }
        #region Einkauf

        private void imgMainEinkauf_MouseDown(object sender, MouseEventArgs e)
        {
        }
        private void imgMainEinkauf_Paint(object sender, PaintEventArgs e)
        {
        }

        private void imgMainEinkauf_MouseUp(object sender, MouseEventArgs e)
        {
        }

        #endregion

        private void btnMainDatenSenden_Click(object sender, EventArgs e)
        {

        }
        private void belegartenClic(object sender, EventArgs e)
        {

        }

        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Designer layout at 96 DPI: the 236x240 drawing area sits above two 114x30 image buttons,
        /// all inside a 240x300 panel.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmUnterschrift));
            this.pictureBox = new System.Windows.Forms.PictureBox();
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.panelMain = new System.Windows.Forms.Panel();
            this.panelMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // pictureBox
            // 
            this.pictureBox.BackColor = System.Drawing.Color.White;
            this.pictureBox.Location = new System.Drawing.Point(1, 1);
            this.pictureBox.Name = "pictureBox";
            this.pictureBox.Size = new System.Drawing.Size(236, 240);
            this.pictureBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.pictureBox_MouseMove);
            this.pictureBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pictureBox_MouseDown);
            this.pictureBox.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pictureBox_MouseUp);
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(1, 246);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.BackColor = System.Drawing.Color.White;
            this.imgAbbrechen.Location = new System.Drawing.Point(122, 246);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // panelMain
            // 
            this.panelMain.BackColor = System.Drawing.Color.DarkGray;
            this.panelMain.Controls.Add(this.pictureBox);
            this.panelMain.Controls.Add(this.imgOK);
            this.panelMain.Controls.Add(this.imgAbbrechen);
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(240, 300);
            // 
            // frmUnterschrift
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 300);
            this.Controls.Add(this.panelMain);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Name = "frmUnterschrift";
            this.Text = "Unterschrift";
            this.Deactivate += new System.EventHandler(this.frmUnterschrift_Deactivate);
            this.Activated += new System.EventHandler(this.frmUnterschrift_Activated);
            this.Resize += new System.EventHandler(this.frmUnterschrift_Resize);
            this.panelMain.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
