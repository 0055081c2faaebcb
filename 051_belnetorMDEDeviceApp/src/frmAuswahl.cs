/*
 * Shows a selection dialog: a list view with OK and cancel picture buttons that close the form
 * with DialogResult OK or Cancel. On construction it loads pressed and released button images for
 * the screen size, positions the panel for the platform, then takes its location, scale, size and
 * window state from shared Konfigurator settings. On the desktop platform the Activated and
 * Deactivate handlers pass the shared location and the "parent" form between dialogs: a form that
 * is deactivated records itself, and the next form activated hides it. The Resize handler keeps
 * the form at the configured size on the desktop.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
namespace belnetor.MDE.Device.App
{
    public partial class frmAuswahl : Form
    {
        public frmAuswahl()
        {
            InitializeComponent();

            this.initPictureButtons();

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                this.panel.Location = new System.Drawing.Point(0, 0);
            }
            else if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // On the desktop the panel is moved two pixels left; other platforms keep it at
                // the origin.
                this.panel.Location = new System.Drawing.Point(-2, 0);
            }
            else
            {
                this.panel.Location = new System.Drawing.Point(0, 0);
            }
            this.Location = Konfigurator.FormLocation;
            // The form is scaled by the shared factor after the images are set, so the picture
            // boxes are scaled along with the other controls.
            belnetor.MDE.Device.App.FormScaler.Instance.ResizeForm(this, 10);
            belnetor.MDE.Device.App.FormScaler.Instance.ScaleForm(this);
            // The height is set 24 pixels larger than the configured form size.
            this.Size = new System.Drawing.Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }

        // Button
        private void initPictureButtons()
        {
            // A working area wider than 300 pixels selects the VGA images, otherwise the QVGA
            // ones; the dictionaries are filled once per form, as a second Add of the same key
            // would throw.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }

            foreach (KeyValuePair<PictureBox, Image> kp in this._upImages)
            {
                kp.Key.Image = kp.Value;
            }

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> kp in this._upImages)
                {
                    // Stretching fits the bitmaps to picture boxes that scaling has resized.
                    kp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        private void initQVGAPictureButtons()
        {
            // Upimages
            this._upImages.Add(this.imgOK, belnetor.MDE.Device.App.Properties.QVGAResources.ok);
            this._upImages.Add(this.imgAbbrechen, belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen);
            // Downimages
            this._downImages.Add(this.imgOK, belnetor.MDE.Device.App.Properties.QVGAResources.ok_f);
            this._downImages.Add(this.imgAbbrechen, belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen_f);
        }

        private void initVGAPictureButtons()
        {
            this._upImages.Add(this.imgOK, belnetor.MDE.Device.App.Properties.VGAResources.ok);
            this._upImages.Add(this.imgAbbrechen, belnetor.MDE.Device.App.Properties.VGAResources.abbrechen);
            this._downImages.Add(this.imgOK, belnetor.MDE.Device.App.Properties.VGAResources.ok_f);
            this._downImages.Add(this.imgAbbrechen, belnetor.MDE.Device.App.Properties.VGAResources.abbrechen_f);
        }

        /// <summary>
        /// Swaps the sender's image to the pressed or released version; the dictionary indexer
        /// throws if the sender is not one of the registered picture boxes.
        /// </summary>
        private void clickImage(object sender, bool down)
        {

            Image img = null;
            if (down)
            {
                // bei einem MouseDown
                img = this._downImages[sender as PictureBox];
            }
            else
            {
                // bei einem MouseUp
                img = this._upImages[sender as PictureBox];
            }

            if (img != null)
            {
                (sender as PictureBox).Image = img;
            }
        }
        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        private void btnOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void frmAuswahl_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            // On the desktop, the form recorded by the last deactivation is hidden, unless it has
            // this form's name, so that only the active dialog stays visible.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT &&
                Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
            {
                Konfigurator.FormParent.Visible = false;
            }
        }

        private void frmAuswahl_Deactivate(object sender, EventArgs e)
        {
            // Saves the position so the next activated form opens at the same place.
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void frmAuswahl_Resize(object sender, EventArgs e)
        {
            // On the desktop any resize is undone by restoring the configured size; other
            // platforms keep whatever size results.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }

            this.Size = Konfigurator.FormSize;
        }

        private void imgOK_Click(object sender, EventArgs e)
        {
            // Callers that show this form as a dialog read this result to tell OK from cancel.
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

        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }
        }
    }
