/*
 * Dialog for one shipping unit, with eight public text boxes for unit, number of layers, length,
 * width, height and gross, net and tare weights. The buttons only set DialogResult, so no value is
 * parsed, checked or saved here. After OK, the caller reads the texts and converts them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Entry of the dimensions and weights of a shipping unit (VE).
    /// </summary>
    public partial class frmKommisionirungVE : Form
    {
        public System.Windows.Forms.TextBox txtVE;
        public System.Windows.Forms.TextBox txtAnzahlLagen;
        public System.Windows.Forms.TextBox txtLaenge;
        public System.Windows.Forms.TextBox txtBreite;
        public System.Windows.Forms.TextBox txtHoehe;
        public System.Windows.Forms.TextBox txtBruttogewicht;
        public System.Windows.Forms.TextBox txtNettogewicht;
        public System.Windows.Forms.TextBox txtTaragewicht;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        private readonly DBManager _dbManager;
        private readonly Session _session;

        public frmKommisionirungVE(DBManager dbManager, Session session)
        {
            InitializeComponent();
            _dbManager = dbManager;
            _session = session;
        }

        /// <summary>
        /// The controls are stacked top to bottom 26 pixels apart, and the client height of 268
        /// fits the last button.
        /// </summary>
        private void InitializeComponent()
        {
            this.txtVE = new System.Windows.Forms.TextBox();
            this.txtVE.Name = "txtVE";
            this.txtVE.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.txtVE);
            this.txtAnzahlLagen = new System.Windows.Forms.TextBox();
            this.txtAnzahlLagen.Name = "txtAnzahlLagen";
            this.txtAnzahlLagen.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.txtAnzahlLagen);
            this.txtLaenge = new System.Windows.Forms.TextBox();
            this.txtLaenge.Name = "txtLaenge";
            this.txtLaenge.SetBounds(4, 56, 230, 22);
            this.Controls.Add(this.txtLaenge);
            this.txtBreite = new System.Windows.Forms.TextBox();
            this.txtBreite.Name = "txtBreite";
            this.txtBreite.SetBounds(4, 82, 230, 22);
            this.Controls.Add(this.txtBreite);
            this.txtHoehe = new System.Windows.Forms.TextBox();
            this.txtHoehe.Name = "txtHoehe";
            this.txtHoehe.SetBounds(4, 108, 230, 22);
            this.Controls.Add(this.txtHoehe);
            this.txtBruttogewicht = new System.Windows.Forms.TextBox();
            this.txtBruttogewicht.Name = "txtBruttogewicht";
            this.txtBruttogewicht.SetBounds(4, 134, 230, 22);
            this.Controls.Add(this.txtBruttogewicht);
            this.txtNettogewicht = new System.Windows.Forms.TextBox();
            this.txtNettogewicht.Name = "txtNettogewicht";
            this.txtNettogewicht.SetBounds(4, 160, 230, 22);
            this.Controls.Add(this.txtNettogewicht);
            this.txtTaragewicht = new System.Windows.Forms.TextBox();
            this.txtTaragewicht.Name = "txtTaragewicht";
            this.txtTaragewicht.SetBounds(4, 186, 230, 22);
            this.Controls.Add(this.txtTaragewicht);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(4, 212, 230, 22);
            this.btnOK.Text = "OK";
            this.Controls.Add(this.btnOK);
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.SetBounds(4, 238, 230, 22);
            this.btnAbbrechen.Text = "X";
            this.Controls.Add(this.btnAbbrechen);
            this.btnOK.Click += delegate { this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Name = "frmKommisionirungVE";
        }
    }
}
