using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Entry of the serial numbers of a position from the stock of the bin.
    /// </summary>
    public partial class frmBelPosSeriennrMitLagerBestand : Form
    {
        public System.Windows.Forms.Label lblInfo;
        public System.Windows.Forms.TextBox txtSeriennummer;
        public System.Windows.Forms.ListBox listBox;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        private readonly Beleg _beleg;
        private readonly BelegPosition _position;
        private readonly DBManager _dbManager;

        public frmBelPosSeriennrMitLagerBestand(Beleg beleg, BelegPosition position, DBManager dbManager)
        {
            InitializeComponent();
            _beleg = beleg;
            _position = position;
            _dbManager = dbManager;
        }

        private void InitializeComponent()
        {
            this.lblInfo = new System.Windows.Forms.Label();
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.lblInfo);
            this.txtSeriennummer = new System.Windows.Forms.TextBox();
            this.txtSeriennummer.Name = "txtSeriennummer";
            this.txtSeriennummer.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.txtSeriennummer);
            this.listBox = new System.Windows.Forms.ListBox();
            this.listBox.Name = "listBox";
            this.listBox.SetBounds(4, 56, 230, 100);
            this.Controls.Add(this.listBox);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(4, 160, 230, 22);
            this.btnOK.Text = "OK";
            this.Controls.Add(this.btnOK);
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.SetBounds(4, 186, 230, 22);
            this.btnAbbrechen.Text = "X";
            this.Controls.Add(this.btnAbbrechen);
            this.btnOK.Click += delegate { this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 216);
            this.Name = "frmBelPosSeriennrMitLagerBestand";
        }
    }
}
