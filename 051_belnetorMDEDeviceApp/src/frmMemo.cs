/*
 * A memo dialog with a multiline text box, an info label and two picture buttons that close it
 * with OK or Cancel, plus a menu item that also closes it with OK. The constructor builds the
 * controls, sets the caption, loads pressed and released button images chosen by screen width,
 * then scales and sizes the form. Activation and deactivation share the window location through
 * Konfigurator. On Win32NT the form recorded as parent is hidden while this one shows, and any
 * resize snaps back to the configured size.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;

namespace belnetor.MDE.Device.App
{
	public class frmMemo : Form
	{
		#region Fields

		private IContainer components;
		private MainMenu mainMenu1;
		private MenuItem menuItem1;
		public PictureBox imgAbbrechen;
		public PictureBox imgOK;
		private InputPanel inputPanel1;

		/// <summary>
		/// Maps each button to its pressed image; _upImages holds the released ones. Both are
		/// filled once by initPictureButtons.
		/// </summary>
		private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
		public Label lblInfo;
		private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

		public TextBox txtMemo;

		#endregion Fields 

		#region Constructors

		public frmMemo()
		{
			InitializeComponent();

			CaptionsInit();
			// Must follow InitializeComponent, because the buttons are used as dictionary keys and
			// a null key makes Add throw.
			initPictureButtons();

            // Size and WindowState are assigned after scaling, so the configured values override
            // any size the scaler set.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            Size = Konfigurator.FormSize;
            WindowState = Konfigurator.WindowState;
		}

		#endregion Constructors 

		#region Methods

		void CaptionsInit()
		{
			base.Text = Strings.String("*", 136).String;
		}

		private void initPictureButtons()
		{
			// A working area wider than 300 pixels gets the VGA set; for example, 480 gives VGA
			// and 240 gives QVGA.
			if (Screen.PrimaryScreen.WorkingArea.Width > 300)
			{
				initVGAPictureButtons();
			}
			else
			{
				initQVGAPictureButtons();
			}
			// Each button starts out showing its released image.
			foreach (KeyValuePair<PictureBox, Image> pair in _upImages)
			{
				pair.Key.Image = pair.Value;
			}

			// Win32
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
				foreach (KeyValuePair<PictureBox, Image> pair in _upImages)
				{
					pair.Key.SizeMode = PictureBoxSizeMode.StretchImage;
				}
			}
		}

		private void initQVGAPictureButtons()
		{
			_upImages.Add(imgOK, Device.App.Properties.QVGAResources.ok);
			_downImages.Add(imgOK, Device.App.Properties.QVGAResources.ok_f);

			_upImages.Add(imgAbbrechen, Device.App.Properties.QVGAResources.abbrechen);
			_downImages.Add(imgAbbrechen, Device.App.Properties.QVGAResources.abbrechen_f);
		}

		private void initVGAPictureButtons()
		{
			_upImages.Add(imgOK, Device.App.Properties.VGAResources.ok);
			_downImages.Add(imgOK, Device.App.Properties.VGAResources.ok_f);

			_upImages.Add(imgAbbrechen, Device.App.Properties.VGAResources.abbrechen);
			_downImages.Add(imgAbbrechen, Device.App.Properties.VGAResources.abbrechen_f);
		}

		/// <summary>
		/// Swaps the button image on press and release. The sender must be a button registered in
		/// both dictionaries, or the lookup throws.
		/// </summary>
		private void clickImage(object sender, bool down)
		{
			Image image = null;

			if (down)
			{
				image = _downImages[sender as PictureBox];
			}
			else
			{
				image = _upImages[sender as PictureBox];
			}
			// A null resource leaves the current image in place.
			if (image != null)
			{
				(sender as PictureBox).Image = image;
			}
		}

		private void menuItem1_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			Close();
		}

		private void frmMemo_Deactivate(object sender, EventArgs e)
		{
            // Saves the position so the next form activated can open at the same spot.
            Konfigurator.FormLocation = this.Location;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
			{
                Konfigurator.FormParent = this;
			}
		}

		private void frmMemo_Activated(object sender, EventArgs e)
		{
			// Fenster anzeigen
            this.Location = Konfigurator.FormLocation;
			this.Visible = true;
            // Hides the form recorded on deactivation; the name check stops this form from hiding
            // itself.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && 
                Konfigurator.FormParent != null && 
                Konfigurator.FormParent.Name != this.Name)
			{
                Konfigurator.FormParent.Visible = false;
			}
		}

		private void frmMemo_Resize(object sender, EventArgs e)
		{
            // Only on Win32NT is every resize forced back to Konfigurator.FormSize.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
			{
				return;
			}
            Size = Konfigurator.FormSize;
		}

		private void imgOK_Click(object sender, EventArgs e)
		{
		    // DialogResult is set before Close so the caller of ShowDialog receives OK.
		    base.DialogResult = DialogResult.OK;
            Close();
		}

		private void imgOK_MouseDown(object sender, MouseEventArgs e)
		{
			clickImage(sender, true);
		}

		private void imgOK_MouseUp(object sender, MouseEventArgs e)
		{
			clickImage(sender, false);
		}

		private void imgAbbrechen_Click(object sender, EventArgs e)
		{
			// Setting DialogResult to Cancel before Close lets the caller tell this apart from OK.
			DialogResult = DialogResult.Cancel;
			Close();
		}

		private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
		{
			clickImage(sender, true);
		}

		private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
		{
			clickImage(sender, false);
		}
		#endregion Methods 
		#region Windows Form Designer generated code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// components owns inputPanel1, so disposing it frees the input panel.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMemo));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.inputPanel1 = new Microsoft.WindowsCE.Forms.InputPanel(this.components);
			this.lblInfo = new System.Windows.Forms.Label();
			this.txtMemo = new System.Windows.Forms.TextBox();
			this.imgOK = new System.Windows.Forms.PictureBox();
			this.imgAbbrechen = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "OK";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// lblInfo
			// 
			this.lblInfo.BackColor = System.Drawing.SystemColors.Info;
			this.lblInfo.Location = new System.Drawing.Point(4, 30);
			this.lblInfo.Name = "lblInfo";
			this.lblInfo.Size = new System.Drawing.Size(230, 20);
			// 
			// txtMemo
			// 
			this.txtMemo.Location = new System.Drawing.Point(4, 54);
			this.txtMemo.Multiline = true;
			this.txtMemo.Name = "txtMemo";
			this.txtMemo.Size = new System.Drawing.Size(230, 185);
			this.txtMemo.TabIndex = 5;
			// 
			// imgOK
			// 
			this.imgOK.BackColor = System.Drawing.Color.White;
			this.imgOK.Location = new System.Drawing.Point(4, 243);
			this.imgOK.Name = "imgOK";
			this.imgOK.Size = new System.Drawing.Size(114, 30);
			this.imgOK.Tag = "";
			this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
			this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
			this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
			// 
			// imgAbbrechen
			// 
			this.imgAbbrechen.Location = new System.Drawing.Point(120, 243);
			this.imgAbbrechen.Name = "imgAbbrechen";
			this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
			this.imgAbbrechen.Tag = "";
			this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
			this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
			this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
			// 
			// frmMemo
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(240, 290);
			this.Controls.Add(this.imgOK);
			this.Controls.Add(this.imgAbbrechen);
			this.Controls.Add(this.lblInfo);
			this.Controls.Add(this.txtMemo);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenu1;
			this.MinimizeBox = false;
			this.Name = "frmMemo";
			this.Text = "frmMemo";
			this.Deactivate += new System.EventHandler(this.frmMemo_Deactivate);
			this.Activated += new System.EventHandler(this.frmMemo_Activated);
			this.Resize += new System.EventHandler(this.frmMemo_Resize);
			this.ResumeLayout(false);

		}
        #endregion
    }
}
