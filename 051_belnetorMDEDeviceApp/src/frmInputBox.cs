/*
 * A small prompt with one info label and one text box. OK closes with DialogResult.OK and X closes
 * with Cancel. The form stores no result, so the caller reads txtEingabe itself.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// One line of input under an info text (e.g. a password).
    /// </summary>
    public partial class frmInputBox : Form
    {
        protected internal System.Windows.Forms.Label lblInfo;
        protected internal System.Windows.Forms.TextBox txtEingabe;
        protected internal System.Windows.Forms.Button btnOK;
        protected internal System.Windows.Forms.Button btnAbbrechen;

        public frmInputBox()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.lblInfo = new System.Windows.Forms.Label();
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.lblInfo);
            this.txtEingabe = new System.Windows.Forms.TextBox();
            this.txtEingabe.Name = "txtEingabe";
            this.txtEingabe.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.txtEingabe);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(4, 56, 230, 22);
            this.btnOK.Text = "OK";
            this.Controls.Add(this.btnOK);
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.SetBounds(4, 82, 230, 22);
            this.btnAbbrechen.Text = "X";
            this.Controls.Add(this.btnAbbrechen);
            this.btnOK.Click += delegate { this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 120);
            this.Name = "frmInputBox";
        }
    }
}
