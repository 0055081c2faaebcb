/*
 * Shows a fixed dialog with nine rows of input slots and two picture boxes that act as OK and
 * Cancel buttons. Each row has a label, a text box, a combo box and a check box, all created
 * disabled and hidden, so code outside this class has to enable and show the controls it needs and
 * read their values. The constructor builds the controls, chooses VGA or QVGA button images from
 * the screen width, and restores location, size and window state from Konfigurator. Activated and
 * Deactivate keep that shared location current and, on Win32NT, hide the previously recorded form.
 */
namespace belnetor.MDE.Device.App
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using belnetor.MDE.Device.App.Properties;

	public class frmUserFelder : System.Windows.Forms.Form
	{

		//Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		//Wird vom Windows Form-Designer benötigt.
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Row i sits at y ≈ 10 + 22·i: for example, txt3 is at y 76. The text box, combo box and
		/// check box of a row all occupy the same spot, so normally only one of them is shown.
		/// </summary>
		internal System.Windows.Forms.Label lbl8;
		internal System.Windows.Forms.TextBox txt8;
		internal System.Windows.Forms.Label lbl7;
		internal System.Windows.Forms.TextBox txt7;
		internal System.Windows.Forms.Label lbl6;
		internal System.Windows.Forms.TextBox txt6;
		internal System.Windows.Forms.Label lbl5;
		internal System.Windows.Forms.TextBox txt5;
		internal System.Windows.Forms.Label lbl4;
		internal System.Windows.Forms.TextBox txt4;
		internal System.Windows.Forms.Label lbl3;
		internal System.Windows.Forms.TextBox txt3;
		internal System.Windows.Forms.Label lbl2;
		internal System.Windows.Forms.TextBox txt2;
		internal System.Windows.Forms.Label lbl1;
		internal System.Windows.Forms.TextBox txt1;
		internal System.Windows.Forms.Label lbl0;
		internal System.Windows.Forms.TextBox txt0;
		/// <summary>
		/// The combo boxes and check boxes are public, while the labels and text boxes are
		/// internal.
		/// </summary>
		public System.Windows.Forms.ComboBox cbo0;
		public System.Windows.Forms.ComboBox cbo1;
		public System.Windows.Forms.ComboBox cbo2;
		public System.Windows.Forms.ComboBox cbo3;
		public System.Windows.Forms.ComboBox cbo4;
		public System.Windows.Forms.ComboBox cbo5;
		public System.Windows.Forms.ComboBox cbo6;
		public System.Windows.Forms.ComboBox cbo7;
		public System.Windows.Forms.ComboBox cbo8;
		public System.Windows.Forms.CheckBox checkBox1;
		public System.Windows.Forms.CheckBox checkBox2;
		public System.Windows.Forms.CheckBox checkBox3;
		public System.Windows.Forms.CheckBox checkBox4;
		public System.Windows.Forms.CheckBox checkBox5;
		public System.Windows.Forms.CheckBox checkBox6;
		public System.Windows.Forms.CheckBox checkBox7;
		public System.Windows.Forms.CheckBox checkBox8;
		public System.Windows.Forms.CheckBox checkBox0;
		public System.Windows.Forms.PictureBox imgOK;
		public System.Windows.Forms.PictureBox imgAbbrechen;

		//HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
		//Das Bearbeiten ist nicht möglich. Verwenden Sie dazu den Windows Form-Designer.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmUserFelder));
			this.lbl8 = new System.Windows.Forms.Label();
			this.txt8 = new System.Windows.Forms.TextBox();
			this.lbl7 = new System.Windows.Forms.Label();
			this.txt7 = new System.Windows.Forms.TextBox();
			this.lbl6 = new System.Windows.Forms.Label();
			this.txt6 = new System.Windows.Forms.TextBox();
			this.lbl5 = new System.Windows.Forms.Label();
			this.txt5 = new System.Windows.Forms.TextBox();
			this.lbl4 = new System.Windows.Forms.Label();
			this.txt4 = new System.Windows.Forms.TextBox();
			this.lbl3 = new System.Windows.Forms.Label();
			this.txt3 = new System.Windows.Forms.TextBox();
			this.lbl2 = new System.Windows.Forms.Label();
			this.txt2 = new System.Windows.Forms.TextBox();
			this.lbl1 = new System.Windows.Forms.Label();
			this.txt1 = new System.Windows.Forms.TextBox();
			this.lbl0 = new System.Windows.Forms.Label();
			this.txt0 = new System.Windows.Forms.TextBox();
			this.cbo0 = new System.Windows.Forms.ComboBox();
			this.cbo1 = new System.Windows.Forms.ComboBox();
			this.cbo2 = new System.Windows.Forms.ComboBox();
			this.cbo3 = new System.Windows.Forms.ComboBox();
			this.cbo4 = new System.Windows.Forms.ComboBox();
			this.cbo5 = new System.Windows.Forms.ComboBox();
			this.cbo6 = new System.Windows.Forms.ComboBox();
			this.cbo7 = new System.Windows.Forms.ComboBox();
			this.cbo8 = new System.Windows.Forms.ComboBox();
			this.checkBox0 = new System.Windows.Forms.CheckBox();
			this.checkBox1 = new System.Windows.Forms.CheckBox();
			this.checkBox2 = new System.Windows.Forms.CheckBox();
			this.checkBox3 = new System.Windows.Forms.CheckBox();
			this.checkBox4 = new System.Windows.Forms.CheckBox();
			this.checkBox5 = new System.Windows.Forms.CheckBox();
			this.checkBox6 = new System.Windows.Forms.CheckBox();
			this.checkBox7 = new System.Windows.Forms.CheckBox();
			this.checkBox8 = new System.Windows.Forms.CheckBox();
			this.imgOK = new System.Windows.Forms.PictureBox();
			this.imgAbbrechen = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// lbl8
			// 
			this.lbl8.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl8.Location = new System.Drawing.Point(6, 190);
			this.lbl8.Name = "lbl8";
			this.lbl8.Size = new System.Drawing.Size(108, 14);
			// 
			// txt8
			// 
			this.txt8.Enabled = false;
			this.txt8.Location = new System.Drawing.Point(117, 186);
			this.txt8.Name = "txt8";
			this.txt8.Size = new System.Drawing.Size(120, 21);
			this.txt8.TabIndex = 9;
			this.txt8.Visible = false;
			this.txt8.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl7
			// 
			this.lbl7.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl7.Location = new System.Drawing.Point(6, 168);
			this.lbl7.Name = "lbl7";
			this.lbl7.Size = new System.Drawing.Size(108, 14);
			// 
			// txt7
			// 
			this.txt7.Enabled = false;
			this.txt7.Location = new System.Drawing.Point(117, 164);
			this.txt7.Name = "txt7";
			this.txt7.Size = new System.Drawing.Size(120, 21);
			this.txt7.TabIndex = 8;
			this.txt7.Visible = false;
			this.txt7.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl6
			// 
			this.lbl6.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl6.Location = new System.Drawing.Point(6, 146);
			this.lbl6.Name = "lbl6";
			this.lbl6.Size = new System.Drawing.Size(108, 14);
			// 
			// txt6
			// 
			this.txt6.Enabled = false;
			this.txt6.Location = new System.Drawing.Point(117, 142);
			this.txt6.Name = "txt6";
			this.txt6.Size = new System.Drawing.Size(120, 21);
			this.txt6.TabIndex = 7;
			this.txt6.Visible = false;
			this.txt6.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl5
			// 
			this.lbl5.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl5.Location = new System.Drawing.Point(6, 124);
			this.lbl5.Name = "lbl5";
			this.lbl5.Size = new System.Drawing.Size(108, 14);
			// 
			// txt5
			// 
			this.txt5.Enabled = false;
			this.txt5.Location = new System.Drawing.Point(117, 120);
			this.txt5.Name = "txt5";
			this.txt5.Size = new System.Drawing.Size(120, 21);
			this.txt5.TabIndex = 6;
			this.txt5.Visible = false;
			this.txt5.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl4
			// 
			this.lbl4.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl4.Location = new System.Drawing.Point(6, 102);
			this.lbl4.Name = "lbl4";
			this.lbl4.Size = new System.Drawing.Size(108, 14);
			// 
			// txt4
			// 
			this.txt4.Enabled = false;
			this.txt4.Location = new System.Drawing.Point(117, 98);
			this.txt4.Name = "txt4";
			this.txt4.Size = new System.Drawing.Size(120, 21);
			this.txt4.TabIndex = 5;
			this.txt4.Visible = false;
			this.txt4.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl3
			// 
			this.lbl3.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl3.Location = new System.Drawing.Point(6, 80);
			this.lbl3.Name = "lbl3";
			this.lbl3.Size = new System.Drawing.Size(108, 14);
			// 
			// txt3
			// 
			this.txt3.Enabled = false;
			this.txt3.Location = new System.Drawing.Point(117, 76);
			this.txt3.Name = "txt3";
			this.txt3.Size = new System.Drawing.Size(120, 21);
			this.txt3.TabIndex = 4;
			this.txt3.Visible = false;
			this.txt3.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl2
			// 
			this.lbl2.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl2.Location = new System.Drawing.Point(6, 58);
			this.lbl2.Name = "lbl2";
			this.lbl2.Size = new System.Drawing.Size(108, 14);
			// 
			// txt2
			// 
			this.txt2.Enabled = false;
			this.txt2.Location = new System.Drawing.Point(117, 54);
			this.txt2.Name = "txt2";
			this.txt2.Size = new System.Drawing.Size(120, 21);
			this.txt2.TabIndex = 3;
			this.txt2.Visible = false;
			this.txt2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl1
			// 
			this.lbl1.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl1.Location = new System.Drawing.Point(6, 36);
			this.lbl1.Name = "lbl1";
			this.lbl1.Size = new System.Drawing.Size(108, 14);
			// 
			// txt1
			// 
			this.txt1.Enabled = false;
			this.txt1.Location = new System.Drawing.Point(117, 32);
			this.txt1.Name = "txt1";
			this.txt1.Size = new System.Drawing.Size(120, 21);
			this.txt1.TabIndex = 2;
			this.txt1.Visible = false;
			this.txt1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// lbl0
			// 
			this.lbl0.ForeColor = System.Drawing.SystemColors.InfoText;
			this.lbl0.Location = new System.Drawing.Point(6, 13);
			this.lbl0.Name = "lbl0";
			this.lbl0.Size = new System.Drawing.Size(108, 14);
			// 
			// txt0
			// 
			this.txt0.Enabled = false;
			this.txt0.Location = new System.Drawing.Point(117, 10);
			this.txt0.Name = "txt0";
			this.txt0.Size = new System.Drawing.Size(120, 21);
			this.txt0.TabIndex = 1;
			this.txt0.Visible = false;
			this.txt0.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
			// 
			// cbo0
			// 
			this.cbo0.Enabled = false;
			this.cbo0.Location = new System.Drawing.Point(123, 10);
			this.cbo0.Name = "cbo0";
			this.cbo0.Size = new System.Drawing.Size(110, 22);
			this.cbo0.TabIndex = 39;
			this.cbo0.Visible = false;
			// 
			// cbo1
			// 
			this.cbo1.Enabled = false;
			this.cbo1.Location = new System.Drawing.Point(123, 32);
			this.cbo1.Name = "cbo1";
			this.cbo1.Size = new System.Drawing.Size(110, 22);
			this.cbo1.TabIndex = 40;
			this.cbo1.Visible = false;
			// 
			// cbo2
			// 
			this.cbo2.Enabled = false;
			this.cbo2.Location = new System.Drawing.Point(123, 54);
			this.cbo2.Name = "cbo2";
			this.cbo2.Size = new System.Drawing.Size(110, 22);
			this.cbo2.TabIndex = 41;
			this.cbo2.Visible = false;
			// 
			// cbo3
			// 
			this.cbo3.Enabled = false;
			this.cbo3.Location = new System.Drawing.Point(123, 76);
			this.cbo3.Name = "cbo3";
			this.cbo3.Size = new System.Drawing.Size(110, 22);
			this.cbo3.TabIndex = 42;
			this.cbo3.Visible = false;
			// 
			// cbo4
			// 
			this.cbo4.Enabled = false;
			this.cbo4.Location = new System.Drawing.Point(123, 98);
			this.cbo4.Name = "cbo4";
			this.cbo4.Size = new System.Drawing.Size(110, 22);
			this.cbo4.TabIndex = 43;
			this.cbo4.Visible = false;
			// 
			// cbo5
			// 
			this.cbo5.Enabled = false;
			this.cbo5.Location = new System.Drawing.Point(123, 120);
			this.cbo5.Name = "cbo5";
			this.cbo5.Size = new System.Drawing.Size(110, 22);
			this.cbo5.TabIndex = 44;
			this.cbo5.Visible = false;
			// 
			// cbo6
			// 
			this.cbo6.Enabled = false;
			this.cbo6.Location = new System.Drawing.Point(123, 142);
			this.cbo6.Name = "cbo6";
			this.cbo6.Size = new System.Drawing.Size(110, 22);
			this.cbo6.TabIndex = 45;
			this.cbo6.Visible = false;
			// 
			// cbo7
			// 
			this.cbo7.Enabled = false;
			this.cbo7.Location = new System.Drawing.Point(123, 164);
			this.cbo7.Name = "cbo7";
			this.cbo7.Size = new System.Drawing.Size(110, 22);
			this.cbo7.TabIndex = 46;
			this.cbo7.Visible = false;
			// 
			// cbo8
			// 
			this.cbo8.Enabled = false;
			this.cbo8.Location = new System.Drawing.Point(123, 186);
			this.cbo8.Name = "cbo8";
			this.cbo8.Size = new System.Drawing.Size(110, 22);
			this.cbo8.TabIndex = 47;
			this.cbo8.Visible = false;
			// 
			// checkBox0
			// 
			this.checkBox0.Enabled = false;
			this.checkBox0.Location = new System.Drawing.Point(117, 10);
			this.checkBox0.Name = "checkBox0";
			this.checkBox0.Size = new System.Drawing.Size(69, 22);
			this.checkBox0.TabIndex = 57;
			this.checkBox0.Visible = false;
			// 
			// checkBox1
			// 
			this.checkBox1.Enabled = false;
			this.checkBox1.Location = new System.Drawing.Point(117, 32);
			this.checkBox1.Name = "checkBox1";
			this.checkBox1.Size = new System.Drawing.Size(69, 22);
			this.checkBox1.TabIndex = 58;
			this.checkBox1.Visible = false;
			// 
			// checkBox2
			// 
			this.checkBox2.Enabled = false;
			this.checkBox2.Location = new System.Drawing.Point(117, 54);
			this.checkBox2.Name = "checkBox2";
			this.checkBox2.Size = new System.Drawing.Size(69, 22);
			this.checkBox2.TabIndex = 59;
			this.checkBox2.Visible = false;
			// 
			// checkBox3
			// 
			this.checkBox3.Enabled = false;
			this.checkBox3.Location = new System.Drawing.Point(117, 76);
			this.checkBox3.Name = "checkBox3";
			this.checkBox3.Size = new System.Drawing.Size(69, 22);
			this.checkBox3.TabIndex = 60;
			this.checkBox3.Visible = false;
			// 
			// checkBox4
			// 
			this.checkBox4.Enabled = false;
			this.checkBox4.Location = new System.Drawing.Point(117, 98);
			this.checkBox4.Name = "checkBox4";
			this.checkBox4.Size = new System.Drawing.Size(69, 22);
			this.checkBox4.TabIndex = 61;
			this.checkBox4.Visible = false;
			// 
			// checkBox5
			// 
			this.checkBox5.Enabled = false;
			this.checkBox5.Location = new System.Drawing.Point(117, 120);
			this.checkBox5.Name = "checkBox5";
			this.checkBox5.Size = new System.Drawing.Size(69, 22);
			this.checkBox5.TabIndex = 62;
			this.checkBox5.Visible = false;
			// 
			// checkBox6
			// 
			this.checkBox6.Enabled = false;
			this.checkBox6.Location = new System.Drawing.Point(117, 142);
			this.checkBox6.Name = "checkBox6";
			this.checkBox6.Size = new System.Drawing.Size(69, 22);
			this.checkBox6.TabIndex = 63;
			this.checkBox6.Visible = false;
			// 
			// checkBox7
			// 
			this.checkBox7.Enabled = false;
			this.checkBox7.Location = new System.Drawing.Point(117, 164);
			this.checkBox7.Name = "checkBox7";
			this.checkBox7.Size = new System.Drawing.Size(69, 22);
			this.checkBox7.TabIndex = 64;
			this.checkBox7.Visible = false;
			// 
			// checkBox8
			// 
			this.checkBox8.Enabled = false;
			this.checkBox8.Location = new System.Drawing.Point(117, 186);
			this.checkBox8.Name = "checkBox8";
			this.checkBox8.Size = new System.Drawing.Size(69, 22);
			this.checkBox8.TabIndex = 65;
			this.checkBox8.Visible = false;
			// 
			// imgOK
			// 
			this.imgOK.BackColor = System.Drawing.Color.White;
			this.imgOK.Location = new System.Drawing.Point(3, 222);
			this.imgOK.Name = "imgOK";
			this.imgOK.Size = new System.Drawing.Size(114, 30);
			this.imgOK.Tag = "";
			this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
			this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
			this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
			// 
			// imgAbbrechen
			// 
			this.imgAbbrechen.Location = new System.Drawing.Point(122, 222);
			this.imgAbbrechen.Name = "imgAbbrechen";
			this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
			this.imgAbbrechen.Tag = "";
			this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
			this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
			this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
			// 
			// frmUserFelder
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(240, 276);
			this.Controls.Add(this.imgOK);
			this.Controls.Add(this.imgAbbrechen);
			this.Controls.Add(this.checkBox8);
			this.Controls.Add(this.checkBox7);
			this.Controls.Add(this.checkBox6);
			this.Controls.Add(this.checkBox5);
			this.Controls.Add(this.checkBox4);
			this.Controls.Add(this.checkBox3);
			this.Controls.Add(this.checkBox2);
			this.Controls.Add(this.checkBox1);
			this.Controls.Add(this.checkBox0);
			this.Controls.Add(this.cbo8);
			this.Controls.Add(this.cbo7);
			this.Controls.Add(this.cbo6);
			this.Controls.Add(this.cbo5);
			this.Controls.Add(this.cbo4);
			this.Controls.Add(this.cbo3);
			this.Controls.Add(this.cbo2);
			this.Controls.Add(this.cbo1);
			this.Controls.Add(this.cbo0);
			this.Controls.Add(this.lbl8);
			this.Controls.Add(this.txt8);
			this.Controls.Add(this.lbl7);
			this.Controls.Add(this.txt7);
			this.Controls.Add(this.lbl6);
			this.Controls.Add(this.txt6);
			this.Controls.Add(this.lbl5);
			this.Controls.Add(this.txt5);
			this.Controls.Add(this.lbl4);
			this.Controls.Add(this.txt4);
			this.Controls.Add(this.lbl3);
			this.Controls.Add(this.txt3);
			this.Controls.Add(this.lbl2);
			this.Controls.Add(this.txt2);
			this.Controls.Add(this.lbl1);
			this.Controls.Add(this.txt1);
			this.Controls.Add(this.lbl0);
			this.Controls.Add(this.txt0);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimizeBox = false;
			this.Name = "frmUserFelder";
			this.Text = "Benutzerdefinierte Felder";
			this.Deactivate += new System.EventHandler(this.frmUserFelder_Deactivate);
			this.Activated += new System.EventHandler(this.frmUserFelder_Activated);
			this.Resize += new System.EventHandler(this.frmUserFelder_Resize);
			this.ResumeLayout(false);

		}

		#region "Picture boxes initialisieren"
		/// <summary>
		/// These map each picture box to its pressed and released image. They are filled once by
		/// initPictureButtons, and Dictionary.Add throws on a duplicate key, so that method must
		/// run only once per instance.
		/// </summary>
		private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
		private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

		private void initPictureButtons()
		{
			// The screen width picks the image set: a 240-pixel-wide work area gets the QVGA
			// images, and a 480-pixel-wide one gets the VGA images.
			if (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width > 300) {
				initVGAPictureButtons();
			} else {
				initQVGAPictureButtons();
			}
			//'set up images
			foreach (KeyValuePair<PictureBox, Image> p in _upImages) {
				p.Key.Image = p.Value;
			}

			//On the PC, picturebox.stretchImage = False seems not to display an image that is larger than the picturebox
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT) {
				foreach (KeyValuePair<PictureBox, Image> p in _upImages) {
					p.Key.SizeMode = PictureBoxSizeMode.StretchImage;
				}
			}
		}

		private void initQVGAPictureButtons()
		{

			_upImages.Add(this.imgOK, QVGAResources.ok);
			_downImages.Add(this.imgOK, QVGAResources.ok_f);

			_upImages.Add(this.imgAbbrechen, QVGAResources.abbrechen);
			_downImages.Add(this.imgAbbrechen, QVGAResources.abbrechen_f);

		}

		private void initVGAPictureButtons()
		{
			_upImages.Add(this.imgOK, VGAResources.ok);
			_downImages.Add(this.imgOK, VGAResources.ok_f);

			_upImages.Add(this.imgAbbrechen, VGAResources.abbrechen);
			_downImages.Add(this.imgAbbrechen, VGAResources.abbrechen_f);

		}

		/// <summary>
		/// Called by the MouseDown and MouseUp handlers of both buttons. The dictionary indexer
		/// throws if the sender is not a registered picture box, or is not a PictureBox at all
		/// (null key). The null check only skips entries whose stored image is null.
		/// </summary>
		private void clickImage(object sender, bool down)
		{
			Image img = null;

			if (down) {
				img = _downImages[sender as PictureBox];
			} else {
				img = _upImages[sender as PictureBox];
			}

			if ((img != null)) {
				(sender as PictureBox).Image = img;
			}
		}
		#endregion

		public frmUserFelder()
		{
			// InitializeComponent has to come first, because initPictureButtons keys the
			// dictionaries by control instances that must already exist.
			InitializeComponent();
			initPictureButtons();

			this.Location = Konfigurator.FormLocation;
			FormScaler.Instance.ResizeForm(this, 10);
			FormScaler.Instance.ScaleForm(this);
			// After scaling, the stored size replaces the scaled one, with 24 pixels added to the
			// height.
			this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
			this.WindowState = Konfigurator.WindowState;

		}

		/// <summary>
		/// Enter moves focus to the next text box and selects its text, but only if that box is
		/// enabled. If the next box is disabled, or the sender is txt8, which has no successor,
		/// nothing happens. e.Handled is never set.
		/// </summary>
		private void KeyPress_abfangen(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (e.KeyChar == Convert.ToChar(Keys.Enter)) {

				if (sender == this.txt0) {
					if (this.txt1.Enabled) {
						this.txt1.SelectAll();
						this.txt1.Focus();
						return;
					}
				} else if (sender == this.txt1) {
					if (this.txt2.Enabled) {
						this.txt2.SelectAll();
						this.txt2.Focus();
						return;
					}
				} else if (sender == this.txt2) {
					if (this.txt3.Enabled) {
						this.txt3.SelectAll();
						this.txt3.Focus();
						return;
					}
				} else if (sender == this.txt3) {
					if (this.txt4.Enabled) {
						this.txt4.SelectAll();
						this.txt4.Focus();
						return;
					}
				} else if (sender == this.txt4) {
					if (this.txt5.Enabled) {
						this.txt5.SelectAll();
						this.txt5.Focus();
						return;
					}
				} else if (sender == this.txt5) {
					if (this.txt6.Enabled) {
						this.txt6.SelectAll();
						this.txt6.Focus();
						return;
					}
				} else if (sender == this.txt6) {
					if (this.txt7.Enabled) {
						this.txt7.SelectAll();
						this.txt7.Focus();
						return;
					}
				} else if (sender == this.txt7) {
					if (this.txt8.Enabled) {
						this.txt8.SelectAll();
						this.txt8.Focus();
						return;
					}
				}
			}
		}

		private void btnAbbrechen_Click(System.Object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void btnOk_Click(System.Object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		/// <summary>
		/// Saves the position so the next form activated can appear in the same place. On Win32NT
		/// it also records this form as the one to hide later.
		/// </summary>
		private void frmUserFelder_Deactivate(object sender, System.EventArgs e)
		{
			Konfigurator.FormLocation = this.Location;
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT) {
				Konfigurator.FormParent = this;
			}
		}

		private void frmUserFelder_Activated(object sender, System.EventArgs e)
		{
			this.Location = Konfigurator.FormLocation;
			this.Visible = true;
			// The check compares Name rather than the instance, so another form with the same Name
			// is never hidden by this one.
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name) {
				Konfigurator.FormParent.Visible = false;
			}
		}

		private void frmUserFelder_Resize(object sender, System.EventArgs e)
		{
			// Any resize on Win32NT snaps the form back to Konfigurator.FormSize; other platforms
			// keep the new size.
			if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
				return;
			this.Size = Konfigurator.FormSize;
		}

		#region "Click von OK/Abbrechen behandeln"
		/// <summary>
		/// The DialogResult is set before Close so that the caller of ShowDialog receives OK.
		/// </summary>
		private void imgOK_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		/// <summary>
		/// Shows the pressed image while the button is held down; MouseUp restores the released
		/// image.
		/// </summary>
		private void imgOK_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			clickImage(sender, true);
		}

		private void imgOK_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			clickImage(sender, false);
		}

		private void imgAbbrechen_Click(object sender, System.EventArgs e)
		{
			// Reports Cancel to the caller of ShowDialog.
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void imgAbbrechen_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			clickImage(sender, true);
		}

		private void imgAbbrechen_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			clickImage(sender, false);
		}
		#endregion

	}
}
