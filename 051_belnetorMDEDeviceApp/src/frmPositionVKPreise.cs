/*
 * A dialog that shows a price and a discount in bold labels, takes a unit price and a discount in
 * text boxes plus one checkbox, and closes with OK or Cancel. The caller reads the public controls
 * after it closes. Its activation events share one location, and on Win32NT one parent form, with
 * other forms through Konfigurator.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public class frmPositionVKPreise
        : Form
    {
        #region GUI
        public CheckBox chkUebernahmeinstandard;
        public Button btnAbbrechen;
        public Button btnOk;
        public Label lblRabatt;
        public Label lblVKPreis;
        private Label lblVKPreisInfo;
        private Label lblRabattAktInfo;
        private Label lblEinzelpreisInfo;
        public TextBox txtEinzelpreis;
        public TextBox txtRabatt;
        private Label lblRabattInfo;
        private Label lblUbernameInStandart;
        #endregion
        public frmPositionVKPreise()
        {
            InitializeComponent();

            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            // Replaces the scaled size with the configured size plus 24 pixels of height.
            this.Size = new Size(Konfigurator.FormSize.Width,
                                 Konfigurator.FormSize.Height + 24);
            WindowState = Konfigurator.WindowState;
        }
        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
        private void btnOk_Click(object sender, EventArgs e)
        {
            // The caller tells OK from Cancel by this result and only then reads the public
            // fields.
            DialogResult = DialogResult.OK;
            Close();
        }

        #region "-- frm events --"
        private void frmPositionVKPreise_Deactivate(object sender, EventArgs e)
        {
            // The next form to activate moves to this saved location, so dialogs open in one
            // place.
            Konfigurator.FormLocation = this.Location;

            if (Konfigurator.PlatformDetector.GetPlatform() ==
                Konfigurator.Platform.Win32NT)
            {
                // The next form that activates hides this form.
                Konfigurator.FormParent = this;
            }
        }
        private void frmPositionVKPreise_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            // Hides the form stored by the last Deactivate; the name check keeps this form from
            // hiding itself.
            if (Konfigurator.PlatformDetector.GetPlatform() ==
                Konfigurator.Platform.Win32NT &&
                Konfigurator.FormParent != null &&
                Konfigurator.FormParent.Name != this.Name)
            {
                Konfigurator.FormParent.Visible = false;
            }
        }
        private void frmPositionVKPreise_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() !=
                Konfigurator.Platform.Win32NT)
            {
                return;
            }

            // On Win32NT every resize, including the constructor's, resets the size to FormSize,
            // which drops the extra 24 pixels.
            this.Size = Konfigurator.FormSize;
        }
        #endregion
        #region "-- windows form designer generated code --"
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

        private System.ComponentModel.IContainer components;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPositionVKPreise));
            this.lblVKPreisInfo = new System.Windows.Forms.Label();
            this.lblRabattAktInfo = new System.Windows.Forms.Label();
            this.chkUebernahmeinstandard = new System.Windows.Forms.CheckBox();
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.lblRabatt = new System.Windows.Forms.Label();
            this.lblVKPreis = new System.Windows.Forms.Label();
            this.lblEinzelpreisInfo = new System.Windows.Forms.Label();
            this.txtEinzelpreis = new System.Windows.Forms.TextBox();
            this.txtRabatt = new System.Windows.Forms.TextBox();
            this.lblRabattInfo = new System.Windows.Forms.Label();
            this.lblUbernameInStandart = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblVKPreisInfo
            // 
            this.lblVKPreisInfo.BackColor = System.Drawing.Color.Linen;
            this.lblVKPreisInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
            this.lblVKPreisInfo.Location = new System.Drawing.Point(3, 27);
            this.lblVKPreisInfo.Name = "lblVKPreisInfo";
            this.lblVKPreisInfo.Size = new System.Drawing.Size(115, 20);
            this.lblVKPreisInfo.Text = "akt. VK Preis";
            // 
            // lblRabattAktInfo
            // 
            this.lblRabattAktInfo.BackColor = System.Drawing.Color.Linen;
            this.lblRabattAktInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
            this.lblRabattAktInfo.Location = new System.Drawing.Point(3, 75);
            this.lblRabattAktInfo.Name = "lblRabattAktInfo";
            this.lblRabattAktInfo.Size = new System.Drawing.Size(115, 20);
            this.lblRabattAktInfo.Text = "akt. Rabatt";
            // 
            // chkUebernahmeinstandard
            // 
            this.chkUebernahmeinstandard.BackColor = System.Drawing.Color.Linen;
            this.chkUebernahmeinstandard.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
            this.chkUebernahmeinstandard.Location = new System.Drawing.Point(193, 140);
            this.chkUebernahmeinstandard.Name = "chkUebernahmeinstandard";
            this.chkUebernahmeinstandard.Size = new System.Drawing.Size(25, 20);
            this.chkUebernahmeinstandard.TabIndex = 3;
            // 
            // btnAbbrechen
            // 
            this.btnAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnAbbrechen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnAbbrechen.Location = new System.Drawing.Point(123, 235);
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.Size = new System.Drawing.Size(113, 30);
            this.btnAbbrechen.TabIndex = 5;
            this.btnAbbrechen.Text = "Abbrechen";
            this.btnAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
            // 
            // btnOk
            // 
            this.btnOk.BackColor = System.Drawing.Color.LightGray;
            this.btnOk.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnOk.Location = new System.Drawing.Point(5, 235);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(114, 30);
            this.btnOk.TabIndex = 6;
            this.btnOk.Text = "OK";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // lblRabatt
            // 
            this.lblRabatt.BackColor = System.Drawing.Color.Linen;
            this.lblRabatt.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblRabatt.Location = new System.Drawing.Point(120, 75);
            this.lblRabatt.Name = "lblRabatt";
            this.lblRabatt.Size = new System.Drawing.Size(100, 20);
            this.lblRabatt.Text = "Rabatt";
            // 
            // lblVKPreis
            // 
            this.lblVKPreis.BackColor = System.Drawing.Color.Linen;
            this.lblVKPreis.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblVKPreis.Location = new System.Drawing.Point(120, 27);
            this.lblVKPreis.Name = "lblVKPreis";
            this.lblVKPreis.Size = new System.Drawing.Size(100, 20);
            this.lblVKPreis.Text = "VK Preis";
            // 
            // lblEinzelpreisInfo
            // 
            this.lblEinzelpreisInfo.BackColor = System.Drawing.Color.Linen;
            this.lblEinzelpreisInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
            this.lblEinzelpreisInfo.Location = new System.Drawing.Point(3, 51);
            this.lblEinzelpreisInfo.Name = "lblEinzelpreisInfo";
            this.lblEinzelpreisInfo.Size = new System.Drawing.Size(115, 20);
            this.lblEinzelpreisInfo.Text = "Einzelpreis";
            // 
            // txtEinzelpreis
            // 
            this.txtEinzelpreis.Location = new System.Drawing.Point(120, 51);
            this.txtEinzelpreis.Name = "txtEinzelpreis";
            this.txtEinzelpreis.Size = new System.Drawing.Size(100, 21);
            this.txtEinzelpreis.TabIndex = 14;
            // 
            // txtRabatt
            // 
            this.txtRabatt.Location = new System.Drawing.Point(120, 99);
            this.txtRabatt.Name = "txtRabatt";
            this.txtRabatt.Size = new System.Drawing.Size(100, 21);
            this.txtRabatt.TabIndex = 16;
            // 
            // lblRabattInfo
            // 
            this.lblRabattInfo.BackColor = System.Drawing.Color.Linen;
            this.lblRabattInfo.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
            this.lblRabattInfo.Location = new System.Drawing.Point(3, 99);
            this.lblRabattInfo.Name = "lblRabattInfo";
            this.lblRabattInfo.Size = new System.Drawing.Size(115, 20);
            this.lblRabattInfo.Text = "Rabatt";
            // 
            // lblUbernameInStandart
            // 
            this.lblUbernameInStandart.BackColor = System.Drawing.Color.Linen;
            this.lblUbernameInStandart.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
            this.lblUbernameInStandart.Location = new System.Drawing.Point(3, 140);
            this.lblUbernameInStandart.Name = "lblUbernameInStandart";
            this.lblUbernameInStandart.Size = new System.Drawing.Size(184, 20);
            this.lblUbernameInStandart.Text = "Übernahme in Standard";
            // 
            // frmPositionVKPreise
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Controls.Add(this.lblUbernameInStandart);
            this.Controls.Add(this.txtRabatt);
            this.Controls.Add(this.lblRabattInfo);
            this.Controls.Add(this.txtEinzelpreis);
            this.Controls.Add(this.lblEinzelpreisInfo);
            this.Controls.Add(this.lblRabatt);
            this.Controls.Add(this.lblVKPreis);
            this.Controls.Add(this.btnAbbrechen);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.chkUebernahmeinstandard);
            this.Controls.Add(this.lblRabattAktInfo);
            this.Controls.Add(this.lblVKPreisInfo);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmPositionVKPreise";
            this.Text = "VK Preise";
            this.Deactivate += new System.EventHandler(this.frmPositionVKPreise_Deactivate);
            this.Activated += new System.EventHandler(this.frmPositionVKPreise_Activated);
            this.Resize += new System.EventHandler(this.frmPositionVKPreise_Resize);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
