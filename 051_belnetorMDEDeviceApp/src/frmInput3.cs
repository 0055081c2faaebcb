/*
 * A two-field input dialog whose labels and text boxes are public for the caller to fill and read.
 * The cancel image closes it with DialogResult.Cancel.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Input of two values, each under its label.
    /// </summary>
    public partial class frmInput3 : Form
    {
        protected internal System.Windows.Forms.Label label1;
        protected internal System.Windows.Forms.Label label2;
        protected internal System.Windows.Forms.TextBox txt1;
        protected internal System.Windows.Forms.Label label4;
        protected internal System.Windows.Forms.TextBox txt2;
        protected internal System.Windows.Forms.PictureBox imgOK;
        protected internal System.Windows.Forms.PictureBox imgAbbrechen;
        /// <summary>
        /// Assigned to the form's Menu, so OK and X also appear as menu entries, in that order.
        /// </summary>
        public System.Windows.Forms.MainMenu mainMenu1;
        public System.Windows.Forms.MenuItem menu_OK;
        public System.Windows.Forms.MenuItem menu_Abbrechen;

        public frmInput3()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.label1.Name = "label1";
            this.label1.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.label1);
            this.label2 = new System.Windows.Forms.Label();
            this.label2.Name = "label2";
            this.label2.SetBounds(4, 30, 230, 22);
            this.Controls.Add(this.label2);
            this.txt1 = new System.Windows.Forms.TextBox();
            this.txt1.Name = "txt1";
            this.txt1.SetBounds(4, 56, 230, 22);
            this.Controls.Add(this.txt1);
            this.label4 = new System.Windows.Forms.Label();
            this.label4.Name = "label4";
            this.label4.SetBounds(4, 82, 230, 22);
            this.Controls.Add(this.label4);
            this.txt2 = new System.Windows.Forms.TextBox();
            this.txt2.Name = "txt2";
            this.txt2.SetBounds(4, 108, 230, 22);
            this.Controls.Add(this.txt2);
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgOK.Name = "imgOK";
            this.imgOK.SetBounds(4, 134, 230, 22);
            this.imgOK.BackColor = System.Drawing.Color.LightGray;
            this.Controls.Add(this.imgOK);
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.SetBounds(4, 160, 230, 22);
            this.imgAbbrechen.BackColor = System.Drawing.Color.LightGray;
            this.Controls.Add(this.imgAbbrechen);
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.menu_OK = new System.Windows.Forms.MenuItem();
            this.menu_OK.Text = "OK";
            this.mainMenu1.MenuItems.Add(this.menu_OK);
            this.menu_Abbrechen = new System.Windows.Forms.MenuItem();
            this.menu_Abbrechen.Text = "X";
            this.mainMenu1.MenuItems.Add(this.menu_Abbrechen);
            this.Menu = this.mainMenu1;
            this.imgOK.Click += delegate {  };
            this.imgAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 190);
            this.Name = "frmInput3";
        }
    }
}
