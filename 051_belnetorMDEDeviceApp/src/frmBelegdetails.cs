/*
 * A modal dialog with two text fields, a list view and two picture-box buttons that close it with
 * OK or Cancel. The constructor builds the controls, loads captions from the string table and
 * picks the VGA or QVGA button images by screen width. It then scales the form and sizes it from
 * the size shared in Konfigurator. Pressing a button swaps its image through two dictionaries
 * keyed by the control. Activated and Deactivate pass the form location through Konfigurator, and
 * on Win32NT they hide the form that was last deactivated.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using belnetor.MDE.Interface;
using belnetor.Waage.Core;
using belnetor.MDE.Device.App.Properties;

namespace belnetor.MDE.Device.App
{
    public class frmBelegdetails : System.Windows.Forms.Form
    {
        #region designer
        /// <summary>
        /// Holds inputPanel1, which is created with this container, so Dispose releases it together
        /// with the form.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        public TextBox txt2;
        public Label lbl2;
        public TextBox txt1;
        public Label lbl1;
        public Label lblBelMatchcode;
        public Label lblBelNum;
        public ListView lstView;
        private InputPanel inputPanel1;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a 240x294 client area at 96 DPI; FormScaler adjusts these fixed pixel positions
        /// later in the constructor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmBelegdetails));
            this.lstView = new ListView();
            this.lblBelNum = new Label();
            this.lblBelMatchcode = new Label();
            this.txt2 = new TextBox();
            this.lbl2 = new Label();
            this.txt1 = new TextBox();
            this.lbl1 = new Label();
            this.inputPanel1 = new InputPanel(this.components);
            this.imgOK = new PictureBox();
            this.imgAbbrechen = new PictureBox();
            this.SuspendLayout();
            // 
            // lstView
            // 
            this.lstView.Location = new Point(3, 68);
            this.lstView.Name = "lstView";
            this.lstView.Size = new Size(230, 173);
            this.lstView.TabIndex = 31;
            this.lstView.View = View.Details;
            // 
            // lblBelNum
            // 
            this.lblBelNum.BackColor = SystemColors.Info;
            this.lblBelNum.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold);
            this.lblBelNum.Location = new Point(3, 3);
            this.lblBelNum.Name = "lblBelNum";
            this.lblBelNum.Size = new Size(108, 16);
            // 
            // lblBelMatchcode
            // 
            this.lblBelMatchcode.BackColor = SystemColors.Info;
            this.lblBelMatchcode.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold);
            this.lblBelMatchcode.Location = new Point(115, 3);
            this.lblBelMatchcode.Name = "lblBelMatchcode";
            this.lblBelMatchcode.Size = new Size(118, 16);
            // 
            // txt2
            // 
            this.txt2.AcceptsReturn = true;
            this.txt2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
            this.txt2.Location = new Point(93, 44);
            this.txt2.Name = "txt2";
            this.txt2.Size = new Size(140, 19);
            this.txt2.TabIndex = 2;
            // 
            // lbl2
            // 
            this.lbl2.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold);
            this.lbl2.Location = new Point(3, 44);
            this.lbl2.Name = "lbl2";
            this.lbl2.Size = new Size(84, 16);
            this.lbl2.Text = "2";
            // 
            // txt1
            // 
            this.txt1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
            this.txt1.Location = new Point(93, 24);
            this.txt1.Name = "txt1";
            this.txt1.Size = new Size(140, 19);
            this.txt1.TabIndex = 1;
            this.txt1.KeyPress += new KeyPressEventHandler(this.KeyPress_abfangen);
            // 
            // lbl1
            // 
            this.lbl1.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold);
            this.lbl1.Location = new Point(3, 24);
            this.lbl1.Name = "lbl1";
            this.lbl1.Size = new Size(84, 16);
            this.lbl1.Text = "1";
            // 
            // imgOK
            // 
            this.imgOK.BackColor = Color.White;
            this.imgOK.Location = new Point(3, 247);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new Point(119, 247);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // frmBelegdetails
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.ClientSize = new Size(240, 294);
            this.Controls.Add(this.imgOK);
            this.Controls.Add(this.imgAbbrechen);
            this.Controls.Add(this.lblBelNum);
            this.Controls.Add(this.lstView);
            this.Controls.Add(this.lblBelMatchcode);
            this.Controls.Add(this.txt2);
            this.Controls.Add(this.lbl2);
            this.Controls.Add(this.lbl1);
            this.Controls.Add(this.txt1);
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmBelegdetails";
            this.Text = "frmBelegdetails";
            this.Deactivate += new EventHandler(this.frmBelegdetails_Deactivate);
            this.Activated += new EventHandler(this.frmBelegdetails_Activated);
            this.Resize += new EventHandler(this.frmBelegdetails_Resize);
            this.ResumeLayout(false);
        }
        #endregion designer

        /// <summary>
        /// The order matters: the controls must exist before initPictureButtons uses them as
        /// dictionary keys, and scaling runs after the images are set.
        /// </summary>
        public frmBelegdetails()
        {
            InitializeComponent();
            CaptionsInit();
            initPictureButtons();
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            // Adds 24 to the shared height, e.g. a FormSize of 240x270 gives a form of 240x294.
            this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }

        #region captions
        private void CaptionsInit()
        {
            // Captions come from the string table under numeric keys, replacing the designer
            // placeholders "1" and "2".
            this.Text = Strings.String("*", 239).String;
            this.lbl1.Text = Strings.String("*", 236).String;
            this.lbl2.Text = Strings.String("*", 237).String;
        }
        #endregion
        #region pictures
        /// <summary>
        /// Each button has exactly one entry in each dictionary; calling initPictureButtons a
        /// second time would make Add throw on the duplicate key.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();
        private void initPictureButtons()
        {
            // Any working area wider than 300 pixels gets the VGA set, e.g. 480 selects VGA and
            // 240 selects QVGA.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }

            // All up images
            foreach (var a in _upImages)
            {
                a.Key.Image = a.Value;
            }

            // Pocket PC 2003 (emulated on desktop) seem to have display 
            // problems with non stretching images, need to stretch it ourself.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // Looping over _upImages reaches every button, because both dictionaries hold the
                // same keys.
                foreach (var a in _upImages)
                {
                    a.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }
        private void initQVGAPictureButtons()
        {
            _upImages.Add(imgOK, (Image)Properties.QVGAResources.ok);
            _downImages.Add(imgOK, (Image)Properties.QVGAResources.ok_f);
            _upImages.Add(imgAbbrechen, (Image)Properties.QVGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, (Image)Properties.QVGAResources.abbrechen_f);
        }
        private void initVGAPictureButtons()
        {
            _upImages.Add(imgOK, (Image)Properties.VGAResources.ok);
            _downImages.Add(imgOK, (Image)Properties.VGAResources.ok_f);
            _upImages.Add(imgAbbrechen, (Image)Properties.VGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, (Image)Properties.VGAResources.abbrechen_f);
        }
        /// <summary>
        /// Expects a registered PictureBox as sender; any other sender makes the indexer throw
        /// instead of returning null.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            Image img = null;
            if (down)
            {
                img = _downImages[sender as PictureBox];
            }
            else
            {
                img = _upImages[sender as PictureBox];
            }

            if (img != null)
            {
                (sender as PictureBox).Image = img;
            }
        }
        #endregion pictures
        #region forms trigger

        /// <summary>
        /// Enter in txt1 moves focus on to txt2; all other keys return at once, and e.Handled is
        /// left unset.
        /// </summary>
        private void KeyPress_abfangen(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != (char)Keys.Enter)
            {
                return;
            }
            if (sender == txt1)
            {
                txt2.Focus();
            }
        }

        /// <summary>
        /// Stores this form's position so the next form to activate opens at the same place.
        /// </summary>
        private void frmBelegdetails_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void frmBelegdetails_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            // comp.memory.pocket-pc: "Form.Visible vs Form.Show()"
            // Form.Visible = false not only hides the form but also prevents 
            // it from taking input focus. This can lead to a situation where
            // window that previously had focus still appears to be active.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // Hides the previously deactivated form, but skips it when it has the same Name as
                // this one, so a form never hides itself.
                if ((Konfigurator.FormParent != null) && (Konfigurator.FormParent.Name != this.Name))
                {
                    Konfigurator.FormParent.Visible = false;
                }
            }
        }

        /// <summary>
        /// Forces the window back to the shared FormSize, so on Win32NT a user cannot resize it by
        /// dragging.
        /// </summary>
        private void frmBelegdetails_Resize(object sender, EventArgs e)
        {
            // Only non Windows CE hardware can be resized.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;

            this.Size = Konfigurator.FormSize;
        }

        /// <summary>
        /// Sets DialogResult before Close so the caller of ShowDialog receives OK.
        /// </summary>
        private void imgOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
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

        /// <summary>
        /// Mirrors imgOK_Click and returns Cancel.
        /// </summary>
        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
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
        #endregion Forms trigger
    }
}
