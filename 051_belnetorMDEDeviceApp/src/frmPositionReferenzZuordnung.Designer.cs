namespace belnetor.MDE.Device.App
{
    public partial class frmPositionReferenzZuordnung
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPositionReferenzZuordnung));
            this.label1 = new System.Windows.Forms.Label();
            this.lblPosRestMenge = new System.Windows.Forms.Label();
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.lstView = new System.Windows.Forms.ListView();
            this.txtScanFeld = new System.Windows.Forms.TextBox();
            this.txtScanFeld2 = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.label1.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.label1.Location = new System.Drawing.Point(157, 217);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(79, 20);
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblPosRestMenge
            // 
            this.lblPosRestMenge.BackColor = System.Drawing.SystemColors.Info;
            this.lblPosRestMenge.Location = new System.Drawing.Point(4, 217);
            this.lblPosRestMenge.Name = "lblPosRestMenge";
            this.lblPosRestMenge.Size = new System.Drawing.Size(150, 20);
            this.lblPosRestMenge.Tag = "199";
            this.lblPosRestMenge.Text = "Restmenge";
            // 
            // btnAbbrechen
            // 
            this.btnAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.btnAbbrechen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnAbbrechen.Location = new System.Drawing.Point(123, 247);
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.Size = new System.Drawing.Size(113, 30);
            this.btnAbbrechen.TabIndex = 13;
            this.btnAbbrechen.Text = "Abbrechen";
            // 
            // btnOk
            // 
            this.btnOk.BackColor = System.Drawing.Color.LightGray;
            this.btnOk.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold);
            this.btnOk.Location = new System.Drawing.Point(4, 247);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(114, 30);
            this.btnOk.TabIndex = 14;
            this.btnOk.Text = "OK";
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(4, 51);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(232, 163);
            this.lstView.TabIndex = 12;
            this.lstView.View = System.Windows.Forms.View.Details;
            // 
            // txtScanFeld
            // 
            this.txtScanFeld.Location = new System.Drawing.Point(123, 3);
            this.txtScanFeld.Name = "txtScanFeld";
            this.txtScanFeld.Size = new System.Drawing.Size(113, 21);
            this.txtScanFeld.TabIndex = 11;
            // 
            // txtScanFeld2
            // 
            this.txtScanFeld2.Location = new System.Drawing.Point(123, 24);
            this.txtScanFeld2.Name = "txtScanFeld2";
            this.txtScanFeld2.Size = new System.Drawing.Size(113, 21);
            this.txtScanFeld2.TabIndex = 15;
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.SystemColors.Info;
            this.label2.Location = new System.Drawing.Point(4, 4);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(114, 20);
            this.label2.Tag = "199";
            this.label2.Text = "Referenznummer";
            // 
            // label3
            // 
            this.label3.BackColor = System.Drawing.SystemColors.Info;
            this.label3.Location = new System.Drawing.Point(4, 24);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(114, 20);
            this.label3.Tag = "199";
            this.label3.Text = "Menge";
            // 
            // frmPositionReferenzZuordnung
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 300);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtScanFeld2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblPosRestMenge);
            this.Controls.Add(this.btnAbbrechen);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.lstView);
            this.Controls.Add(this.txtScanFeld);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmPositionReferenzZuordnung";
            this.Deactivate += new System.EventHandler(this.frmPositionReferenzZuordnung_Deactivate);
            this.Activated += new System.EventHandler(this.frmPositionReferenzZuordnung_Activated);
            this.Resize += new System.EventHandler(this.frmPositionReferenzZuordnung_Resize);
            this.ResumeLayout(false);

        }

        #endregion
        public System.Windows.Forms.Label label1;
        public System.Windows.Forms.Label lblPosRestMenge;
        public System.Windows.Forms.Button btnAbbrechen;
        public System.Windows.Forms.Button btnOk;
        public System.Windows.Forms.ListView lstView;
        public System.Windows.Forms.TextBox txtScanFeld;
        public System.Windows.Forms.TextBox txtScanFeld2;
        public System.Windows.Forms.Label label2;
        public System.Windows.Forms.Label label3;

    }
}
