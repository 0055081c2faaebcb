/*
 * Dialog with two text boxes for the begin and end meter readings. It does no parsing or checking,
 * so the caller reads both boxes after OK and has to validate them itself.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Entry of the meter readings at begin and end.
    /// </summary>
    public partial class frmZaehlerstand : Form
    {
        public System.Windows.Forms.TextBox txtZaehlerstandBeginn;
        public System.Windows.Forms.TextBox txtZaehlerstandEnde;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;

        public frmZaehlerstand()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.txtZaehlerstandBeginn = new System.Windows.Forms.TextBox();
            this.txtZaehlerstandBeginn.Name = "txtZaehlerstandBeginn";
            this.txtZaehlerstandBeginn.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.txtZaehlerstandBeginn);
            this.txtZaehlerstandEnde = new System.Windows.Forms.TextBox();
            this.txtZaehlerstandEnde.Name = "txtZaehlerstandEnde";
            this.txtZaehlerstandEnde.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.txtZaehlerstandEnde);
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
            this.Name = "frmZaehlerstand";
        }
    }
}
