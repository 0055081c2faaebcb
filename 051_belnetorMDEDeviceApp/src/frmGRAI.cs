/*
 * Collects scanned GRAI codes for a position. The constructor lists any codes passed in and sums
 * their quantities into MengeGesamt. After that, each Enter with non-blank text appends a new
 * colli of quantity 1 to GraiList and to the list box. The caller reads GraiList and MengeGesamt
 * after the dialog closes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Scanning of the GRAI codes of the packages of a position; MengeGesamt is the sum of their quantities.
    /// </summary>
    public partial class frmGRAI : Form
    {
        public System.Windows.Forms.Label lblInfo;
        public System.Windows.Forms.TextBox txtEingabe;
        public System.Windows.Forms.ListBox listBox;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        public List<Structurs.Colli> GraiList;
        public decimal MengeGesamt;
        public decimal RestSollmenge;
        private readonly Tools _tools;
        private readonly System.Text.StringBuilder _barCode;

        public frmGRAI(Tools tools, System.Text.StringBuilder barCode, List<Structurs.Colli> graiList, decimal restMenge)
        {
            InitializeComponent();
            _tools = tools;
            _barCode = barCode;
            // A passed list is used as is, not copied, so new scans land in the caller's own list
            // even when the dialog is cancelled.
            GraiList = graiList ?? new List<Structurs.Colli>();
            RestSollmenge = restMenge;
            // MengeGesamt starts at 0 and first sums the existing entries. For example, quantities
            // 2 and 3 give 5 before any scan.
            foreach (Structurs.Colli c in GraiList) { listBox.Items.Add(c.GRAI); MengeGesamt += c.Menge; }
            txtEingabe.KeyDown += delegate(object s, KeyEventArgs e)
            {
                // Any non-blank entry is added, whether or not the same code is already listed.
                if (e.KeyCode != Keys.Enter || txtEingabe.Text.Trim().Length == 0) return;
                Structurs.Colli c = new Structurs.Colli();
                c.GRAI = txtEingabe.Text.Trim();
                c.Menge = 1;
                GraiList.Add(c);
                MengeGesamt += c.Menge;
                listBox.Items.Add(c.GRAI);
                txtEingabe.Text = string.Empty;
            };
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
            this.Name = "frmGRAI";
        }
    }
}
