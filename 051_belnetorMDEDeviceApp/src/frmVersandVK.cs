/*
 * Matches entered shipping-unit numbers against a target list. Each Enter in txt1 parses a number
 * and adds every target unit whose own or parent number equals it to GeskennteVEKinderUndVater. It
 * then shows "found / total" in txt2 and clears the input. The caller reads the list and
 * IstSollBelegBearbeitet after OK or cancel.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Scanning of the shipping units (VE) of a sales target document; GeskennteVEKinderUndVater collects the recognised ones.
    /// </summary>
    public partial class frmVersandVK : Form
    {
        public System.Windows.Forms.Label lblBelNum;
        public System.Windows.Forms.Label lblBelMatchcode;
        public System.Windows.Forms.TextBox txt1;
        public System.Windows.Forms.TextBox txt2;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        public List<long> GeskennteVEKinderUndVater;
        public bool IstSollBelegBearbeitet;
        private readonly List<Structurs.VersandVKSollPaletten> _sollList;

        public frmVersandVK(DBManager dbManager, Beleg beleg, List<Structurs.VersandVKSollPaletten> sollList, List<long> geskennteList)
        {
            InitializeComponent();
            _sollList = sollList;
            // A passed list is the same object the caller holds, so matches accumulate into it
            // across showings. Null starts a fresh list.
            GeskennteVEKinderUndVater = geskennteList ?? new List<long>();
            txt1.KeyDown += delegate(object s, KeyEventArgs e)
            {
                long ve;
                // Other keys, and text that is not a whole number, are ignored and leave the input
                // in place.
                if (e.KeyCode != Keys.Enter || !long.TryParse(txt1.Text.Trim(), out ve)) return;
                foreach (Structurs.VersandVKSollPaletten p in _sollList)
                {
                    // Scanning a parent marks all its children. For example, entries (Ve 11,
                    // VeVater 10) and (Ve 12, VeVater 10) both match 10, so 11 and 12 are added
                    // and txt2 shows "2 / 2".
                    if (p.Ve != ve && p.VeVater != ve) continue;
                    if (!GeskennteVEKinderUndVater.Contains(p.Ve)) GeskennteVEKinderUndVater.Add(p.Ve);
                    IstSollBelegBearbeitet = true;
                }
                txt2.Text = GeskennteVEKinderUndVater.Count + " / " + _sollList.Count;
                txt1.Text = string.Empty;
            };
        }

        private void InitializeComponent()
        {
            this.lblBelNum = new System.Windows.Forms.Label();
            this.lblBelNum.Name = "lblBelNum";
            this.lblBelNum.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.lblBelNum);
            this.lblBelMatchcode = new System.Windows.Forms.Label();
            this.lblBelMatchcode.Name = "lblBelMatchcode";
            this.lblBelMatchcode.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.lblBelMatchcode);
            this.txt1 = new System.Windows.Forms.TextBox();
            this.txt1.Name = "txt1";
            this.txt1.SetBounds(4, 56, 230, 22);
            this.Controls.Add(this.txt1);
            this.txt2 = new System.Windows.Forms.TextBox();
            this.txt2.Name = "txt2";
            this.txt2.SetBounds(4, 82, 230, 22);
            this.Controls.Add(this.txt2);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(4, 108, 230, 22);
            this.btnOK.Text = "OK";
            this.Controls.Add(this.btnOK);
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.SetBounds(4, 134, 230, 22);
            this.btnAbbrechen.Text = "X";
            this.Controls.Add(this.btnAbbrechen);
            this.btnOK.Click += delegate { this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 164);
            this.Name = "frmVersandVK";
        }
    }
}
