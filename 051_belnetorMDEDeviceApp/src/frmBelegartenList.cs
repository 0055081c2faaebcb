/*
 * Modal dialog with a list box and a back button: the back button cancels it, and on Win32NT every
 * resize snaps it back to the configured size.
 */
using System;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
	public class frmBelegartenList : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		public System.Windows.Forms.ListBox lstBelegarten;
		public System.Windows.Forms.Button btnBelegartAuswahlZurueck;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmBelegartenList));
			this.lstBelegarten = new System.Windows.Forms.ListBox();
			this.btnBelegartAuswahlZurueck = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lstBelegarten
			// 
			this.lstBelegarten.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
			this.lstBelegarten.Location = new System.Drawing.Point(5, 11);
			this.lstBelegarten.Name = "lstBelegarten";
			this.lstBelegarten.Size = new System.Drawing.Size(230, 211);
			this.lstBelegarten.TabIndex = 9;
			// 
			// btnBelegartAuswahlZurueck
			// 
			this.btnBelegartAuswahlZurueck.BackColor = System.Drawing.Color.LightGray;
			this.btnBelegartAuswahlZurueck.Location = new System.Drawing.Point(5, 224);
			this.btnBelegartAuswahlZurueck.Name = "btnBelegartAuswahlZurueck";
			this.btnBelegartAuswahlZurueck.Size = new System.Drawing.Size(230, 35);
			this.btnBelegartAuswahlZurueck.TabIndex = 8;
			this.btnBelegartAuswahlZurueck.Tag = "192";
			this.btnBelegartAuswahlZurueck.Text = "Zurück";
			this.btnBelegartAuswahlZurueck.Click += new System.EventHandler(this.btnBelegartAuswahlZurueck_Click);
			// 
			// frmBelegartenList
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(240, 300);
			this.Controls.Add(this.lstBelegarten);
			this.Controls.Add(this.btnBelegartAuswahlZurueck);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimizeBox = false;
			this.Name = "frmBelegartenList";
			this.Text = "Belegarten";
			this.Resize += new System.EventHandler(this.frmBelegartenList_Resize);
			this.ResumeLayout(false);

		}
		#endregion

		public frmBelegartenList(DBManager dbManager, String query)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
            // Runs after InitializeComponent so the looked-up caption replaces the designer's
            // fixed "Zurück" text.
            CaptionsInit();
            
            // Scaling comes before the configured size and window state are applied, so those
            // settings decide the final form size.
            FormScaler.Instance.ResizeForm(this, 10);
			FormScaler.Instance.ScaleForm(this);

			this.Size = Konfigurator.FormSize;
			this.WindowState = Konfigurator.WindowState;
		}

        private void CaptionsInit()
        {
            btnBelegartAuswahlZurueck.Text = Strings.String("*", 192).String;
        }

		
		private void btnBelegartAuswahlZurueck_Click(object sender, System.EventArgs e)
		{
			// When the form is shown with ShowDialog, setting DialogResult closes it and hands
			// Cancel to the caller.
			DialogResult = DialogResult.Cancel;
		}

		
		private void frmBelegartenList_Resize(object sender, System.EventArgs e)
		{
			// On other platforms the new size is kept.
			if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
				return;
			this.Size = Konfigurator.FormSize;
			
		}
	}
}
