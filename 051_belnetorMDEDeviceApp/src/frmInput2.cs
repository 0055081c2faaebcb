/*
 * A general one-value input dialog. The caller fills up to five labels, and confirming copies the
 * text box into ReturnValue and closes with OK. Confirm runs from the OK image and, while
 * AutoEnter is true, from Enter in the text box. The cancel image closes with Cancel and leaves
 * ReturnValue as it was.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Input of one value under up to five info lines; ReturnValue holds the confirmed input.
    /// </summary>
    public partial class frmInput2 : Form
    {
        protected internal System.Windows.Forms.Panel panel2;
        protected internal System.Windows.Forms.Label label1;
        protected internal System.Windows.Forms.Label label2;
        protected internal System.Windows.Forms.Label label3;
        protected internal System.Windows.Forms.Label label4;
        protected internal System.Windows.Forms.Label label5;
        protected internal System.Windows.Forms.TextBox txtEingabe;
        protected internal System.Windows.Forms.PictureBox imgOK;
        protected internal System.Windows.Forms.PictureBox imgAbbrechen;
        /// <summary>
        /// Stays empty after a cancel unless the caller set it beforehand.
        /// </summary>
        public string ReturnValue = string.Empty;
        /// <summary>When set, Enter in the input field confirms the dialog.</summary>
        public bool AutoEnter = true;

        public frmInput2()
        {
            InitializeComponent();
            this.txtEingabe.KeyDown += delegate(object s, KeyEventArgs e)
            {
                // AutoEnter is read on every key press, so a caller may change it after
                // construction. When it is false, only the OK image confirms.
                if (AutoEnter && e.KeyCode == Keys.Enter) Confirm();
            };
        }

        private void InitializeComponent()
        {
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel2.Name = "panel2";
            this.panel2.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.panel2);
            this.label1 = new System.Windows.Forms.Label();
            this.label1.Name = "label1";
            this.label1.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.label1);
            this.label2 = new System.Windows.Forms.Label();
            this.label2.Name = "label2";
            this.label2.SetBounds(4, 56, 230, 22);
            this.Controls.Add(this.label2);
            this.label3 = new System.Windows.Forms.Label();
            this.label3.Name = "label3";
            this.label3.SetBounds(4, 82, 230, 22);
            this.Controls.Add(this.label3);
            this.label4 = new System.Windows.Forms.Label();
            this.label4.Name = "label4";
            this.label4.SetBounds(4, 108, 230, 22);
            this.Controls.Add(this.label4);
            this.label5 = new System.Windows.Forms.Label();
            this.label5.Name = "label5";
            this.label5.SetBounds(4, 134, 230, 22);
            this.Controls.Add(this.label5);
            this.txtEingabe = new System.Windows.Forms.TextBox();
            this.txtEingabe.Name = "txtEingabe";
            this.txtEingabe.SetBounds(4, 160, 230, 22);
            this.Controls.Add(this.txtEingabe);
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgOK.Name = "imgOK";
            this.imgOK.SetBounds(4, 186, 230, 22);
            this.imgOK.BackColor = System.Drawing.Color.LightGray;
            this.Controls.Add(this.imgOK);
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.SetBounds(4, 212, 230, 22);
            this.imgAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.Controls.Add(this.imgAbbrechen);
            this.imgOK.Click += delegate { Confirm(); };
            this.imgAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 242);
            this.Name = "frmInput2";
        }
    }
}

namespace belnetor.MDE.Device.App
{
    public partial class frmInput2
    {
        private void Confirm()
        {
            // The text is taken untrimmed.
            ReturnValue = txtEingabe.Text;
            this.DialogResult = DialogResult.OK;
        }
    }
}
