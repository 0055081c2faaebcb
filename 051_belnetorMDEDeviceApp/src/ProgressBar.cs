/*
 * Borderless splash window showing a caption over a progress bar, centered on the primary screen;
 * UpdateProgressBar advances the bar and pumps window messages so it repaints during long work on
 * the UI thread.
 */
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public class ProgressBar : System.Windows.Forms.Form
    {
        public System.Windows.Forms.ProgressBar ctrProgressBar;
        private System.Windows.Forms.Label lblInfo;

        public ProgressBar(string Info)
        {
            this.InitializeComponent();
            lblInfo.Text = Info;
            this.Text = Info;

            this.SetLocation();

            // Processes queued messages so the form paints before the caller resumes blocking
            // work.
            Application.DoEvents();
        }

        private void SetLocation()
        {
            int top;
            int left;
            System.Drawing.Rectangle btm = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;
            top = btm.Height / 2 - this.Height / 2;
            left = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 2 - this.Width / 2;
            
            this.Location = new System.Drawing.Point(left, top);
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblInfo = new System.Windows.Forms.Label();
            this.ctrProgressBar = new System.Windows.Forms.ProgressBar();
            this.SuspendLayout();

            this.lblInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular);
            this.lblInfo.Location = new System.Drawing.Point(16, 17);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(165, 17);
            this.lblInfo.Text = "TE";
            this.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter;

            this.ctrProgressBar.Location = new System.Drawing.Point(16, 44);
            this.ctrProgressBar.Name = "ctrProgressBar";
            this.ctrProgressBar.Size = new System.Drawing.Size(165, 20);

            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.LightGray;
            this.ClientSize = new System.Drawing.Size(200, 80);
            this.ControlBox = false;
            this.Controls.Add(this.lblInfo);
            this.Controls.Add(this.ctrProgressBar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ProgressBar";
            this.Text = "ProgressBar";
            this.ResumeLayout(false);
        }

        public void UpdateProgressBar(int Value)
        {
            // Aktivieren
            this.Focus();
            Application.DoEvents();
            // controle Wert
            if (Value > 100)
            {
                return;
            }

            // Progress only moves forward: with the bar at 40, a call with 30 changes nothing.
            if (ctrProgressBar.Value < Value)
            {
                this.ctrProgressBar.Value = Value;
                ctrProgressBar.Refresh();
                Application.DoEvents();
            }
        }
    }
}
