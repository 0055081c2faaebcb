/*
 * A form that exposes its scan fields, list view and buttons as public fields. This part only
 * sizes the form from shared Konfigurator values. Like the other forms, it passes the window
 * position and, on Win32NT, the last active form through Konfigurator on Deactivate and Activated.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace belnetor.MDE.Device.App
{
    public partial class frmPositionReferenzZuordnung : Form
    {
        public frmPositionReferenzZuordnung()
        {
            InitializeComponent();
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            // The height is the shared height plus 24 pixels.
            this.Size = new System.Drawing.Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }

        private void frmPositionReferenzZuordnung_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void frmPositionReferenzZuordnung_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null)
                {
                    if (Konfigurator.FormParent.Name != this.Name)
                    {
                        // Hides the previously active form so only this one shows on the desktop.
                        Konfigurator.FormParent.Visible = false;
                    }
                }
            }
        }

        private void frmPositionReferenzZuordnung_Resize(object sender, EventArgs e)
        {
            // On Win32NT, any resize is undone by resetting to the shared FormSize, without the 24
            // pixels added in the constructor.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT) { return; }

            this.Size = Konfigurator.FormSize;
        }
    }
}
