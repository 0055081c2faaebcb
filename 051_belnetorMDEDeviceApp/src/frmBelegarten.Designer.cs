#region Using Directives

using System;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Win32;
using belnetor.MDE.Shared;

#endregion

namespace belnetor.MDE.Device.App
{
    public class frmBelegarten : Form
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public frmBelegarten()
        {
            InitializeComponent();
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            this.Size = Konfigurator.FormSize;
            this.WindowState = Konfigurator.WindowState;
        }

        private void belegartenClic(object sender, EventArgs e)
        {
        }

        #region Events
        private void btnMainAbmelden_Click(object sender, EventArgs e)
        {
        }

        private void btnMainDatenSenden_Click(object sender, EventArgs e)
        {
        }

        private void hauptMenuExtrasDBKompriemirem_Click(object sender, EventArgs e)
        {
        }

        private void hauptMenuAbmelden_Click(object sender, EventArgs e)
        {
        }
        #endregion

        private void frmBelegarten_Resize(object sender, EventArgs e)
        {
            

            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;




            // Bugfix Konfigurator.FormSize wird von einem anderen Formular verändert
            this.Size = Konfigurator.FormSize;

        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmBelegarten));
            this.btnMainEinkauf = new System.Windows.Forms.Button();
            this.btnMainVerkauf = new System.Windows.Forms.Button();
            this.btnMainLager = new System.Windows.Forms.Button();
            this.btnMainSondereBelege = new System.Windows.Forms.Button();
            this.btnMainAbmelden = new System.Windows.Forms.Button();
            this.btnMainDatenSenden = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // btnMainEinkauf
            // 
            this.btnMainEinkauf.BackColor = System.Drawing.Color.Coral;
            this.btnMainEinkauf.Location = new System.Drawing.Point(6, 6);
            this.btnMainEinkauf.Name = "btnMainEinkauf";
            this.btnMainEinkauf.Size = new System.Drawing.Size(113, 100);
            this.btnMainEinkauf.TabIndex = 6;
            this.btnMainEinkauf.Tag = "186";
            this.btnMainEinkauf.Text = "Einkauf";
            // 
            // btnMainVerkauf
            // 
            this.btnMainVerkauf.BackColor = System.Drawing.Color.Coral;
            this.btnMainVerkauf.Location = new System.Drawing.Point(122, 6);
            this.btnMainVerkauf.Name = "btnMainVerkauf";
            this.btnMainVerkauf.Size = new System.Drawing.Size(113, 100);
            this.btnMainVerkauf.TabIndex = 7;
            this.btnMainVerkauf.Tag = "187";
            this.btnMainVerkauf.Text = "Verkauf";
            // 
            // btnMainLager
            // 
            this.btnMainLager.BackColor = System.Drawing.Color.Tan;
            this.btnMainLager.Location = new System.Drawing.Point(6, 109);
            this.btnMainLager.Name = "btnMainLager";
            this.btnMainLager.Size = new System.Drawing.Size(113, 100);
            this.btnMainLager.TabIndex = 8;
            this.btnMainLager.Tag = "188";
            this.btnMainLager.Text = "Lager";
            // 
            // btnMainSondereBelege
            // 
            this.btnMainSondereBelege.BackColor = System.Drawing.Color.Tan;
            this.btnMainSondereBelege.Location = new System.Drawing.Point(122, 109);
            this.btnMainSondereBelege.Name = "btnMainSondereBelege";
            this.btnMainSondereBelege.Size = new System.Drawing.Size(113, 100);
            this.btnMainSondereBelege.TabIndex = 9;
            this.btnMainSondereBelege.Tag = "189";
            this.btnMainSondereBelege.Text = "Sonderbelege";
            // 
            // btnMainAbmelden
            // 
            this.btnMainAbmelden.BackColor = System.Drawing.Color.Khaki;
            this.btnMainAbmelden.Location = new System.Drawing.Point(6, 212);
            this.btnMainAbmelden.Name = "btnMainAbmelden";
            this.btnMainAbmelden.Size = new System.Drawing.Size(113, 100);
            this.btnMainAbmelden.TabIndex = 10;
            this.btnMainAbmelden.Tag = "190";
            this.btnMainAbmelden.Text = "Abmelden";
            // 
            // btnMainDatenSenden
            // 
            this.btnMainDatenSenden.BackColor = System.Drawing.Color.Khaki;
            this.btnMainDatenSenden.Location = new System.Drawing.Point(122, 212);
            this.btnMainDatenSenden.Name = "btnMainDatenSenden";
            this.btnMainDatenSenden.Size = new System.Drawing.Size(113, 100);
            this.btnMainDatenSenden.TabIndex = 11;
            this.btnMainDatenSenden.Tag = "191";
            this.btnMainDatenSenden.Text = "Daten senden";
            // 
            // frmBelegarten
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 320);
            this.Controls.Add(this.btnMainEinkauf);
            this.Controls.Add(this.btnMainVerkauf);
            this.Controls.Add(this.btnMainLager);
            this.Controls.Add(this.btnMainSondereBelege);
            this.Controls.Add(this.btnMainAbmelden);
            this.Controls.Add(this.btnMainDatenSenden);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmBelegarten";
            this.Text = "MDE Belege";
            this.Resize += new System.EventHandler(this.frmBelegarten_Resize);
            this.ResumeLayout(false);

        }
        #endregion Windows Form Designer generated code


#endregion

        public Button btnMainEinkauf;
        public Button btnMainVerkauf;
        public Button btnMainLager;
        public Button btnMainSondereBelege;
        public Button btnMainAbmelden;
        public Button btnMainDatenSenden;
    }
}
