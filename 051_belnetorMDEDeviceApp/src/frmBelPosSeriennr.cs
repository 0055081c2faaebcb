/*
 * Collects serial numbers for one document position in a dialog. The constructor fills a working
 * list in frmBelPosSeriennrManager from the position's first reference. Each Enter in the text box
 * goes through AddSeriennummer, and OK writes the list back through Uebernehmen. The working list
 * is the state shared by these steps, and anzeigen redraws the list box and info label from it
 * after every change. This form writes to the position only in Uebernehmen, so closing with X
 * leaves the position's references unchanged.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Entry of the serial numbers of a position.
    /// </summary>
    public partial class frmBelPosSeriennr : Form
    {
        public System.Windows.Forms.Label lblInfo;
        public System.Windows.Forms.TextBox txtSeriennummer;
        public System.Windows.Forms.ListBox listBox;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        private readonly Beleg _beleg;
        private readonly BelegPosition _position;
        private readonly DBManager _dbManager;
        private readonly frmBelPosSeriennrManager _manager;

        public frmBelPosSeriennr(Beleg beleg, BelegPosition position, DBManager dbManager)
        {
            InitializeComponent();
            _beleg = beleg;
            _position = position;
            _dbManager = dbManager;
            _manager = new frmBelPosSeriennrManager(beleg, null, position);
            // Only the first reference of the position is read, so BelPosReferenzListe must hold
            // at least one entry. Tag and expiry date are copied so that they survive the rebuild
            // in Uebernehmen.
            foreach (BelegPositionReferenzSN refSn in position.BelPosReferenzListe[0].BelPosReferenzSnListe)
            {
                Structurs.Seriennummer sn = new Structurs.Seriennummer();
                sn.Sn = refSn.Seriennummer;
                sn.Tag = refSn.Tag;
                sn.Verfallsdatum = refSn.Verfallsdatum;
                _manager.SeriennummerList.Add(sn);
            }
            this.txtSeriennummer.KeyDown += txtSeriennummer_KeyDown;
            this.btnOK.Click += delegate { Uebernehmen(); };
            anzeigen();
        }

        /// <summary>
        /// A scanned or typed serial number (Enter) is added once: not twice in this position, nor in
        /// another position of the document with the same article.
        /// </summary>
        private void txtSeriennummer_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode != Keys.Enter) return;
            e.Handled = true;
            AddSeriennummer(txtSeriennummer.Text.Trim());
            // The box is cleared whether or not the number was accepted, so it is ready for the
            // next scan.
            txtSeriennummer.Text = string.Empty;
        }

        internal bool AddSeriennummer(string seriennummer)
        {
            int posIndex;
            // Empty input is ignored without a message. The key handler has already trimmed it.
            if (seriennummer.Length == 0) return false;
            // The number is checked first against this dialog's working list, then against the
            // document's positions with the same article. A match in either one rejects it, and
            // the warning shows only the number itself.
            if (_manager.IstSerinnummerInPositionExist(seriennummer) || _beleg.IstSerinnummerInPositionenExist(_position.Artikelnummer, seriennummer, out posIndex))
            {
                MessageBox.Show(seriennummer, "belnetor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return false;
            }
            Structurs.Seriennummer sn = new Structurs.Seriennummer();
            sn.Sn = seriennummer;
            sn.Tag = string.Empty;
            // New entries get no tag and the default DateTime as their expiry date.
            sn.Verfallsdatum = new DateTime();
            _manager.SeriennummerList.Add(sn);
            anzeigen();
            return true;
        }

        /// <summary>
        /// The entered serial numbers become the serial-number references of the position.
        /// </summary>
        internal void Uebernehmen()
        {
            BelegPositionReferenz bpr = _position.BelPosReferenzListe[0];
            // The references are cleared and rebuilt from the working list, so the position ends
            // up with exactly the entered numbers and none twice from an earlier save.
            bpr.BelPosReferenzSnListe.Clear();
            foreach (Structurs.Seriennummer sn in _manager.SeriennummerList)
                bpr.NewBelPosRefSN(0, sn.Sn, sn.Tag, sn.Verfallsdatum, 0);
            this.DialogResult = DialogResult.OK;
        }

        private void anzeigen()
        {
            listBox.Items.Clear();
            foreach (Structurs.Seriennummer sn in _manager.SeriennummerList)
                listBox.Items.Add(sn.Sn);
            // Shows the article, the count so far and the target quantity. For example, article A1
            // with 3 numbers and Menge 5 gives "A1  3 / 5".
            lblInfo.Text = _position.Artikelnummer + "  " + _manager.SeriennummerList.Count + " / " + _position.Menge.ToString("0.##");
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
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 216);
            this.Name = "frmBelPosSeriennr";
        }
    }
}
