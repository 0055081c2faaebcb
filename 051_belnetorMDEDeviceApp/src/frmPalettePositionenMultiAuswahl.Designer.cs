using System;
using System.Windows.Forms;
using System.Drawing;

using static belnetor.MDE.Device.App.Konfigurator;
using belnetor.MDE.Device.App.Properties;

namespace belnetor.MDE.Device.App
{
    partial class frmPalettePositionenMultiAuswahl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        public ListView lstView;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;
        private Label lblInfo;
        public TextBox txtEingabe;
        private Panel panel;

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

        #region Vom Windows Form-Designer generierter Code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPalettePositionenMultiAuswahl));
            this.lstView = new System.Windows.Forms.ListView();
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.txtEingabe = new System.Windows.Forms.TextBox();
            this.lblInfo = new System.Windows.Forms.Label();
            this.panel = new System.Windows.Forms.Panel();
            this.panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(2, 27);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(234, 216);
            this.lstView.TabIndex = 5;
            this.lstView.View = System.Windows.Forms.View.Details;
            this.lstView.SelectedIndexChanged += new System.EventHandler(this.lstView_SelectedIndexChanged);
            this.lstView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstView_ColumnClick);
            this.lstView.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.lstView_KeyPress);
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(2, 247);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(122, 247);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // txtEingabe
            // 
            this.txtEingabe.AcceptsReturn = true;
            this.txtEingabe.Location = new System.Drawing.Point(103, 4);
            this.txtEingabe.Name = "txtEingabe";
            this.txtEingabe.Size = new System.Drawing.Size(133, 21);
            this.txtEingabe.TabIndex =  7;
            this.txtEingabe.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEingabe_KeyPress);
            // 
            // lblInfo
            // 
            this.lblInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblInfo.Location = new System.Drawing.Point(2, 4);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(100, 21);
            this.lblInfo.Tag = "193";
            this.lblInfo.Text = "Artikel / EAN";
            this.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // panel
            // 
            this.panel.BackColor = System.Drawing.Color.White;
            this.panel.Controls.Add(this.lstView);
            this.panel.Controls.Add(this.txtEingabe);
            this.panel.Controls.Add(this.imgAbbrechen);
            this.panel.Controls.Add(this.lblInfo);
            this.panel.Controls.Add(this.imgOK);
            this.panel.Location = new System.Drawing.Point(0, 0);
            this.panel.Name = "panel";
            this.panel.Size = new System.Drawing.Size(240, 300);
            // 
            // frmPalettePositionenMultiAuswahl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 300);
            this.Controls.Add(this.panel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmPalettePositionenMultiAuswahl";
            this.Deactivate += new System.EventHandler(this.frmPalettePositionenMultiAuswahl_Deactivate);
            this.Load += new System.EventHandler(this.frmPalettePositionenMultiAuswahl_Load);
            this.Activated += new System.EventHandler(this.frmPalettePositionenMultiAuswahl_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmPalettePositionenMultiAuswahl_Closing);
            this.Resize += new System.EventHandler(this.frmPalettePositionenMultiAuswahl_Resize);
            this.panel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
