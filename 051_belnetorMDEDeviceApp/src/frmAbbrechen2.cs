/*
 * A dialog of four picture buttons, each of which closes the form with its own DialogResult: No,
 * Yes (only after a confirmation message), Cancel or OK. The constructor builds the controls and
 * replaces the button captions with strings from Strings. It then picks pressed and released
 * images by screen width, and restores the shared position and scale. MouseDown and MouseUp swap
 * images through two dictionaries keyed by the same PictureBox, and each button's Paint draws its
 * Tag as the caption. The activation, deactivation and resize handlers share window position, a
 * parent form and size through Konfigurator's static state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using System.Drawing.Imaging;
using System.ComponentModel;
using belnetor.MDE.Device.App.Properties;

namespace belnetor.MDE.Device.App
{
    public class frmAbbrechen2 : Form
    {
        #region Private Fields
        /// <summary>
        /// Pressed images, keyed by button. Only one of the two init methods fills this, using the
        /// same four keys as _upImages, so clickImage's indexer finds an entry for every button.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();

        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        /// <summary>
        /// White brush for the captions drawn by imgDrawString. It is created in
        /// initPictureButtons, which runs in the constructor before the form can paint.
        /// </summary>
        private System.Drawing.Brush _captionBrash;
        #endregion
        #region Ereignismethoden
        public frmAbbrechen2()
        {
            // InitializeComponent must run first because CaptionsInit and initPictureButtons use
            // the PictureBox fields it creates. Called earlier, they would hit null references.
            this.InitializeComponent();
            CaptionsInit();
            initPictureButtons();
            Location = Konfigurator.FormLocation;
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            WindowState = Konfigurator.WindowState;
            Application.DoEvents();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
        #region Hilfsmethoden
        private void CaptionsInit()
        {
            // Text and the four Tags are loaded by numeric id from Strings. They overwrite the
            // designer texts, and the Tags are what imgDrawString paints.
            this.Text = Strings.String("*", 242).String;
            imgPositionLoeschen.Tag = Strings.String("*", 89).String;
            imgBelegLoeschen.Tag = Strings.String("*", 90).String;
            imgZurueckZurBelegerfassung.Tag = Strings.String("*", 91).String;
            imgBelegSpeichern.Tag = Strings.String("*", 92).String;
        }
        private void initPictureButtons()
        {
            _captionBrash = new System.Drawing.SolidBrush(System.Drawing.Color.White);
            // A working area wider than 300 pixels selects the VGAResources images. For example, a
            // 240-pixel-wide screen takes the QVGA branch.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }
            // Each button starts by showing its released image.
            foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
            {
                kvp.Key.Image = kvp.Value;
            }
            // On Win32NT the images are stretched to fill each PictureBox.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
                {
                    kvp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }
        private void initQVGAPictureButtons()
        {
            // All four buttons share one pair of images. Dictionary.Add throws on a duplicate key,
            // so only one of the two init methods may run, and only once.
            _upImages.Add(this.imgPositionLoeschen, Properties.QVGAResources.abbrechen_grau_220_60);
            _downImages.Add(this.imgPositionLoeschen, Properties.QVGAResources.abbrechen_grau_220_60_f);
            _upImages.Add(this.imgBelegLoeschen, Properties.QVGAResources.abbrechen_grau_220_60);
            _downImages.Add(this.imgBelegLoeschen, Properties.QVGAResources.abbrechen_grau_220_60_f);
            _upImages.Add(this.imgZurueckZurBelegerfassung, Properties.QVGAResources.abbrechen_grau_220_60);
            _downImages.Add(this.imgZurueckZurBelegerfassung, Properties.QVGAResources.abbrechen_grau_220_60_f);
            _upImages.Add(this.imgBelegSpeichern, Properties.QVGAResources.abbrechen_grau_220_60);
            _downImages.Add(this.imgBelegSpeichern, Properties.QVGAResources.abbrechen_grau_220_60_f);
        }
        private void initVGAPictureButtons()
        {
            _upImages.Add(this.imgPositionLoeschen, VGAResources.abbrechen_grau_440_120);
            _downImages.Add(this.imgPositionLoeschen, VGAResources.abbrechen_grau_440_120_f);
            _upImages.Add(this.imgBelegLoeschen, VGAResources.abbrechen_grau_440_120);
            _downImages.Add(this.imgBelegLoeschen, VGAResources.abbrechen_grau_440_120_f);
            _upImages.Add(this.imgZurueckZurBelegerfassung, VGAResources.abbrechen_grau_440_120);
            _downImages.Add(this.imgZurueckZurBelegerfassung, VGAResources.abbrechen_grau_440_120_f);
            _upImages.Add(this.imgBelegSpeichern, VGAResources.abbrechen_grau_440_120);
            _downImages.Add(this.imgBelegSpeichern, VGAResources.abbrechen_grau_440_120_f);
        }
        private void clickImage(object sender, bool down)
        {
            // The sender must be one of the four registered PictureBoxes. Any other sender, or a
            // non-PictureBox, has no key, and the indexer throws.
            Image image = null;
            if (down)
            {
                image = _downImages[(sender as PictureBox)];
            }
            else
            {
                image = _upImages[(sender as PictureBox)];
            }
            if (image != null)
            {
                (sender as PictureBox).Image = image;
            }
        }
        /// <summary>
        /// Centers the caption horizontally and raises it above the bottom edge by 36 percent of
        /// the control height, using integer math. For example, with height 60 and text height 17,
        /// top = 60 - 17 - 2160/100 = 60 - 17 - 21 = 22.
        /// </summary>
        private void imgDrawString(object sender, PaintEventArgs e)
        {
            Control contr = sender as Control;
            string s = contr.Tag as string;
            SizeF z = e.Graphics.MeasureString(s, this.Font);
            float left = (contr.Width - z.Width) / 2;
            float top = contr.Height - z.Height - (36 * contr.Height / 100);
            e.Graphics.DrawString(s, this.Font, _captionBrash, left, top);
        }
        #endregion

        #region Ereignismethoden
        /// <summary>
        /// Saves the position so the next activation, of this or another form, can restore it. On
        /// Win32NT it also registers this form as FormParent, so the next form that activates can
        /// hide it.
        /// </summary>
        private void Abbrechen2_Form_Deactivate(object sender, EventArgs e)
        {
            // Aktuelle Fensterposition
            Konfigurator.FormLocation = Location;
            // Zwischenspeichern der aktuellen Form,
            // die quasi als Parent an dieser Stelle dienen soll
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void Abbrechen2_Form_Activated(object sender, EventArgs e)
        {
            // Restores the position shared through Konfigurator.FormLocation.
            Location = Konfigurator.FormLocation;
            this.Visible = true;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // The Name check stops the form from hiding itself when it was the last one to
                // deactivate.
                if (Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
                {
                    Konfigurator.FormParent.Visible = false;
                }
            }
        }

        private void Abbrechen2_Form_Resize(object sender, EventArgs e)
        {
            // Only on Win32NT is the size forced back to the shared FormSize, which undoes any
            // resize by the user.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT) return;

            this.Size = Konfigurator.FormSize;
        }

        // Events PictureButtons
        private void imgBelegSpeichern_MouseDown(object sender, MouseEventArgs e)
        {
            // Every button's MouseDown and MouseUp pair routes to clickImage. The handlers differ
            // only in which control they are wired to.
            clickImage(sender, true);
        }

        private void imgBelegSpeichern_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void imgZurueckZurBelegerfassung_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgZurueckZurBelegerfassung_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }
        private void imgBelegLoeschen_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgBelegLoeschen_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void imgPositionLoeschen_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }

        private void imgPositionLoeschen_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void imgPositionLoeschen_Click(object sender, EventArgs e)
        {
            // Closes at once with No, with no confirmation.
            DialogResult = DialogResult.No;
            Close();
        }

        private void imgBelegLoeschen_Click(object sender, EventArgs e)
        {
            // Closes with Yes only if message 5271 is answered Yes. Any other answer leaves the
            // dialog open.
            if (Messages.ZeigeMeldung(5271) == System.Windows.Forms.DialogResult.Yes)
            {
                DialogResult = DialogResult.Yes;
                Close();
            }
        }

        private void imgZurueckZurBelegerfassung_Click(object sender, EventArgs e)
        {
            // Closes with Cancel.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void imgBelegSpeichern_Click(object sender, EventArgs e)
        {
            // Closes with OK.
            DialogResult = DialogResult.OK;
            Close();
        }
        #endregion

        #region Fields
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.PictureBox imgBelegSpeichern;
        private System.Windows.Forms.PictureBox imgZurueckZurBelegerfassung;
        private System.Windows.Forms.PictureBox imgBelegLoeschen;
        private System.Windows.Forms.PictureBox imgPositionLoeschen;
        #endregion
        #region VS-Code
        /// <summary>
        /// Four 220x60 PictureBoxes are stacked at y = 10, 76, 142 and 208, 66 pixels apart, in a
        /// 240x320 client area. Each one's Paint is wired to imgDrawString, and the Tag texts set
        /// here are replaced by CaptionsInit.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAbbrechen2));
            this.imgBelegSpeichern = new System.Windows.Forms.PictureBox();
            this.imgZurueckZurBelegerfassung = new System.Windows.Forms.PictureBox();
            this.imgBelegLoeschen = new System.Windows.Forms.PictureBox();
            this.imgPositionLoeschen = new System.Windows.Forms.PictureBox();
            this.SuspendLayout();
            // 
            // imgBelegSpeichern
            // 
            this.imgBelegSpeichern.BackColor = System.Drawing.Color.White;
            this.imgBelegSpeichern.Location = new System.Drawing.Point(10, 208);
            this.imgBelegSpeichern.Name = "imgBelegSpeichern";
            this.imgBelegSpeichern.Size = new System.Drawing.Size(220, 60);
            this.imgBelegSpeichern.Tag = "Beleg Speichern und Beenden";
            this.imgBelegSpeichern.Click += new System.EventHandler(this.imgBelegSpeichern_Click);
            this.imgBelegSpeichern.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgBelegSpeichern_MouseDown);
            this.imgBelegSpeichern.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgBelegSpeichern_MouseUp);
            this.imgBelegSpeichern.Paint += new System.Windows.Forms.PaintEventHandler(this.imgDrawString);
            // 
            // imgZurueckZurBelegerfassung
            // 
            this.imgZurueckZurBelegerfassung.BackColor = System.Drawing.Color.White;
            this.imgZurueckZurBelegerfassung.Location = new System.Drawing.Point(10, 142);
            this.imgZurueckZurBelegerfassung.Name = "imgZurueckZurBelegerfassung";
            this.imgZurueckZurBelegerfassung.Size = new System.Drawing.Size(220, 60);
            this.imgZurueckZurBelegerfassung.Tag = "Zurück zur Belegerfassung";
            this.imgZurueckZurBelegerfassung.Click += new System.EventHandler(this.imgZurueckZurBelegerfassung_Click);
            this.imgZurueckZurBelegerfassung.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgZurueckZurBelegerfassung_MouseDown);
            this.imgZurueckZurBelegerfassung.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgZurueckZurBelegerfassung_MouseUp);
            this.imgZurueckZurBelegerfassung.Paint += new System.Windows.Forms.PaintEventHandler(this.imgDrawString);
            // 
            // imgBelegLoeschen
            // 
            this.imgBelegLoeschen.BackColor = System.Drawing.Color.White;
            this.imgBelegLoeschen.Location = new System.Drawing.Point(10, 76);
            this.imgBelegLoeschen.Name = "imgBelegLoeschen";
            this.imgBelegLoeschen.Size = new System.Drawing.Size(220, 60);
            this.imgBelegLoeschen.Tag = "Gesamten Beleg löschen";
            this.imgBelegLoeschen.Click += new System.EventHandler(this.imgBelegLoeschen_Click);
            this.imgBelegLoeschen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgBelegLoeschen_MouseDown);
            this.imgBelegLoeschen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgBelegLoeschen_MouseUp);
            this.imgBelegLoeschen.Paint += new System.Windows.Forms.PaintEventHandler(this.imgDrawString);
            // 
            // imgPositionLoeschen
            // 
            this.imgPositionLoeschen.BackColor = System.Drawing.Color.White;
            this.imgPositionLoeschen.Location = new System.Drawing.Point(10, 10);
            this.imgPositionLoeschen.Name = "imgPositionLoeschen";
            this.imgPositionLoeschen.Size = new System.Drawing.Size(220, 60);
            this.imgPositionLoeschen.Tag = "Aktuelle Position löschen";
            this.imgPositionLoeschen.Click += new System.EventHandler(this.imgPositionLoeschen_Click);
            this.imgPositionLoeschen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgPositionLoeschen_MouseDown);
            this.imgPositionLoeschen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgPositionLoeschen_MouseUp);
            this.imgPositionLoeschen.Paint += new System.Windows.Forms.PaintEventHandler(this.imgDrawString);
            // 
            // frmAbbrechen2
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoValidate = System.Windows.Forms.AutoValidate.Disable;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 320);
            this.ControlBox = false;
            this.Controls.Add(this.imgPositionLoeschen);
            this.Controls.Add(this.imgBelegSpeichern);
            this.Controls.Add(this.imgBelegLoeschen);
            this.Controls.Add(this.imgZurueckZurBelegerfassung);
            this.Font = new System.Drawing.Font("Tahoma", 10.5F, System.Drawing.FontStyle.Bold);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmAbbrechen2";
            this.Text = "Abbrechen";
            this.Deactivate += new System.EventHandler(this.Abbrechen2_Form_Deactivate);
            this.Activated += new System.EventHandler(this.Abbrechen2_Form_Activated);
            this.Resize += new System.EventHandler(this.Abbrechen2_Form_Resize);
            this.ResumeLayout(false);
        }
        #endregion

    }
}
