/*
 * Start screen that prepares the app and then hands off to the main form. The constructor records
 * free physical memory, builds the controls, and picks button images by screen width. It then
 * deletes temporary files, ends any process whose path contains "MDE Install.exe" and exits if the
 * app is already running. If it carries on, it applies the stored scale and size, shows the
 * assembly version, plays a time-of-day sound and starts a 3-second timer that refreshes the host
 * IP label. Tapping the start image opens frmMain modally and closes this form once frmMain
 * returns. The Zoom handlers and the Resize handler use _stopFormResize and Konfigurator.FormSize
 * to hold the window at the chosen size.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using static belnetor.MDE.Device.App.Tools;
using System.Diagnostics;
using Microsoft.Win32;
using Terranova.API;
using System.Reflection;

namespace belnetor.MDE.Device.App
{
    public class frmStart : Form
    {
        private IContainer components;
        private Label lblWidth;
        private Label lblHeight;
        private PictureBox startbildschirm_Logo;
        private Label lblVersion;
        private MainMenu startMenu;
        private MenuItem menuBeenden;
        private MenuItem menuZoom;
        private MenuItem menuItem2;
        private MenuItem menuItem3;
        private MenuItem menuItem4;
        private MenuItem menuItem5;
        private MenuItem menuItem6;
        private PictureBox imgStartAnmelden;
        private Label lblHostIP;
        private Konfigurator _konfigurator;
        private bool _stopFormResize;
        private Timer timer;

        /// <summary>
        /// Pressed and released images for each picture button, keyed by the PictureBox. They are
        /// filled by initQVGAPictureButtons or initVGAPictureButtons and read by clickImage, so
        /// each button must be registered in both maps.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        /// <summary>
        /// Disposes the designer container when disposing is true, then lets the base Form release
        /// its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmStart));
            this.lblWidth = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.startbildschirm_Logo = new System.Windows.Forms.PictureBox();
            this.lblVersion = new System.Windows.Forms.Label();
            this.startMenu = new System.Windows.Forms.MainMenu();
            this.menuBeenden = new System.Windows.Forms.MenuItem();
            this.menuZoom = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.menuItem5 = new System.Windows.Forms.MenuItem();
            this.menuItem6 = new System.Windows.Forms.MenuItem();
            this.imgStartAnmelden = new System.Windows.Forms.PictureBox();
            this.lblHostIP = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblWidth
            // 
            this.lblWidth.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lblWidth.Location = new System.Drawing.Point(8, 217);
            this.lblWidth.Name = "lblWidth";
            this.lblWidth.Size = new System.Drawing.Size(182, 18);
            this.lblWidth.Text = "Width";
            this.lblWidth.Visible = false;
            // 
            // lblHeight
            // 
            this.lblHeight.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lblHeight.Location = new System.Drawing.Point(8, 199);
            this.lblHeight.Name = "lblHeight";
            this.lblHeight.Size = new System.Drawing.Size(182, 18);
            this.lblHeight.Text = "Height";
            this.lblHeight.Visible = false;
            // 
            // startbildschirm_Logo
            // 
            this.startbildschirm_Logo.Image = ((System.Drawing.Image)(resources.GetObject("startbildschirm_Logo.Image")));
            this.startbildschirm_Logo.Location = new System.Drawing.Point(34, 38);
            this.startbildschirm_Logo.Name = "startbildschirm_Logo";
            this.startbildschirm_Logo.Size = new System.Drawing.Size(185, 49);
            this.startbildschirm_Logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            // 
            // lblVersion
            // 
            this.lblVersion.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Regular);
            this.lblVersion.Location = new System.Drawing.Point(16, 121);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(209, 16);
            this.lblVersion.Text = "Version";
            this.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // startMenu
            // 
            this.startMenu.MenuItems.Add(this.menuBeenden);
            this.startMenu.MenuItems.Add(this.menuZoom);
            // 
            // menuBeenden
            // 
            this.menuBeenden.Text = "Exit";
            this.menuBeenden.Click += new System.EventHandler(this.menuBeenden_Click);
            // 
            // menuZoom
            // 
            this.menuZoom.MenuItems.Add(this.menuItem2);
            this.menuZoom.MenuItems.Add(this.menuItem3);
            this.menuZoom.MenuItems.Add(this.menuItem4);
            this.menuZoom.MenuItems.Add(this.menuItem5);
            this.menuZoom.MenuItems.Add(this.menuItem6);
            this.menuZoom.Text = "Zoom";
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "100 %   240/320";
            this.menuItem2.Click += new System.EventHandler(this.menuItem2_Click);
            // 
            // menuItem3
            // 
            this.menuItem3.Text = "150 %   360/480";
            this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
            // 
            // menuItem4
            // 
            this.menuItem4.Text = "200 %   480/640";
            this.menuItem4.Click += new System.EventHandler(this.menuItem4_Click);
            // 
            // menuItem5
            // 
            this.menuItem5.Text = "300 %   720/960";
            this.menuItem5.Click += new System.EventHandler(this.menuItem5_Click);
            // 
            // menuItem6
            // 
            this.menuItem6.Text = "320 %   768/1024";
            this.menuItem6.Click += new System.EventHandler(this.menuItem6_Click);
            // 
            // imgStartAnmelden
            // 
            this.imgStartAnmelden.BackColor = System.Drawing.Color.White;
            this.imgStartAnmelden.Location = new System.Drawing.Point(9, 145);
            this.imgStartAnmelden.Name = "imgStartAnmelden";
            this.imgStartAnmelden.Size = new System.Drawing.Size(220, 40);
            this.imgStartAnmelden.Tag = "";
            this.imgStartAnmelden.Click += new System.EventHandler(this.imgStartAnmelden_Click);
            this.imgStartAnmelden.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgStartAnmelden_MouseDown);
            this.imgStartAnmelden.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgStartAnmelden_MouseUp);
            // 
            // lblHostIP
            // 
            this.lblHostIP.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Regular);
            this.lblHostIP.Location = new System.Drawing.Point(16, 246);
            this.lblHostIP.Name = "lblHostIP";
            this.lblHostIP.Size = new System.Drawing.Size(209, 16);
            this.lblHostIP.Text = "IP";
            this.lblHostIP.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // frmStart
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.lblHostIP);
            this.Controls.Add(this.imgStartAnmelden);
            this.Controls.Add(this.lblWidth);
            this.Controls.Add(this.lblHeight);
            this.Controls.Add(this.startbildschirm_Logo);
            this.Controls.Add(this.lblVersion);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.startMenu;
            this.MinimizeBox = false;
            this.Name = "frmStart";
            this.Text = "MDE Belege";
            this.Deactivate += new System.EventHandler(this.frmStart_Deactivate);
            this.Activated += new System.EventHandler(this.frmStart_Activated);
            this.Resize += new System.EventHandler(this.frmStart_Resize);
            this.ResumeLayout(false);
        }

        #region constructor

        public frmStart()
        {
            // The wait cursor stays on through the whole setup until it is reset to the default
            // cursor further down.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            _konfigurator = new Konfigurator();
            //Speichert aktuellen Speicher ab.
            MemoryStatus._MEMORYSTATUS UsageMemory = new MemoryStatus._MEMORYSTATUS();
            int FreePhysKB = 0;
            UsageMemory = MemoryStatus.GetGlobalMemoryStatus();
            // dwAvailPhys is in bytes, so dividing by 1024 gives kilobytes; for example 52,428,800
            // bytes becomes 51,200 KB.
            FreePhysKB = UsageMemory.dwAvailPhys / 1024;
            MemoryStatus.GetGlobalMemoryStatus();
            Konfigurator.GlobalMemoryStatusProgramStart = FreePhysKB;

            InitializeComponent();

            // This must run after InitializeComponent, because it adds the designer-created
            // PictureBox instances as dictionary keys and sets their images.
            this.initPictureButtons();

            Konfigurator.DeleteTemporaryFiles();

           Konfigurator.StartProcessInitDeviceID();


            #region kill process "MDE Install.exe"
            // kill process "MDE Install"
            try
            {
                // killProcess matches by substring of each process's full path, so any path
                // containing this name is ended.
                killProcess("MDE Install.exe");

                // check app is runing
                if (Konfigurator.IsProgrammRuning())
                {
                    string caption = "Dieses Programm läuft bereits! Reaktivieren Sie die laufende Anwendung über das Symbol in der Taskleiste.";
                    MessageBox.Show(caption, "belnetor MDE");
                    Application.Exit();
                    return;
                }
            }
            catch
            {
            }
            #endregion

            // The same stored Form_Scale_Factor is used for width and height, so scaling is always
            // uniform.
            FormScaler.Instance.Scale = new SizeF(_konfigurator.Settings.Form_Scale_Factor, _konfigurator.Settings.Form_Scale_Factor);
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            // The stored size replaces whatever size scaling produced. It is also saved in
            // Konfigurator.FormSize, which frmStart_Resize later restores.
            this.Size = new Size(_konfigurator.Settings.Form_Size_Width, _konfigurator.Settings.Form_Size_Height);
            Konfigurator.FormSize = this.Size;

            // These hidden labels show the screen working area next to the form size. For example,
            // a working area of 320 high and a form of 320 gives "Height - 320   320".
            this.lblHeight.Text = "Height - " + System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height + "   " + this.Size.Height;
            this.lblWidth.Text = "Width - " + System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width + "   " + this.Size.Width;

            // version anzeigen
            Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
            AssemblyName asmName = asm.GetName();
            this.lblVersion.Text = "Version " + asmName.Version.Major + "." + asmName.Version.Minor + "." + asmName.Version.Build + "." + asmName.Version.Revision;      

            soundWilkommen();
          
            // The Zoom menu is only usable on the Win32NT platform; on any other platform it stays
            // disabled.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                this.menuZoom.Enabled = true;
            }
            else
            {
                this.menuZoom.Enabled = false;
            }

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

            // zeigen IP
           zeigenIP();

            // initial Timer
            setTimerInterval();

            Tools.HideKeybord();

            // Set last so that frmStart_Resize does nothing while the constructor itself changes
            // the size. The field starts out false.
            _stopFormResize = true;
        }


        private void openMainForm()
        {
            // Handles pending window messages before the modal dialog takes over the message loop.
            Application.DoEvents();

            try
            {
                // The location and window state are stored in Konfigurator, and the location is
                // also written to the settings, before frmMain is opened.
                Konfigurator.FormLocation = this.Location;
                Konfigurator.WindowState = this.WindowState;

                _konfigurator.Settings.Form_Location_X = this.Location.X;
                _konfigurator.Settings.Form_Location_Y = this.Location.Y;


                frmMain fMain = new frmMain( _konfigurator);
                // ShowDialog blocks until frmMain closes. The callers then close this start form.
                fMain.ShowDialog();
            }
            catch (Exception ex)
            {
                // Only the short message is shown to the user. The logged text also adds the stack
                // trace and the Log.Method and Log.Line values.
                string errormessage = "openMainForm\n " + ex.Message;
              
                MessageBox.Show(errormessage, "belnetor MDE");
                errormessage += ex.StackTrace;
                errormessage += "\n " + Log.Method;
                errormessage += "\n " + Log.Line;
                Log.Save(errormessage);
            }
        }
        #endregion

        #region Methoden

        private void killProcess(string processName)
        {

            // Get Process List
           ProcessInfo[] processes = ProcessCE.GetProcesses();
           string tsNames = "";
           foreach (ProcessInfo process in processes)
           {
               // Each matching process is killed. tsNames ends up holding only the last matching
               // path, which the calls below use.
               if (process.FullPath.IndexOf(processName) >= 0)
               {
                   tsNames = process.FullPath;
                   process.Kill();
               }
           }

           // With no match, tsNames is still empty and the lookup and FindAndKill calls are
           // skipped.
           if (tsNames == string.Empty)
           {
               return;
           }

           bool isRunning = ProcessCE.IsRunning(tsNames);
           int pid = ProcessCE.FindProcessPID(tsNames);
           ProcessCE.FindAndKill(tsNames);
        }

        // play sound
        private void soundWilkommen()
        {
            string WavFile;
            DateTime Jetzt = DateTime.Now;
            // Hours 0–10 play 1.wav, 11–16 play 2.wav and 17–23 play 3.wav. For example, 10:45 has
            // Hour 10 and plays 1.wav, and 16:59 plays 2.wav. Because the three ranges cover every
            // hour, exactly one sound plays.
            if (Jetzt.Hour <= 10)
            {
                WavFile = Constanten.InstallDir + "\\" + "1" + ".wav";
                Tools.Sound.Play(WavFile);
            }
            else if (Jetzt.Hour > 10 && Jetzt.Hour < 17)
            {
                WavFile = Constanten.InstallDir + "\\" + "2" + ".wav";
                Tools.Sound.Play(WavFile);
            }
            else if (Jetzt.Hour >= 17)
            {
                WavFile = Constanten.InstallDir + "\\" + "3" + ".wav";
               Tools.Sound.Play(WavFile);
            }
        }

        private void zeigenIP()
        {
            // Called once from the constructor and then on every timer tick, so the label follows
            // changes to the host IP.
            this.lblHostIP.Text = "IP  " + Konfigurator.HostIP();
        }

        // aktualisiert
        private void setTimerInterval()
        {
            this.timer = new Timer();
            this.timer.Tick += new EventHandler(timer_Tick);
            // The interval is in milliseconds, so the IP label refreshes every 3 seconds.
            this.timer.Interval = 3000;
            this.timer.Enabled = true;
        }

        private void timer_Tick(object sender, EventArgs e)
        {
            this.zeigenIP();
        }

        private void clickImage(object sender, bool down)
        {
            Image newBackground = null;
            if (down)
            {
                // The dictionary indexer throws if the sender is not a registered PictureBox. The
                // null check below only guards against a registered key whose image is null.
                newBackground = _downImages[sender as PictureBox];
            }
            else
            {
                newBackground = _upImages[sender as PictureBox];
            }

            if (newBackground != null)
            {
                (sender as PictureBox).Image = newBackground;
            }
        }

        private void initPictureButtons()
        {
            // A working-area width above 300 chooses the VGA images. For example, a 240-wide
            // screen uses QVGA and a 480-wide screen uses VGA.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }

            // Every button starts in its released image.
            foreach (KeyValuePair<PictureBox, Image> keyValuePair in _upImages)
            {
                keyValuePair.Key.Image = keyValuePair.Value;
            }

            // On Win32NT the images are stretched to fill each button's size, which can change
            // through zoom.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> keyValuePair in _upImages)
                {
                    keyValuePair.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        private void initQVGAPictureButtons()
        {
            // Both maps get the same key, so the MouseDown and MouseUp lookups in clickImage
            // succeed for this button.
            this._upImages.Add(this.imgStartAnmelden, Properties.QVGAResources.start);
            this._downImages.Add(this.imgStartAnmelden, Properties.QVGAResources.start_f);
            this.startbildschirm_Logo.Image = Properties.QVGAResources.belnetor_logo;
        }

        private void initVGAPictureButtons()
        {
            this._upImages.Add(this.imgStartAnmelden, Properties.VGAResources.start);
            this._downImages.Add(this.imgStartAnmelden, Properties.VGAResources.start_f);
            this.startbildschirm_Logo.Image = Properties.VGAResources.belnetor_logo;
        }

        #endregion

        #region events

        private void btnStartAnmelden_Click(object sender, EventArgs e)
        {
            openMainForm();
            this.Close();
        }

        private void menuAnmelden_Click(object sender, EventArgs e)
        {
            openMainForm();
            this.Close();
        }

        private void menuBeenden_Click(object sender, EventArgs e)
        {            
            Application.Exit();
        }

        /// <summary>
        /// Each Zoom handler clears _stopFormResize so the Resize handler does not undo the new
        /// size. It then scales the controls, sets a fixed form size, stores that size in
        /// Konfigurator.FormSize and in the settings, and sets the flag again. The sizes are
        /// 240×320 times the factor; here the factor is 1 and the size is 240×320.
        /// </summary>
        private void menuItem2_Click(object sender, EventArgs e)
        {
            _stopFormResize = false;
            
            this._konfigurator.Settings.Form_Scale_Factor = 1f;
            FormScaler.Instance.ScaleForm(this, new SizeF(_konfigurator.Settings.Form_Scale_Factor, _konfigurator.Settings.Form_Scale_Factor));
            this.Size = new Size(240, 320);
            Konfigurator.FormSize = this.Size;
            this._konfigurator.Settings.Form_Size_Width = 240;
            this._konfigurator.Settings.Form_Size_Height = 320;

            this.lblHeight.Text = "Height - " + this.Size.Height.ToString();
            this.lblWidth.Text = "Width - " + this.Size.Width.ToString();

            _stopFormResize = true;
        }

        private void menuItem3_Click(object sender, EventArgs e)
        {
            _stopFormResize = false;

            // 1.5 × 240×320 gives 360×480.
            this._konfigurator.Settings.Form_Scale_Factor = 1.5f;
            FormScaler.Instance.ScaleForm(this, new SizeF(_konfigurator.Settings.Form_Scale_Factor, _konfigurator.Settings.Form_Scale_Factor));
            this.Size = new Size(360, 480);
            Konfigurator.FormSize = this.Size;
            this._konfigurator.Settings.Form_Size_Width = 360;
            this._konfigurator.Settings.Form_Size_Height = 480;

            this.lblHeight.Text = "Height - " + this.Size.Height.ToString();
            this.lblWidth.Text = "Width - " + this.Size.Width.ToString();

            _stopFormResize = true;
        }

        private void menuItem4_Click(object sender, EventArgs e)
        {
            _stopFormResize = false;

            // 2 × 240×320 gives 480×640.
            this._konfigurator.Settings.Form_Scale_Factor = 2f;
            FormScaler.Instance.ScaleForm(this, new SizeF(_konfigurator.Settings.Form_Scale_Factor, _konfigurator.Settings.Form_Scale_Factor));
            this.Size = new Size(480, 640);
            Konfigurator.FormSize = this.Size;
            this._konfigurator.Settings.Form_Size_Width = 480;
            this._konfigurator.Settings.Form_Size_Height = 640;

            this.lblHeight.Text = "Height - " + this.Size.Height.ToString();
            this.lblWidth.Text = "Width - " + this.Size.Width.ToString();

            _stopFormResize = true;
        }

        private void menuItem5_Click(object sender, EventArgs e)
        {
            _stopFormResize = false;

            // 3 × 240×320 gives 720×960.
            this._konfigurator.Settings.Form_Scale_Factor = 3f;
            FormScaler.Instance.ScaleForm(this, new SizeF(_konfigurator.Settings.Form_Scale_Factor, _konfigurator.Settings.Form_Scale_Factor));
            this.Size = new Size(720, 960);
            Konfigurator.FormSize = this.Size;
            this._konfigurator.Settings.Form_Size_Width = 720;
            this._konfigurator.Settings.Form_Size_Height = 960;

            this.lblHeight.Text = "Height - " + this.Size.Height.ToString();
            this.lblWidth.Text = "Width - " + this.Size.Width.ToString();

            _stopFormResize = true;
        }

        private void menuItem6_Click(object sender, EventArgs e)
        {
            _stopFormResize = false;

            // 3.2 × 240×320 gives 768×1024.
            this._konfigurator.Settings.Form_Scale_Factor = 3.2f;
            FormScaler.Instance.ScaleForm(this, new SizeF(_konfigurator.Settings.Form_Scale_Factor, _konfigurator.Settings.Form_Scale_Factor));
            this.Size = new Size(768, 1024);
            Konfigurator.FormSize = this.Size;
            this._konfigurator.Settings.Form_Size_Width = 768;
            this._konfigurator.Settings.Form_Size_Height = 1024;

            this.lblHeight.Text = "Height - " + this.Size.Height.ToString();
            this.lblWidth.Text = "Width - " + this.Size.Width.ToString();

            _stopFormResize = true;
        }

        private void frmStart_Deactivate(object sender, EventArgs e)
        {
            // The last location is saved and this form is recorded as Konfigurator.FormParent
            // whenever the form loses focus.
            Konfigurator.FormLocation = this.Location;
            Konfigurator.FormParent = this;
        }

        /// <summary>
        /// On Win32NT, once _stopFormResize is true, any resize snaps back to
        /// Konfigurator.FormSize, so the window keeps the size set by the constructor or a Zoom
        /// handler.
        /// </summary>
        private void frmStart_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }

            if (!this._stopFormResize)
            {
                return;
            }
       
            this.Size = Konfigurator.FormSize;
        }

        private void frmStart_Activated(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }

            // A stored location of (0,0) counts as not set, so the window keeps its current
            // position.
            if (_konfigurator.Settings.Form_Location_X == 0 && _konfigurator.Settings.Form_Location_Y == 0)
            {
                return;
            }
            
            this.Location = new Point(_konfigurator.Settings.Form_Location_X, _konfigurator.Settings.Form_Location_Y);
        }

        private void imgStartAnmelden_Click(object sender, EventArgs e)
        {
            openMainForm();
            this.Close();
        }

        /// <summary>
        /// Shows the pressed image while the button is held down; MouseUp restores the released
        /// image.
        /// </summary>
        private void imgStartAnmelden_MouseDown(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, true);
        }

        private void imgStartAnmelden_MouseUp(object sender, MouseEventArgs e)
        {
            this.clickImage(sender, false);
        }
        #endregion
    }
}
