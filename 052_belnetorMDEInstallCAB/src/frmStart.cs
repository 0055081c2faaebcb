/*
 * Borderless splash form that performs the update once it is first shown. It ends any running "MDE
 * Belege.exe", waits three seconds, then installs \mde_belege.cab through InstallCAB.Install if
 * the file exists. It records the outcome in Program.IsRunMDE and stops the message loop so Main
 * can continue. Everything runs on the UI thread, so the DoEvents calls let the label paint before
 * the blocking steps.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Terranova.API;
using System.Threading;
using System.IO;

namespace belnetor.MDE.InstallCAB
{
    public class frmStart : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label lblPosArtikel;
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmStart));
            this.lblPosArtikel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblPosArtikel
            // 
            this.lblPosArtikel.BackColor = System.Drawing.Color.White;
            this.lblPosArtikel.Font = new System.Drawing.Font("Tahoma", 20F, System.Drawing.FontStyle.Bold);
            this.lblPosArtikel.Location = new System.Drawing.Point(3, 3);
            this.lblPosArtikel.Name = "lblPosArtikel";
            this.lblPosArtikel.Size = new System.Drawing.Size(234, 144);
            this.lblPosArtikel.Text = "Contoso \r\nMDE-Software wird aktualisiert...";
            this.lblPosArtikel.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // frmStart
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 300);
            this.ControlBox = false;
            this.Controls.Add(this.lblPosArtikel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "frmStart";
            this.Activated += new System.EventHandler(this.frmStart_Activated);
            this.ResumeLayout(false);

        }

        #endregion
        
        public frmStart()
        {
            Application.DoEvents();
            InitializeComponent();
            Application.DoEvents();

            // Starts false so that a missing CAB file or a failed install leaves the application
            // unlaunched.
            Program.IsRunMDE = false;
        }

        private void init()
        {
            Cursor.Current = Cursors.WaitCursor;
            Application.DoEvents();

            // Anwendung beenden
            killProcess("MDE Belege.exe");

            Application.DoEvents();

            // 3 Sekunden warten
            Thread.Sleep(3000);

            // Installation durchführen
            string cabFileNameAndPath = "\\mde_belege.cab";

            // Prüfen ob Datei existiert
            if (!File.Exists(cabFileNameAndPath))
            {
                Cursor.Current = Cursors.Default;
                // Application.Exit ends Application.Run in Main, which then checks IsRunMDE.
                Application.Exit();
                this.Close();
                return;
            }
            
            // Installationsdatei ausfuehren
            bool rErg = InstallCAB.Install(cabFileNameAndPath);

            // Ergebnis OK -> Anwendung wieder ausfuehren
            Program.IsRunMDE = (rErg) ? true : false;

            Cursor.Current = Cursors.Default;
            
            Application.Exit();
            this.Close();
        }

        private void frmStart_Activated(object sender, EventArgs e)
        {
            Application.DoEvents();
            // Activated can fire again whenever the form regains focus; the flag limits init to a
            // single run.
            if (!_isActivated)
            {
                _isActivated = true;
                init();
            }
        }

        bool _isActivated;

        // Anwendungen beenden
        private void killProcess(string processName)
        {
            ProcessInfo[] prs = ProcessCE.GetProcesses();
            
            string fpath = "";

            foreach (ProcessInfo prs1 in prs)
            {
                // Matches when the name occurs after the first character of the full path, so a
                // path starting with the name itself is not matched; the last matching path is
                // kept for the calls below.
                if (prs1.FullPath.IndexOf(processName) > 0)
                {
                    fpath = prs1.FullPath;
                    prs1.Kill();
                }
            }

            // Nothing matched, so the ProcessCE calls are skipped.
            if (fpath == string.Empty) return;

            ProcessCE.IsRunning(fpath);

            ProcessCE.FindProcessPID(fpath);
            ProcessCE.FindAndKill(fpath);
        }
    }
}
