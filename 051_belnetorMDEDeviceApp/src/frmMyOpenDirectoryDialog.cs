/*
 * Builds a form with a list and two buttons: OK copies the selected item's text into Directory,
 * and X closes with Cancel, leaving Directory unchanged.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Choice of a folder; Directory is the chosen one.
    /// </summary>
    public partial class frmMyOpenDirectoryDialog : Form
    {
        public System.Windows.Forms.ListView lstView;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        /// <summary>
        /// Stays empty when OK is pressed with nothing selected, because OK still returns
        /// DialogResult.OK.
        /// </summary>
        public string Directory = string.Empty;

        public frmMyOpenDirectoryDialog()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.lstView = new System.Windows.Forms.ListView();
            this.lstView.Name = "lstView";
            this.lstView.SetBounds(4, 4, 230, 100);
            this.Controls.Add(this.lstView);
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
            this.btnOK.Click += delegate { if (lstView.SelectedIndices.Count > 0) Directory = lstView.Items[lstView.SelectedIndices[0]].Text; this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 164);
            this.Name = "frmMyOpenDirectoryDialog";
        }
    }
}
