/*
 * Form with a public list box that the caller fills and one X button. Clicking the button ends a
 * modal showing with DialogResult.Cancel.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// List of the RFID tags (SGTIN) read so far; "stop" answers No.
    /// </summary>
    public partial class frmSgtins : Form
    {
        public System.Windows.Forms.ListBox listBox;
        public System.Windows.Forms.Button btnStop;

        public frmSgtins()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.listBox = new System.Windows.Forms.ListBox();
            this.listBox.Name = "listBox";
            this.listBox.SetBounds(4, 4, 230, 100);
            this.Controls.Add(this.listBox);
            this.btnStop = new System.Windows.Forms.Button();
            this.btnStop.Name = "btnStop";
            this.btnStop.SetBounds(4, 108, 230, 22);
            this.btnStop.Text = "X";
            this.Controls.Add(this.btnStop);
            this.btnStop.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 138);
            this.Name = "frmSgtins";
        }
    }
}
