/*
 * A modal selection dialog that shows an article and its matchcode above a list view, with
 * picture-box OK and Cancel buttons. Construction, picture-button swapping, shared location and
 * sizing through Konfigurator, and hiding the last deactivated form on Win32NT follow the same
 * pattern as the other dialog forms. What this form adds is ItemCheck handling: when any row is
 * checked or unchecked, every other row with the same Text takes the same state. A stopRecursion
 * flag stops the handler from acting on the ItemCheck events that its own Checked assignments
 * raise.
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
    public class frmPalettenZuArtikelAuswahl : System.Windows.Forms.Form
    {
        #region designer
        /// <summary>
        /// Never assigned in InitializeComponent, so Dispose skips it and the controls are released
        /// through base.Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        public PictureBox imgOK;
        public PictureBox imgAbbrechen;
        public ListView lstView;
        public Label lblArtikel;
        private Label lblPosArtikel;
        public Label lblMatchcode;
        private Label label2;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Fixed pixel layout for a 240x300 client area at 96 DPI; the constructor scales it
        /// afterwards.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPalettenZuArtikelAuswahl));
            this.imgOK = new PictureBox();
            this.imgAbbrechen = new PictureBox();
            this.lstView = new ListView();
            this.lblArtikel = new Label();
            this.lblPosArtikel = new Label();
            this.lblMatchcode = new Label();
            this.label2 = new Label();
            this.SuspendLayout();
            // 
            // imgOK
            // 
            this.imgOK.BackColor = Color.White;
            this.imgOK.Location = new Point(2, 246);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new Point(122, 246);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new MouseEventHandler(this.imgOK_MouseDown);
            this.imgAbbrechen.MouseUp += new MouseEventHandler(this.imgOK_MouseUp);
            // 
            // lstView
            // 
            this.lstView.Location = new Point(3, 68);
            this.lstView.Name = "lstView";
            this.lstView.Size = new Size(234, 172);
            this.lstView.TabIndex = 8;
            this.lstView.View = View.Details;
            this.lstView.ItemCheck += new ItemCheckEventHandler(this.lstView_ItemCheck);
            // 
            // lblArtikel
            // 
            this.lblArtikel.BackColor = Color.FromArgb(224, 224, 224);
            this.lblArtikel.Font = new Font("Tahoma", 9F, FontStyle.Bold);
            this.lblArtikel.Location = new Point(75, 5);
            this.lblArtikel.Name = "lblArtikel";
            this.lblArtikel.Size = new Size(162, 16);
            // 
            // lblPosArtikel
            // 
            this.lblPosArtikel.BackColor = SystemColors.Info;
            this.lblPosArtikel.Location = new Point(3, 5);
            this.lblPosArtikel.Name = "lblPosArtikel";
            this.lblPosArtikel.Size = new Size(71, 16);
            this.lblPosArtikel.Text = "Artikel";
            // 
            // lblMatchcode
            // 
            this.lblMatchcode.BackColor = Color.FromArgb(224, 224, 224);
            this.lblMatchcode.Font = new Font("Tahoma", 9F, FontStyle.Bold);
            this.lblMatchcode.Location = new Point(75, 22);
            this.lblMatchcode.Name = "lblMatchcode";
            this.lblMatchcode.Size = new Size(162, 43);
            // 
            // label2
            // 
            this.label2.BackColor = SystemColors.Info;
            this.label2.Location = new Point(3, 22);
            this.label2.Name = "label2";
            this.label2.Size = new Size(71, 16);
            this.label2.Text = "Matchcode";
            // 
            // frmPalettenZuArtikelAuswahl
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.ClientSize = new Size(240, 300);
            this.Controls.Add(this.lblMatchcode);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblArtikel);
            this.Controls.Add(this.lblPosArtikel);
            this.Controls.Add(this.imgOK);
            this.Controls.Add(this.imgAbbrechen);
            this.Controls.Add(this.lstView);
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmPalettenZuArtikelAuswahl";
            this.Deactivate += new EventHandler(this.frmPalettenZuArtikelAuswahl_Deactivate);
            this.Activated += new EventHandler(this.frmPalettenZuArtikelAuswahl_Activated);
            this.Resize += new EventHandler(this.frmPalettenZuArtikelAuswahl_Resize);
            this.ResumeLayout(false);
        }
        #endregion designer

        /// <summary>
        /// InitializeComponent must run before initPictureButtons, because the image dictionaries
        /// use the controls as keys.
        /// </summary>
        public frmPalettenZuArtikelAuswahl()
        {
            InitializeComponent();
            initPictureButtons();
            // Places the form at the shared location before it is scaled; Activated applies the
            // location again each time the form gains focus.
            this.Location = Konfigurator.FormLocation;

            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            // The height is 24 above the shared size, e.g. 240x270 becomes 240x294.
            this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }
        #region pictures
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();
        private void initPictureButtons()
        {
            // Any working area wider than 300 pixels selects the VGA images; narrower screens get
            // QVGA.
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
                foreach (var a in _upImages)
                {
                    a.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }
        private void initQVGAPictureButtons()
        {
            _upImages.Add(imgOK, (Image)belnetor.MDE.Device.App.Properties.QVGAResources.ok);
            _downImages.Add(imgOK, (Image)belnetor.MDE.Device.App.Properties.QVGAResources.ok_f);
            _upImages.Add(imgAbbrechen, (Image)belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, (Image)belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen_f);
        }
        private void initVGAPictureButtons()
        {
            _upImages.Add(imgOK, (Image)belnetor.MDE.Device.App.Properties.VGAResources.ok);
            _downImages.Add(imgOK, (Image)belnetor.MDE.Device.App.Properties.VGAResources.ok_f);
            _upImages.Add(imgAbbrechen, (Image)belnetor.MDE.Device.App.Properties.VGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, (Image)belnetor.MDE.Device.App.Properties.VGAResources.abbrechen_f);
        }
        /// <summary>
        /// Looks up the sender in the dictionaries, so it only works for imgOK and imgAbbrechen;
        /// any other sender makes the indexer throw.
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
        #region forms triggers
        private void imgOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Swaps the image through sender rather than imgOK, which is why the designer can also
        /// wire this handler to imgAbbrechen.
        /// </summary>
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
            // Sets Cancel before closing so the caller of ShowDialog can tell the two buttons
            // apart.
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
        private void frmPalettenZuArtikelAuswahl_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            // comp.memory.pocket-pc: "Form.Visible vs Form.Show()"
            // Form.Visible = false not only hides the form but also prevents 
            // it from taking input focus. This can lead to a situation where
            // window that previously had focus still appears to be active.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // Hides the form that was deactivated last, unless it has the same Name as this
                // one.
                if ((Konfigurator.FormParent != null) && (Konfigurator.FormParent.Name != this.Name))
                {
                    Konfigurator.FormParent.Visible = false;
                }
            }
        }
        /// <summary>
        /// Saves the position so the next activated form opens at the same place.
        /// </summary>
        private void frmPalettenZuArtikelAuswahl_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        /// <summary>
        /// On Win32NT any resize is undone by resetting to the shared FormSize.
        /// </summary>
        private void frmPalettenZuArtikelAuswahl_Resize(object sender, EventArgs e)
        {
            // Only non Windows CE hardware can be resized.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;

            this.Size = Konfigurator.FormSize;
        }
        #endregion forms triggers
        /// <summary>
        /// True only while lstView_ItemCheck is changing other rows; it makes the nested ItemCheck
        /// events return at once.
        /// </summary>
        private bool stopRecursion = false;
        /// <summary>
        /// Keeps rows with equal Text checked together; for rows "A","B","A", checking row 0 also
        /// checks row 2 and leaves row 1 alone.
        /// </summary>
        private void lstView_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (stopRecursion)
            {
                return;
            }
            // The clicked row still shows its old state here, so the target state is read from
            // e.NewValue and not from item.Checked.
            ListViewItem item = lstView.Items[e.Index];
            stopRecursion = true;
            for (int i = 0; i < lstView.Items.Count; i++)
            {
                // Skips the clicked row itself; the list view applies its new state after the
                // handler returns.
                if (e.Index != i && lstView.Items[i].Text == item.Text)
                {
                    if (e.NewValue == CheckState.Checked)
                    {
                        // Only rows whose state differs are assigned, which avoids raising events
                        // for rows that already match.
                        if (!lstView.Items[i].Checked)
                        {
                            lstView.Items[i].Checked = true;
                        }
                    }
                    else
                    {
                        if (lstView.Items[i].Checked)
                        {
                            lstView.Items[i].Checked = false;
                        }
                    }
                }
            }
            // Cleared after the loop so the next user click is handled again.
            stopRecursion = false;
        }
    }
}
