/*
 * Dialog that shows a scanned code in an editable box. On OK it overwrites the caller's
 * StringBuilder with the edited text, so the caller reads the result from that same builder after
 * the dialog closes. Cancel leaves the builder untouched.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Creation of a new pallet from a scanned code.
    /// </summary>
    public partial class frmPalette : Form
    {
        public System.Windows.Forms.Label lblInfo;
        public System.Windows.Forms.TextBox txtEingabe;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        private readonly DBManager _dbManager;
        private readonly Mandant _mandant;
        private readonly Tools _tools;
        private readonly Session _session;
        private readonly StringBuilder _barcode;

        public frmPalette(DBManager dbManager, Mandant mandant, Tools tools, Session session, StringBuilder barcode)
        {
            InitializeComponent();
            _dbManager = dbManager;
            _mandant = mandant;
            _tools = tools;
            _session = session;
            _barcode = barcode;
            // A null barcode starts the box empty. OK then only sets DialogResult, because there
            // is no builder to write into.
            txtEingabe.Text = barcode == null ? string.Empty : barcode.ToString();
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
            this.btnOK.Click += delegate { if (_barcode != null) { _barcode.Length = 0; _barcode.Append(txtEingabe.Text); } this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 120);
            this.Name = "frmPalette";
        }
    }
}
