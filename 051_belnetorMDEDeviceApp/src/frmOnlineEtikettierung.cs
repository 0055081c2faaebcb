/*
 * A dialog whose controls are public, so the caller fills them and reads them back. OK and X only
 * set DialogResult to OK or Cancel, which closes the form when it is shown with ShowDialog.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Settings of an online labelling: load carrier, quantity per pallet, number of labels.
    /// </summary>
    public partial class frmOnlineEtikettierung : Form
    {
        public System.Windows.Forms.ComboBox cboLadungstraeger;
        public System.Windows.Forms.TextBox txtSollmengeHandelseinheitJePalette;
        public System.Windows.Forms.Label lblEinheit;
        public System.Windows.Forms.TextBox txtPalettenetikettAnzahl;
        public System.Windows.Forms.CheckBox chkMitUebernameInArtikelstamm;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;

        public frmOnlineEtikettierung()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Stacks each control 26 pixels below the previous one, from y 4 to 160, in one column 230
        /// wide.
        /// </summary>
        private void InitializeComponent()
        {
            this.cboLadungstraeger = new System.Windows.Forms.ComboBox();
            this.cboLadungstraeger.Name = "cboLadungstraeger";
            this.cboLadungstraeger.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.cboLadungstraeger);
            this.txtSollmengeHandelseinheitJePalette = new System.Windows.Forms.TextBox();
            this.txtSollmengeHandelseinheitJePalette.Name = "txtSollmengeHandelseinheitJePalette";
            this.txtSollmengeHandelseinheitJePalette.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.txtSollmengeHandelseinheitJePalette);
            this.lblEinheit = new System.Windows.Forms.Label();
            this.lblEinheit.Name = "lblEinheit";
            this.lblEinheit.SetBounds(4, 56, 230, 22);
            this.Controls.Add(this.lblEinheit);
            this.txtPalettenetikettAnzahl = new System.Windows.Forms.TextBox();
            this.txtPalettenetikettAnzahl.Name = "txtPalettenetikettAnzahl";
            this.txtPalettenetikettAnzahl.SetBounds(4, 82, 230, 22);
            this.Controls.Add(this.txtPalettenetikettAnzahl);
            this.chkMitUebernameInArtikelstamm = new System.Windows.Forms.CheckBox();
            this.chkMitUebernameInArtikelstamm.Name = "chkMitUebernameInArtikelstamm";
            this.chkMitUebernameInArtikelstamm.SetBounds(4, 108, 230, 22);
            this.Controls.Add(this.chkMitUebernameInArtikelstamm);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(4, 134, 230, 22);
            this.btnOK.Text = "OK";
            this.Controls.Add(this.btnOK);
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.SetBounds(4, 160, 230, 22);
            this.btnAbbrechen.Text = "X";
            this.Controls.Add(this.btnAbbrechen);
            this.btnOK.Click += delegate { this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 190);
            this.Name = "frmOnlineEtikettierung";
        }
    }
}
