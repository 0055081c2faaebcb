using System;
using System.Drawing;
using System.Windows.Forms;
namespace belnetor.MDE.Device.App
{
	/// <summary>
	/// frmReservierungenVerursacher ist eine Windows-Form, die dazu dient, das Speichern einer Menge
	/// trotz betroffener Reservierungen zu bestätigen.
    /// </summary>
    partial class frmReservierungenVerursacher : System.Windows.Forms.Form
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
		/// 
        private System.ComponentModel.IContainer components=null;

        /// <summary>
        /// Die verwendeten Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
				if (components != null)
				{
					components.Dispose();
				}
            }
            base.Dispose( disposing );
        }
        /// <summary>
        /// Die vom Designer unterstützten Steuerelemente
        /// </summary>
        /// Erforderliche Methode für die Designerunterstützung
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.        
		public PictureBox imgOK;
		public PictureBox imgAbbrechen;
		public ListView lstView;
		public Label lblInfo;
        public PictureBox imgAbbrechenLang;
        public PictureBox imgOKLang;
        #region Vom Windows Form-Designer generierter Code
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmReservierungenVerursacher));
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.lstView = new System.Windows.Forms.ListView();
            this.lblInfo = new System.Windows.Forms.Label();
            this.imgAbbrechenLang = new System.Windows.Forms.PictureBox();
            this.imgOKLang = new System.Windows.Forms.PictureBox();
            this.SuspendLayout();
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(3, 247);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(123, 247);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(3, 5);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(234, 165);
            this.lstView.TabIndex = 6;
            this.lstView.View = System.Windows.Forms.View.Details;
            // 
            // lblInfo
            // 
            this.lblInfo.BackColor = System.Drawing.SystemColors.Info;
            this.lblInfo.ForeColor = System.Drawing.SystemColors.InfoText;
            this.lblInfo.Location = new System.Drawing.Point(3, 173);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(234, 71);
            this.lblInfo.Text = "Die eingegebene Menge wird Reservierungen beeinträchtigen.\r\nMöchten Sie die Pos" +
                "ition trotzdem speichern?";
            // 
            // imgAbbrechenLang
            // 
            this.imgAbbrechenLang.Location = new System.Drawing.Point(3, 255);
            this.imgAbbrechenLang.Name = "imgAbbrechenLang";
            this.imgAbbrechenLang.Size = new System.Drawing.Size(230, 35);
            this.imgAbbrechenLang.Tag = "";
            this.imgAbbrechenLang.Visible = false;
            this.imgAbbrechenLang.Click += new System.EventHandler(this.imgAbbrechenLang_Click);
            this.imgAbbrechenLang.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechenLang_MouseDown);
            this.imgAbbrechenLang.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechenLang_MouseUp);
            // 
            // imgOKLang
            // 
            this.imgOKLang.Location = new System.Drawing.Point(4, 264);
            this.imgOKLang.Name = "imgOKLang";
            this.imgOKLang.Size = new System.Drawing.Size(230, 35);
            this.imgOKLang.Tag = "";
            this.imgOKLang.Visible = false;
            this.imgOKLang.Click += new System.EventHandler(this.imgOKLang_Click);
            this.imgOKLang.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOKLang_MouseDown);
            this.imgOKLang.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOKLang_MouseUp);
            // 
            // frmReservierungenVerursacher
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 300);
            this.Controls.Add(this.imgOKLang);
            this.Controls.Add(this.imgAbbrechenLang);
            this.Controls.Add(this.lblInfo);
            this.Controls.Add(this.lstView);
            this.Controls.Add(this.imgOK);
            this.Controls.Add(this.imgAbbrechen);
            this.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmReservierungenVerursacher";
            this.Text = "Reservierungen";
            this.ResumeLayout(false);

        }
        #endregion
    }
}
