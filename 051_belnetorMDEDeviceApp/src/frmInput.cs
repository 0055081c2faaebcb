/*
 * Shows a modal text-entry dialog and exposes the typed text in ReturnValue once it closes. The OK
 * paths (picture button, menu item, Enter in the text box) all go through btnOKClick, which copies
 * txtEingabe.Text into ReturnValue and sets DialogResult to OK. Each cancel path sets ReturnValue
 * to an empty string and sets DialogResult to Cancel. The two picture buttons act as push buttons
 * by swapping between released and pressed images, held in two dictionaries keyed by the
 * PictureBox. Window position and the previously active form are shared with other forms through
 * Konfigurator: they are saved on Deactivate and restored on Activated.
 */
namespace belnetor.MDE.Device.App
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Text;
    using System.Windows.Forms;

    public class frmInput : Form
    {
        private IContainer components;
        private MainMenu menu;
        private MenuItem menu_OK;
        private MenuItem menu_Abbrechen;
        private Panel panel2;
        private PictureBox btnFokus;
        private Panel panel3;
        public RadioButton rbt4;
        public RadioButton rbt1;
        public Label lblInfo2;
        public RadioButton rbt3;
        public RadioButton rbt2;
        public Label lblInfo;
        public TextBox txtEingabe;
        public ComboBox cbo0;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;
        /// <summary>
        /// Holds the text-box contents after an OK path and an empty string after a cancel path; it
        /// stays null until one of them runs.
        /// </summary>
        public string ReturnValue;
        /// <summary>
        /// Collects each key character typed into txtEingabe except Enter, including control
        /// characters such as backspace. This form never clears it, so it can differ from
        /// txtEingabe.Text.
        /// </summary>
        public StringBuilder ReturnValueStringBuilder = new StringBuilder();
        /// <summary>
        /// Both dictionaries get the same two PictureBox keys, and clickImage relies on that when
        /// it looks up the sender.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        public frmInput()
        {
            this.InitializeComponent();
            // Runs after InitializeComponent because it moves panel2, which must already exist.
            this.InitializeComponent2();
            this.CaptionsInit();
            // Needs imgOK and imgAbbrechen to be created already, since they become dictionary
            // keys; a second call would throw on the duplicate keys.
            this.initPictureButtons();
            this.btnFokus = null;
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            // Applied after scaling, so the shared configured size and window state win over
            // whatever size the scaling produced.
            base.Size = Konfigurator.FormSize;
            base.WindowState = Konfigurator.WindowState;
        }

        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            this.PrepareReturnValue(false);
            base.DialogResult = DialogResult.Cancel;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            this.btnOKClick(this.btnFokus, null);
        }

        /// <summary>
        /// The sender is ignored. The result comes from the text box, and setting DialogResult ends
        /// a ShowDialog call.
        /// </summary>
        private void btnOKClick(object sender, EventArgs e)
        {
            this.PrepareReturnValue(true);
            base.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Records the button as the remembered one and then moves focus to the form itself.
        /// </summary>
        private void ButtonFocusMerken(PictureBox sender)
        {
            this.btnFokus = sender;
            base.Focus();
        }

        private void CaptionsInit()
        {
            // Replaces the designer caption of the cancel menu item with a looked-up string; the
            // OK item keeps its fixed text.
            this.menu_Abbrechen.Text = Strings.String("*", 105).String;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void frmInput_Activated(object sender, EventArgs e)
        {
            // Restores the position shared through Konfigurator, so successive forms open at the
            // same place.
            base.Location = Konfigurator.FormLocation;
            base.Visible = true;
            // On desktop Windows only, hides the form that was active before, unless it has this
            // form's Name.
            if ((Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT) && (Konfigurator.FormParent != null) && (Konfigurator.FormParent.Name != base.Name))
            {
                Konfigurator.FormParent.Visible = false;
            }
        }

        private void frmInput_Deactivate(object sender, EventArgs e)
        {
            // Saves the position for the next form to restore. On desktop Windows it also records
            // this form as the one the next activated form will hide.
            Konfigurator.FormLocation = base.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void frmInput_KeyPress(object sender, KeyPressEventArgs e)
        {
            if ((e.KeyChar == '\r') && (this.btnFokus == this.imgAbbrechen))
            {
                this.btnOKClick(this.btnFokus, null);
            }
        }

        private void frmInput_Load(object sender, EventArgs e)
        {
            // Puts the cursor in the text box so typing starts there.
            this.txtEingabe.Focus();
        }

        private void frmInput_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // On desktop Windows any resize is undone by snapping back to the configured size.
                base.Size = Konfigurator.FormSize;
            }
        }

        /// <summary>
        /// Builds the control tree. cbo0, the four radio buttons and lblInfo2 start hidden; they
        /// are public, like the labels and the text box, so they can be set up from outside. The
        /// picture buttons get their images later, in initPictureButtons.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmInput));
            this.menu = new MainMenu();
            this.menu_OK = new MenuItem();
            this.menu_Abbrechen = new MenuItem();
            this.panel2 = new Panel();
            this.cbo0 = new ComboBox();
            this.panel3 = new Panel();
            this.rbt4 = new RadioButton();
            this.rbt1 = new RadioButton();
            this.lblInfo2 = new Label();
            this.rbt3 = new RadioButton();
            this.rbt2 = new RadioButton();
            this.lblInfo = new Label();
            this.txtEingabe = new TextBox();
            this.imgOK = new PictureBox();
            this.imgAbbrechen = new PictureBox();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            base.SuspendLayout();
            this.menu.MenuItems.Add(this.menu_OK);
            this.menu.MenuItems.Add(this.menu_Abbrechen);
            this.menu_OK.Text = "OK";
            this.menu_OK.Click += new EventHandler(this.menu_OK_Click);
            this.menu_Abbrechen.Text = "Abbrechen";
            this.menu_Abbrechen.Click += new EventHandler(this.menu_Abbrechen_Click);
            this.panel2.BackColor = Color.White;
            this.panel2.Controls.Add(this.imgOK);
            this.panel2.Controls.Add(this.imgAbbrechen);
            this.panel2.Controls.Add(this.cbo0);
            this.panel2.Controls.Add(this.panel3);
            this.panel2.Controls.Add(this.txtEingabe);
            this.panel2.Location = new Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new Size(0xee, 260);
            this.cbo0.Items.Add("");
            this.cbo0.Items.Add("ja");
            this.cbo0.Items.Add("nein");
            this.cbo0.Location = new Point(60, 0x7f);
            this.cbo0.Name = "cbo0";
            this.cbo0.Size = new Size(120, 0x16);
            this.cbo0.TabIndex = 40;
            this.cbo0.Visible = false;
            this.panel3.BackColor = Color.White;
            this.panel3.Controls.Add(this.rbt4);
            this.panel3.Controls.Add(this.rbt1);
            this.panel3.Controls.Add(this.lblInfo2);
            this.panel3.Controls.Add(this.rbt3);
            this.panel3.Controls.Add(this.rbt2);
            this.panel3.Controls.Add(this.lblInfo);
            this.panel3.Location = new Point(13, 3);
            this.panel3.Name = "panel3";
            this.panel3.Size = new Size(220, 0x7b);
            this.rbt4.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
            this.rbt4.Location = new Point(4, 0x54);
            this.rbt4.Name = "rbt4";
            this.rbt4.Size = new Size(0xcc, 15);
            this.rbt4.TabIndex = 0;
            this.rbt4.Text = "Text";
            this.rbt4.Visible = false;
            this.rbt1.Checked = true;
            this.rbt1.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
            this.rbt1.Location = new Point(4, 0x18);
            this.rbt1.Name = "rbt1";
            this.rbt1.Size = new Size(0xcc, 15);
            this.rbt1.TabIndex = 1;
            this.rbt1.Text = "Text";
            this.rbt1.Visible = false;
            this.lblInfo2.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Bold);
            this.lblInfo2.ForeColor = Color.Blue;
            this.lblInfo2.Location = new Point(4, 4);
            this.lblInfo2.Name = "lblInfo2";
            this.lblInfo2.Size = new Size(0xcc, 14);
            this.lblInfo2.Visible = false;
            this.rbt3.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
            this.rbt3.Location = new Point(4, 0x40);
            this.rbt3.Name = "rbt3";
            this.rbt3.Size = new Size(0xcc, 15);
            this.rbt3.TabIndex = 3;
            this.rbt3.Text = "Text";
            this.rbt3.Visible = false;
            this.rbt2.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular);
            this.rbt2.Location = new Point(4, 0x2c);
            this.rbt2.Name = "rbt2";
            this.rbt2.Size = new Size(0xcc, 15);
            this.rbt2.TabIndex = 4;
            this.rbt2.Text = "Text";
            this.rbt2.Visible = false;
            this.lblInfo.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Bold);
            this.lblInfo.Location = new Point(4, 0x67);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new Size(0xcc, 14);
            this.txtEingabe.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Regular);
            this.txtEingabe.Location = new Point(5, 0x7f);
            this.txtEingabe.Name = "txtEingabe";
            this.txtEingabe.Size = new Size(230, 0x15);
            this.txtEingabe.TabIndex = 1;
            this.txtEingabe.KeyPress += new KeyPressEventHandler(this.txtEingabe_KeyPress);
            this.imgOK.BackColor = Color.White;
            this.imgOK.Location = new Point(5, 0xa4);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new Size(230, 0x23);
            this.imgOK.Tag = "";
            this.imgOK.Click += new EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new MouseEventHandler(this.imgOK_MouseUp);
            this.imgAbbrechen.Location = new Point(5, 0xd4);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new Size(230, 0x23);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new MouseEventHandler(this.imgAbbrechen_MouseUp);
            base.AutoScaleDimensions = new SizeF(96f, 96f);
            base.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            base.ClientSize = new Size(0xee, 270);
            base.Controls.Add(this.panel2);
            base.Icon = (Icon)resources.GetObject("$this.Icon");
            base.Menu = this.menu;
            base.MinimizeBox = false;
            base.Name = "frmInput";
            this.Text = "belnetor-MDE";
            base.Deactivate += new EventHandler(this.frmInput_Deactivate);
            base.Load += new EventHandler(this.frmInput_Load);
            base.Activated += new EventHandler(this.frmInput_Activated);
            base.KeyPress += new KeyPressEventHandler(this.frmInput_KeyPress);
            base.Resize += new EventHandler(this.frmInput_Resize);
            this.panel2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            base.ResumeLayout(false);
        }

        private void initPictureButtons()
        {
            // Picks the image set by working-area width. For example, a 480-pixel-wide area uses
            // the VGA images, and a 240-pixel-wide one uses the QVGA images.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                this.initVGAPictureButtons();
            }
            else
            {
                this.initQVGAPictureButtons();
            }
            // Each button starts out showing its released image.
            foreach (KeyValuePair<PictureBox, Image> pair in this._upImages)
            {
                pair.Key.Image = pair.Value;
            }
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // On desktop Windows the images are stretched to fill the scaled picture boxes.
                foreach (KeyValuePair<PictureBox, Image> pair2 in this._upImages)
                {
                    pair2.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        private void initQVGAPictureButtons()
        {
            this._upImages.Add(this.imgOK, Properties.QVGAResources.ok2);
            this._downImages.Add(this.imgOK, Properties.QVGAResources.ok2_f);
            this._upImages.Add(this.imgAbbrechen, Properties.QVGAResources.abbrechen2);
            this._downImages.Add(this.imgAbbrechen, Properties.QVGAResources.abbrechen2_f);
        }

        private void initVGAPictureButtons()
        {
            this._upImages.Add(this.imgOK, Properties.VGAResources.ok2);
            this._downImages.Add(this.imgOK, Properties.VGAResources.ok2_f);
            this._upImages.Add(this.imgAbbrechen, Properties.VGAResources.abbrechen2);
            this._downImages.Add(this.imgAbbrechen, Properties.VGAResources.abbrechen2_f);
        }

        private void InitializeComponent2()
        {
            // On Windows CE the content panel is shifted down by 25 pixels; elsewhere it stays at
            // the top.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                this.panel2.Location = new Point(0, 0x19);
            }
            else
            {
                this.panel2.Location = new Point(0, 0);
            }
        }

        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            this.PrepareReturnValue(false);
            base.DialogResult = DialogResult.Cancel;
        }

        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        private void imgOK_Click(object sender, EventArgs e)
        {
            this.btnOKClick(this.btnFokus, null);
        }

        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }

        private void menu_Abbrechen_Click(object sender, EventArgs e)
        {
            this.PrepareReturnValue(false);
            base.DialogResult = DialogResult.Cancel;
        }

        private void menu_OK_Click(object sender, EventArgs e)
        {
            this.btnOKClick(this.btnFokus, null);
            base.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Cancel empties ReturnValue instead of leaving earlier text in it.
        /// </summary>
        private void PrepareReturnValue(bool bOk)
        {
            if (bOk)
            {
                this.ReturnValue = this.txtEingabe.Text;
            }
            else
            {
                this.ReturnValue = "";
            }
        }

        private void txtEingabe_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter always stores the text. If the box is empty, ReturnValue becomes empty but the
            // dialog stays open; if it holds text, imgOK is remembered and the dialog closes with
            // OK.
            if (e.KeyChar == '\r')
            {
                this.PrepareReturnValue(true);
                if (this.txtEingabe.Text != string.Empty)
                {
                    this.ButtonFocusMerken(this.imgOK);
                    this.btnOKClick(this.imgOK, null);
                }
            }
            else
            {
                this.ReturnValueStringBuilder.Append(e.KeyChar);
            }
        }

        /// <summary>
        /// Swaps a button image on press or release. The dictionary lookup throws
        /// KeyNotFoundException for a PictureBox that initPictureButtons did not register, and a
        /// null image leaves the current one in place.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            Image image = null;
            if (down)
            {
                image = this._downImages[((PictureBox)(sender))];
            }
            else
            {
                image = this._upImages[((PictureBox)(sender))];
            }
            if (image != null)
            {
                ((PictureBox)(sender)).Image = image;
            }
        }
    }
}
