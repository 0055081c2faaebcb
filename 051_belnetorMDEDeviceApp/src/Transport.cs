/*
 * Shows a small modal form. OK copies the first text box into Transporteinheit and parses the
 * second into ZielLagerplatzID, and the caller reads both after OpenTransportDialog returns OK.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Choice of the transport unit and the target bin of a transfer.
    /// </summary>
    public partial class Transport : Form
    {
        public System.Windows.Forms.TextBox txtTransporteinheit;
        public System.Windows.Forms.TextBox txtZiellagerplatz;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        public string Transporteinheit = string.Empty;
        /// <summary>
        /// Is 0 after OK when the bin text is empty or not an integer, because int.TryParse writes
        /// 0 on failure.
        /// </summary>
        public int ZielLagerplatzID;
        private readonly short _mandantID;
        private readonly DBManager _dbManager;

        public Transport(short mandantID, DBManager dbManager)
        {
            InitializeComponent();
            _mandantID = mandantID;
            _dbManager = dbManager;
        }

        private void InitializeComponent()
        {
            this.txtTransporteinheit = new System.Windows.Forms.TextBox();
            this.txtTransporteinheit.Name = "txtTransporteinheit";
            this.txtTransporteinheit.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.txtTransporteinheit);
            this.txtZiellagerplatz = new System.Windows.Forms.TextBox();
            this.txtZiellagerplatz.Name = "txtZiellagerplatz";
            this.txtZiellagerplatz.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.txtZiellagerplatz);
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
            this.btnOK.Click += delegate { Transporteinheit = txtTransporteinheit.Text; int.TryParse(txtZiellagerplatz.Text, out ZielLagerplatzID); this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 120);
            this.Name = "Transport";
        }
    }
}

namespace belnetor.MDE.Device.App
{
    public partial class Transport
    {
        public DialogResult OpenTransportDialog(Point location)
        {
            // The manual start position is what makes the given location take effect; the dialog
            // closes once a button sets DialogResult.
            this.StartPosition = FormStartPosition.Manual;
            this.Location = location;
            return this.ShowDialog();
        }
    }
}
