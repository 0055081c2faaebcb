namespace belnetor.MDE.Device.App
{
    partial class frmPositionGewicht
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPositionGewicht));
            this.lblGesamtGewichtInfo = new System.Windows.Forms.Label();
            this.lblPositionenAnzahlInfo = new System.Windows.Forms.Label();
            this.lstView = new System.Windows.Forms.ListView();
            this.lblScan = new System.Windows.Forms.Label();
            this.txtScanFeld = new System.Windows.Forms.TextBox();
            this.lblGesamtGewicht = new System.Windows.Forms.Label();
            this.imgLoeschen = new System.Windows.Forms.PictureBox();
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.txtColliAnzahl = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // lblGesamtGewichtInfo
            // 
            this.lblGesamtGewichtInfo.BackColor = System.Drawing.SystemColors.Info;
            this.lblGesamtGewichtInfo.ForeColor = System.Drawing.SystemColors.WindowText;
            this.lblGesamtGewichtInfo.Location = new System.Drawing.Point(120, 165);
            this.lblGesamtGewichtInfo.Name = "lblGesamtGewichtInfo";
            this.lblGesamtGewichtInfo.Size = new System.Drawing.Size(112, 20);
            this.lblGesamtGewichtInfo.Text = "Gesamtgewicht";
            // 
            // lblPositionenAnzahlInfo
            // 
            this.lblPositionenAnzahlInfo.BackColor = System.Drawing.SystemColors.Info;
            this.lblPositionenAnzahlInfo.ForeColor = System.Drawing.SystemColors.WindowText;
            this.lblPositionenAnzahlInfo.Location = new System.Drawing.Point(4, 166);
            this.lblPositionenAnzahlInfo.Name = "lblPositionenAnzahlInfo";
            this.lblPositionenAnzahlInfo.Size = new System.Drawing.Size(112, 20);
            this.lblPositionenAnzahlInfo.Text = "Colli Anzahl";
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(4, 52);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(232, 112);
            this.lstView.TabIndex = 2;
            this.lstView.View = System.Windows.Forms.View.Details;
            // 
            // lblScan
            // 
            this.lblScan.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lblScan.Location = new System.Drawing.Point(4, 11);
            this.lblScan.Name = "lblScan";
            this.lblScan.Size = new System.Drawing.Size(232, 15);
            this.lblScan.Text = "Scan Feld (Gewicht AI 31, 28)";
            // 
            // txtScanFeld
            // 
            this.txtScanFeld.Location = new System.Drawing.Point(4, 27);
            this.txtScanFeld.Name = "txtScanFeld";
            this.txtScanFeld.Size = new System.Drawing.Size(232, 21);
            this.txtScanFeld.TabIndex = 0;
            this.txtScanFeld.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtScanFeld_KeyPress);
            // 
            // lblGesamtGewicht
            // 
            this.lblGesamtGewicht.BackColor = System.Drawing.Color.White;
            this.lblGesamtGewicht.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblGesamtGewicht.Location = new System.Drawing.Point(122, 187);
            this.lblGesamtGewicht.Name = "lblGesamtGewicht";
            this.lblGesamtGewicht.Size = new System.Drawing.Size(112, 20);
            this.lblGesamtGewicht.Text = "000,00";
            // 
            // imgLoeschen
            // 
            this.imgLoeschen.BackColor = System.Drawing.Color.White;
            this.imgLoeschen.Location = new System.Drawing.Point(4, 211);
            this.imgLoeschen.Name = "imgLoeschen";
            this.imgLoeschen.Size = new System.Drawing.Size(114, 30);
            this.imgLoeschen.Tag = "";
            this.imgLoeschen.Click += new System.EventHandler(this.imgLoeschen_Click);
            this.imgLoeschen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgLoeschen_MouseDown);
            this.imgLoeschen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgLoeschen_MouseUp);
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(4, 244);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(122, 244);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // txtColliAnzahl
            // 
            this.txtColliAnzahl.Location = new System.Drawing.Point(4, 183);
            this.txtColliAnzahl.Name = "txtColliAnzahl";
            this.txtColliAnzahl.Size = new System.Drawing.Size(114, 21);
            this.txtColliAnzahl.TabIndex = 30;
            this.txtColliAnzahl.TextChanged += new System.EventHandler(this.txtColliAnzahl_TextChanged);
            this.txtColliAnzahl.GotFocus += new System.EventHandler(this.txtColliAnzahl_GotFocus);
            // 
            // frmPositionGewicht
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Controls.Add(this.txtColliAnzahl);
            this.Controls.Add(this.imgLoeschen);
            this.Controls.Add(this.imgOK);
            this.Controls.Add(this.imgAbbrechen);
            this.Controls.Add(this.lblGesamtGewicht);
            this.Controls.Add(this.lblGesamtGewichtInfo);
            this.Controls.Add(this.lblPositionenAnzahlInfo);
            this.Controls.Add(this.lstView);
            this.Controls.Add(this.lblScan);
            this.Controls.Add(this.txtScanFeld);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmPositionGewicht";
            this.Text = "Positiongewicht";
            this.Deactivate += new System.EventHandler(this.frmPositionGewicht_Deactivate);
            this.Activated += new System.EventHandler(this.frmPositionGewicht_Activated);
            this.Resize += new System.EventHandler(this.frmPositionGewicht_Resize);
            this.ResumeLayout(false);

        }

        #endregion


        private System.Windows.Forms.Label lblGesamtGewichtInfo;
        private System.Windows.Forms.Label lblPositionenAnzahlInfo;
        public System.Windows.Forms.ListView lstView;
        private System.Windows.Forms.Label lblScan;
        private System.Windows.Forms.TextBox txtScanFeld;
        private System.Windows.Forms.Label lblGesamtGewicht;
        public System.Windows.Forms.PictureBox imgLoeschen;
        public System.Windows.Forms.PictureBox imgOK;
        public System.Windows.Forms.PictureBox imgAbbrechen;
        private System.Windows.Forms.TextBox txtColliAnzahl;
    }
}
