/*
 * Runs a start-up splash on a separate UI thread and lets the main thread update its texts or
 * close it. All shared state sits behind one lock. Text updates are stored first and then posted
 * to the form with BeginInvoke, so a form created later still starts with the latest texts. A
 * close request is honoured at any point: before the form exists it is disposed unseen, and before
 * its handle exists it is closed once shown.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SplashScreenThreaded
{
    /// <summary>
    /// Start-up splash shown on its own UI thread: ShowSplashScreen is that thread's body; the
    /// other calls come from the main thread and are passed to the splash form.
    /// </summary>
    public static class SplashScreen
    {
        private static readonly object _lock = new object();
        private static SplashScreenForm _form;
        private static bool _closeRequested;
        private static string _caption = string.Empty;
        private static string _status = string.Empty;

        public static void ShowSplashScreen()
        {
            SplashScreenForm form = new SplashScreenForm();
            lock (_lock)
            {
                // Close arrived before this thread got here, so the form is discarded without ever
                // running a message loop.
                if (_closeRequested)
                {
                    form.Dispose();
                    return;
                }
                form.SetTexts(_caption, _status);
                // Handles a close that was posted before the handle existed, which Post drops.
                form.Shown += (s, e) => { lock (_lock) { if (_closeRequested) form.Close(); } };
                _form = form;
            }
            Application.Run(form);
            lock (_lock)
            {
                // Cleared so that later Post calls find no form once the message loop has ended.
                _form = null;
            }
        }

        public static void UdpateCaptionText(string text)
        {
            lock (_lock)
            {
                _caption = text;
            }
            // The lambda reads both fields when it runs on the splash thread, so it shows whatever
            // texts are current at that moment.
            Post(f => f.SetTexts(_caption, _status));
        }

        public static void UdpateStatusText(string text)
        {
            lock (_lock)
            {
                _status = text;
            }
            Post(f => f.SetTexts(_caption, _status));
        }

        public static void CloseSplashScreen()
        {
            lock (_lock)
            {
                _closeRequested = true;
            }
            Post(f => f.Close());
        }

        private static void Post(Action<SplashScreenForm> action)
        {
            lock (_lock)
            {
                SplashScreenForm form = _form;
                // Calls made before the handle exists or after disposal are dropped. The stored
                // fields let text updates survive this.
                if (form != null && form.IsHandleCreated && !form.IsDisposed)
                {
                    form.BeginInvoke((MethodInvoker)(() => action(form)));
                }
            }
        }
    }

    /// <summary>
    /// Borderless start-up window with a caption and a status line.
    /// </summary>
    public class SplashScreenForm : Form
    {
        private readonly Label lblCaption = new Label();
        private readonly Label lblStatus = new Label();

        public SplashScreenForm()
        {
            this.FormBorderStyle = FormBorderStyle.None;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ShowInTaskbar = false;
            this.ClientSize = new Size(360, 110);
            this.BackColor = Color.White;
            this.lblCaption.Font = new Font("Microsoft Sans Serif", 11F, FontStyle.Bold);
            this.lblCaption.SetBounds(12, 20, 336, 30);
            this.lblStatus.Font = new Font("Microsoft Sans Serif", 8.25F);
            this.lblStatus.SetBounds(12, 70, 336, 20);
            this.Controls.Add(this.lblCaption);
            this.Controls.Add(this.lblStatus);
        }

        public void SetTexts(string caption, string status)
        {
            this.lblCaption.Text = caption;
            this.lblStatus.Text = status;
        }
    }
}
