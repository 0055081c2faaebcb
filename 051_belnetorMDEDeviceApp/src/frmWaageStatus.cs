/*
 * Shows the scale's readings while open. The constructor subscribes to the scale's notifications
 * and starts status reporting. Each notification is turned into text and marshalled onto the UI
 * thread. Closing the form stops the reporting and unsubscribes, so a later form can attach to the
 * same scale.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Live weight of the scale until the user confirms the weighing.
    /// </summary>
    public partial class frmWaageStatus : Form
    {
        public System.Windows.Forms.Label lblStatus;
        public System.Windows.Forms.Button btnOK;
        public System.Windows.Forms.Button btnAbbrechen;
        private readonly belnetor.Waage.Core.Waage _waage;

        public frmWaageStatus(belnetor.Waage.Core.Waage waage)
        {
            InitializeComponent();
            _waage = waage;
            if (_waage != null)
            {
                _waage.NotificationRecieved += Waage_NotificationRecieved;
                _waage.ShowStatus(500);
                this.FormClosed += delegate { _waage.StopNotifyStatus(); _waage.NotificationRecieved -= Waage_NotificationRecieved; };
            }
        }

        private void InitializeComponent()
        {
            this.lblStatus = new System.Windows.Forms.Label();
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.SetBounds(4, 4, 230, 22);
            this.Controls.Add(this.lblStatus);
            this.btnOK = new System.Windows.Forms.Button();
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(4, 30, 230, 22);
            this.btnOK.Text = "OK";
            this.Controls.Add(this.btnOK);
            this.btnAbbrechen = new System.Windows.Forms.Button();
            this.btnAbbrechen.Name = "btnAbbrechen";
            this.btnAbbrechen.SetBounds(4, 56, 230, 22);
            this.btnAbbrechen.Text = "X";
            this.Controls.Add(this.btnAbbrechen);
            this.btnOK.Click += delegate { this.DialogResult = DialogResult.OK; };
            this.btnAbbrechen.Click += delegate { this.DialogResult = DialogResult.Cancel; };
            this.ClientSize = new System.Drawing.Size(240, 120);
            this.Name = "frmWaageStatus";
        }
    }
}

namespace belnetor.MDE.Device.App
{
    public partial class frmWaageStatus
    {
        private void Waage_NotificationRecieved(object sender, belnetor.Waage.Core.WaageNotificationEventArgs e)
        {
            // Notifications that arrive before the window handle exists are dropped, because
            // BeginInvoke needs a handle.
            if (!IsHandleCreated) return;
            // A weight reply shows the net weight followed by the unit: for example 12.5 with unit
            // kg gives "12.5 kg". Any other reply shows its message.
            string text = e.WaageReply.GewichtLesenReply != null
                ? e.WaageReply.GewichtLesenReply.Nettogewicht.ToString() + " " + _waage.Masseneinheit
                : e.WaageReply.Message;
            BeginInvoke((MethodInvoker)delegate { lblStatus.Text = text; });
        }
    }
}
