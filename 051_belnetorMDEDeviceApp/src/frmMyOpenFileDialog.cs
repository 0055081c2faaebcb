/*
 * A modal file picker built from two combo boxes and a list. On Load, the folder box gets the root
 * directory and its subfolders, and the type box gets the Filter patterns. Choosing a folder or a
 * pattern lists the matching file names. Selecting a file writes its full path to FileName and
 * closes the dialog with OK. SetLetzteRootDirectory may be called before showing to preselect the
 * first-level folder of an earlier path. Activated and Deactivate share the window position and,
 * on Win32NT, the last active form with other forms through Konfigurator.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.IO;

namespace belnetor.MDE.Device.App
{
    public partial class frmMyOpenFileDialog : Form
    {
        /// <summary>
        /// Root of every path used here: "\" unless the platform is Win32NT, where it is "C:\".
        /// Folder items and file paths are made by adding this prefix or cutting it off.
        /// </summary>
        private string _rootDirectory
        {
            get
            {
                string rd = "\\";
                if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                {
                    rd = @"C:\";
                }

                return rd;
            }
        }

        private const string _defaultFilter = "*.*";
        /// <summary>
        /// Directory whose subfolders fill the folder box; when empty, the root is used.
        /// </summary>
        public string InitialDirectory = string.Empty;
        /// <summary>
        /// Full path of the chosen file, set when a list entry is selected.
        /// </summary>
        public string FileName = string.Empty;
        /// <summary>
        /// Patterns for the type box; null is replaced by "*.*" on load.
        /// </summary>
        public string[] Filter;
        /// <summary>
        /// Root plus first folder of an earlier path, kept with its root prefix until initComboBox
        /// strips it.
        /// </summary>
        private string _letzteRootDirectory = string.Empty;
        private Point? _defPos;

        public frmMyOpenFileDialog()
        {
            InitializeComponent();

            this._defPos = Konfigurator.FormLocation;

            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            // The height is the shared form height plus 24 pixels.
            this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }

        /// <summary>
        /// Keeps only the root plus the first folder: with root "\", "\Daten\a.txt" gives "\Daten".
        /// A file directly in the root gives the root itself. A path without the root text anywhere
        /// also gives the root. A path that contains the root only after its start leaves the
        /// stored value unchanged, and an empty string does nothing.
        /// </summary>
        public void SetLetzteRootDirectory(string filename)
        {
            if (filename == String.Empty)
            {
                return;
            }

            string rd = this._rootDirectory;

            if (filename.IndexOf(rd, 0) == 0)
            {
                int p = filename.IndexOf(rd, 0);
                p += rd.Length;

                int p2 = filename.IndexOf(@"\", p);
                if (p2 > 0)
                {
                    _letzteRootDirectory = filename.Substring(0, p2);
                    return;
                }
                else
                {
                    _letzteRootDirectory = rd;
                    return;
                }
            }

            if (filename.IndexOf(rd, 0) == -1)
            {
                _letzteRootDirectory = rd;
            }
        }

        private void initComboBox()
        {
            String[] theFolders;

            this.cboFolder.Items.Clear();

            if (InitialDirectory != string.Empty)
            {
                theFolders = Directory.GetDirectories(InitialDirectory);
            }
            else
            {
                theFolders = Directory.GetDirectories(this._rootDirectory);
            }


            this.cboFolder.Items.Add(this._rootDirectory);

            foreach (string folder in theFolders)
            {
                // Items show each path with the root's length cut from its front, so "\Daten"
                // becomes "Daten". This is the text that loadListBox and
                // lstFiles_SelectedIndexChanged append to the root.
                this.cboFolder.Items.Add(folder.Remove(0, this._rootDirectory.Length));
            }

            if (_letzteRootDirectory != String.Empty)
            {
                // Removing the root text lets the value match an item. If the stored value is the
                // root itself, the result is empty, matches no item, and no folder is preselected.
                _letzteRootDirectory = _letzteRootDirectory.Replace(this._rootDirectory, String.Empty);

                for (int ir = 0; ir < cboFolder.Items.Count; ir++)
                {
                    if ((cboFolder.Items[ir]).ToString() == _letzteRootDirectory)
                    {
                        // This raises cboFolder_SelectedIndexChanged, but on first load the type
                        // box has no text yet, so the listing waits for the type selection below.
                        this.cboFolder.SelectedIndex = ir;
                        break;
                    }
                }
            }


            if (Filter == null)
            {
                Filter = new string[1] { _defaultFilter };
            }
            foreach (string type in Filter)
            {
                this.cboFileType.Items.Add(type);
            }
            // Filter needs at least one pattern for index 0. Selecting it raises
            // cboFileType_SelectedIndexChanged, which lists files once a folder is chosen.
            this.cboFileType.SelectedIndex = 0;
        }

        private void loadListBox()
        {

            String[] theFiles;

            String targetRootDirectory = this.cboFolder.Text;
            // The root item maps to an empty relative part, so the search path is just the root.
            if (targetRootDirectory == this._rootDirectory)
            {
                targetRootDirectory = "";
            }

            theFiles = Directory.GetFiles(this._rootDirectory + targetRootDirectory, this.cboFileType.Text);
            this.lstFiles.Items.Clear();

            foreach (string filename in theFiles)
            {

                int ini, len;
                // Cuts the root, the folder and the separator after it from each returned path.
                // Example: root "\" and folder "Daten" give ini 7, so "\Daten\a.txt" (12 chars)
                // yields Substring(7, 5) = "a.txt". Only folder texts longer than one character
                // count that separator.
                if (targetRootDirectory.Length > 1)
                {
                    ini = targetRootDirectory.Length + this._rootDirectory.Length + 1;
                    len = filename.Length - targetRootDirectory.Length - this._rootDirectory.Length - 1;
                }
                else
                {
                    ini = targetRootDirectory.Length + this._rootDirectory.Length;
                    len = filename.Length - targetRootDirectory.Length - this._rootDirectory.Length;
                }
                this.lstFiles.Items.Add(filename.Substring(ini, len));
            }
        }

        private void lstFiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Rebuilds the path the way loadListBox searched it: root plus name, or root, folder,
            // a backslash and the name. Setting DialogResult closes a modally shown dialog, so a
            // single pick ends it.
            if (this.cboFolder.Text == this._rootDirectory)
            {
                FileName = this.cboFolder.Text + this.lstFiles.SelectedItem;
            }
            else
            {
                FileName = this._rootDirectory + this.cboFolder.Text + @"\" + this.lstFiles.SelectedItem;
            }
            this.DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void cboFileType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A listing needs a folder for its search path; without one, nothing is loaded yet.
            if (this.cboFolder.Text.Equals("")) { return; }
            loadListBox();
        }

        private void cboFolder_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The pattern must be set too, so the folder preselection during initComboBox does not
            // list files early.
            if (this.cboFileType.Text.Equals("")) { return; }
            loadListBox();
        }

        private void frmMyOpenFileDialog_Load(object sender, EventArgs e)
        {
            initComboBox();
        }

        private void frmMyOpenFileDialog_Activated(object sender, EventArgs e)
        {

            // Takes the position last saved by any form's Deactivate, so forms that take turns
            // appear in one place.
            this.Location = Konfigurator.FormLocation;


            this.Visible = true;

            // On Win32NT, the form that last deactivated is hidden unless it has this form's Name.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null)
                {
                    if (Konfigurator.FormParent.Name != this.Name)
                    {
                        Konfigurator.FormParent.Visible = false;
                    }
                }
            }
        }

        private void frmMyOpenFileDialog_Deactivate(object sender, EventArgs e)
        {

            // Saves the position for the next activated form. On Win32NT it also records this form
            // as the one to hide then.
            Konfigurator.FormLocation = this.Location;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }
    }
}
