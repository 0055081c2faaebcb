/*
 * A fixed dialog of five info labels and text boxes for batch, expiry date and quantity, stacked
 * 26 pixels apart. The controls are public, so the caller fills and reads them directly. OK only
 * closes the dialog with DialogResult.OK, and no input is parsed or checked here.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Entry of batch, best-before date and quantity of a booking.
    /// </summary>
    public partial class frmBuchen : Form
    {
        public System.Windows.Forms.Label label1;
        public System.Windows.Forms.Label label2;
        public System.Windows.Forms.Label label3;
        public System.Windows.Forms.Label label4;
        public System.Windows.Forms.Label label5;
        public System.Windows.Forms.Label lblCharge;
        public System.Windows.Forms.TextBox txtCharge;
        public System.Windows.Forms.Label lblVerfallsdatum;
        public System.Windows.Forms.TextBox txtVerfallsdatum;
        public System.Windows.Forms.TextBox txtMenge;
        public System.Windows.Forms.Button btnOK;

        public frmBuchen()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.label1.Name = "label1";
            this.label1.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.label1);
            this.label2 = new System.Windows.Forms.Label();
            this.label2.Name = "label2";
            this.label2.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.label2);
            this.label3 = new System.Windows.Forms.Label();
            this.label3.Name = "label3";
            this.label3.SetBounds(4, 56, 230, 22);
            this.Controls.Add(this.label3);
            this.label4 = new System.Windows.Forms.Label();
            this.label4.Name = "label4";
            this.label4.SetBounds(4, 82, 230, 22);
            this.Controls.Add(this.label4);
            this.label5 = new System.Windows.Forms.Label();
            this.label5.Name = "label5";
            this.label5.SetBounds(4, 108, 230, 22);
            this.Controls.Add(this.label5);
            this.lblCharge = new System.Windows.Forms.Label();
            this.lblCharge.Name = "lblCharge";
            this.lblCharge.SetBounds(4, 134, 230, 22);
            this.Controls.Add(this.lblCharge);
            this.txtCharge = new System.Windows.Forms.TextBox();
            this.txtCharge.Name = "txtCharge";
            this.txtCharge.SetBounds(4, 160, 230, 22);
            this.Controls.Add(this.txtCharge);
            this.lblVerfallsdatum = new System.Windows.Forms.Label();
            this.lblVerfallsdatum.Name = "lblVerfallsdatum";
            this.lblVerfallsdatum.SetBounds(4, 186, 230, 22);
            this.Controls.Add(this.lblVerfallsdatum);
            this.txtVerfallsdatum = new System.Windows.Forms.TextBox();
            this.txtVerfallsdatum.Name = "txtVerfallsdatum";
            this.txtVerfallsdatum.SetBounds(4, 212, 230, 22);
            this.Controls.Add(this.txtVerfallsdatum);
            this.txtMenge = new System.Windows.Forms.TextBox();
            this.txtMenge.Name = "txtMenge";
            this.txtMenge.SetBounds(4, 238, 230, 22);
            this.Controls.Add(this.txtMenge);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(4, 264, 230, 22);
            this.btnOK.Text = "OK";
            this.Controls.Add(this.btnOK);
            this.btnOK.Click += delegate { this.DialogResult = DialogResult.OK; };
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Name = "frmBuchen";
        }
    }
}
