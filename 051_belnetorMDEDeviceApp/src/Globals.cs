/*
 * Checks at startup whether the database holds a different MDE cab package for this device, writes
 * that package to the device root and flags that the application should exit. It runs only on
 * Windows CE or Pocket PC. Init first looks for a row for this machine and assembly in
 * abaMdeGeraete. istMdeFuerDieserGeraeteDefeniert stores that row's cab version in the _cab
 * fields, which the version check, the exact-version lookup and the device download read later, so
 * it must run first. Without such a row, Init falls back to the newest currently valid entry in
 * abaMdeGeraeteSetup. SortWrapper pairs a ListViewItem with a column index so SortComparer can
 * order items by that subitem's text.
 */
namespace belnetor.MDE.Device.App
{
    class UpdateMDE
    {
        /// <summary>
        /// The constructor sets this to false, and both download methods set it to writeFile's
        /// result. Init exits the application only when it is true.
        /// </summary>
        public static bool RunMDEInstelroLixE;

        private DBManager _dbManager;

        private bool _istMdeFuerDieserGeraeteDefeniert;

        /// <summary>
        /// The cab version from the device's abaMdeGeraete row. These stay 0 until
        /// istMdeFuerDieserGeraeteDefeniert accepts a row, and they are put into the exact-version
        /// SQL of istVersionExist and downloadCABFuerDieserGeraet.
        /// </summary>
        private short _cabMajor;

        private short _cabMinor;

        private short _cabBuild;

        private short _cabRevision;

        public UpdateMDE(DBManager dbManager)
        {
            this._dbManager = dbManager;
            UpdateMDE.RunMDEInstelroLixE = false;
        }

        public void Init()
        {
            // On any other platform Init returns at once and changes nothing.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.WindowsCE && Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.PocketPC)
            {
                return;
            }
            bool geraetDefiniert = false;
            bool neueVersion = false;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // This call fills the _cab fields, so it has to come before
            // istDiefenierteVersionRichtig and istVersionExist.
            geraetDefiniert = this.istMdeFuerDieserGeraeteDefeniert();
            if (geraetDefiniert)
            {
                bool versionRichtig = this.istDiefenierteVersionRichtig();
                // When the assigned version equals the running assembly, no update is offered.
                // Otherwise an update is offered only if the setup table holds a row with exactly
                // that version.
                if (!versionRichtig)
                {
                    neueVersion = this.istVersionExist();
                }
            }
            else
            {
                // With no usable device row, any mismatch against the newest valid setup entry
                // counts as new; see istAndereVersionExist for the rules.
                neueVersion = this.istAndereVersionExist();
            }
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            if (!neueVersion)
            {
                return;
            }
            System.Windows.Forms.MessageBox.Show("Neue MDE-Version verfügbar - automatische Installation wird gestartet.\nBitte starten Sie danach die MDE-Software erneut.", "Contoso MDE", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk, System.Windows.Forms.MessageBoxDefaultButton.Button1);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // The device path downloads the exact assigned version. The general path downloads the
            // newest valid entry and also copies it to \FlashDisk\CAB.
            if (geraetDefiniert)
            {
                this.downloadCABFuerDieserGeraet("mde_belege.cab");
            }
            else
            {
                this.downloadCAB("mde_belege.cab");
                this.copyFile2FlashDisk("mde_belege.cab");
            }
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            // This is false when no cab bytes were found or the file could not be written, so the
            // application keeps running.
            if (!UpdateMDE.RunMDEInstelroLixE)
            {
                return;
            }
            System.Windows.Forms.Application.Exit();
        }

        private bool istDiefenierteVersionRichtig()
        {
            bool flag = true;
            System.Reflection.AssemblyName name = System.Reflection.Assembly.GetExecutingAssembly().GetName();
            if (this._cabMajor != name.Version.Major)
            {
                flag = false;
            }
            if (this._cabMinor != name.Version.Minor)
            {
                flag = false;
            }
            if (this._cabBuild != name.Version.Build)
            {
                flag = false;
            }
            if (this._cabRevision != name.Version.Revision)
            {
                flag = false;
            }
            return flag;
        }

        /// <summary>
        /// It returns false, and leaves the _cab fields untouched, when the query returns null or
        /// no rows, or the table lacks a CabRevision column. It also returns false when CabRevision
        /// is null ("*"), "0", unparseable or parses to 0, or when Major, Minor and Build are all
        /// 0. Only the first row is read.
        /// </summary>
        private bool istMdeFuerDieserGeraeteDefeniert()
        {
            bool flag = false;
            System.Reflection.AssemblyName name = System.Reflection.Assembly.GetExecutingAssembly().GetName();
            string sqlSelect = "SELECT * FROM abaMdeGeraete WHERE MachineID = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID) + " AND AppName = " + Tools.Str2Sql(name.Name);
            System.Data.DataTable dataTableFromPublisher = this._dbManager.GetDataTableFromPublisher(sqlSelect, "abaMdeGeraete");
            if (dataTableFromPublisher == null)
            {
                return flag;
            }
            if (dataTableFromPublisher.Rows.Count == 0)
            {
                return flag;
            }
            if (!dataTableFromPublisher.Columns.Contains("CabRevision"))
            {
                return flag;
            }
            // CabRevision is read as a string and parsed, while the other three parts are cast
            // directly to short.
            string cabRevisionText = dataTableFromPublisher.Rows[0].IsNull("CabRevision") ? "*" : (string)dataTableFromPublisher.Rows[0]["CabRevision"];
            if (cabRevisionText == "*")
            {
                return flag;
            }
            if (cabRevisionText == "0")
            {
                return flag;
            }
            short cabRevision = 0;
            try
            {
                cabRevision = short.Parse(cabRevisionText);
            }
            catch
            {
                cabRevision = (short)0;
            }
            if (cabRevision == 0)
            {
                return flag;
            }
            short cabMajor = dataTableFromPublisher.Rows[0].IsNull("CabMajor") ? (short)0 : (short)dataTableFromPublisher.Rows[0]["CabMajor"];
            short cabMinor = dataTableFromPublisher.Rows[0].IsNull("CabMinor") ? (short)0 : (short)dataTableFromPublisher.Rows[0]["CabMinor"];
            short cabBuild = dataTableFromPublisher.Rows[0].IsNull("CabBuild") ? (short)0 : (short)dataTableFromPublisher.Rows[0]["CabBuild"];
            if (cabMajor == 0 && cabMinor == 0 && cabBuild == 0)
            {
                return flag;
            }
            if (cabMajor != 0 || cabMinor != 0 || cabBuild != 0)
            {
                flag = true;
            }
            this._cabMajor = cabMajor;
            this._cabMinor = cabMinor;
            this._cabBuild = cabBuild;
            this._cabRevision = cabRevision;
            this._istMdeFuerDieserGeraeteDefeniert = flag;
            return flag;
        }


        /// <summary>
        /// IF EXISTS keeps the query from failing when the setup table is absent. In that case the
        /// bare SELECT NULL result has no ID column, so the check below returns false.
        /// </summary>
        private bool istVersionExist()
        {
            bool flag = false;
            string sql = " IF EXISTS (SELECT dbo.sysobjects.name AS Name FROM dbo.sysobjects WHERE (dbo.sysobjects.name = 'abaMdeGeraeteSetup')) BEGIN SELECT TOP(1) ID FROM abaMdeGeraeteSetup WHERE  CabMajor = " + this._cabMajor + " AND CabMinor = " + this._cabMinor + " AND CabBuild = " + this._cabBuild + " AND CabRevision = " + this._cabRevision + " END ELSE SELECT NULL;";
            System.Data.DataTable dataTableFromPublisher = this._dbManager.GetDataTableFromPublisher(sql, "abaMdeGeraeteSetup");
            if (dataTableFromPublisher != null && dataTableFromPublisher.Rows.Count > 0 && dataTableFromPublisher.Rows[0].Table.Columns.Contains("ID"))
            {
                flag = true;
            }
            return flag;
        }

        /// <summary>
        /// The row filter keeps entries valid today: GueltigVon is on or before today and
        /// GueltigBis is today or later, or GueltigBis is null. In SQL Server, DESC ordering puts
        /// NULL GueltigBis last, so an open-ended entry is picked only when no dated entry is
        /// currently valid. Among equal dates, the highest version wins.
        /// </summary>
        private bool istAndereVersionExist()
        {
            bool flag = false;
            System.Reflection.AssemblyName name = System.Reflection.Assembly.GetExecutingAssembly().GetName();
            string sql = " IF EXISTS (SELECT dbo.sysobjects.name AS Name FROM dbo.sysobjects WHERE (dbo.sysobjects.name = 'abaMdeGeraeteSetup')) BEGIN SELECT TOP(1) ID, CabMajor, CabMinor, CabBuild, CabRevision, GueltigBis FROM abaMdeGeraeteSetup WHERE  (GueltigVon <= CONVERT(DATE, GETDATE()) AND (GueltigBis >= CONVERT(DATE, GETDATE())) OR GueltigBis IS NULL) ORDER BY GueltigBis DESC, CabMajor DESC, CabMinor DESC, CabBuild DESC, CabRevision DESC END ELSE SELECT NULL;";
            System.Data.DataTable dataTableFromPublisher = this._dbManager.GetDataTableFromPublisher(sql, "abaMdeGeraeteSetup");
            if (dataTableFromPublisher != null && dataTableFromPublisher.Rows.Count > 0 && dataTableFromPublisher.Rows[0].Table.Columns.Contains("ID"))
            {
                System.Data.DataRow row = dataTableFromPublisher.Rows[0];
                short cabMajor = row.IsNull("CabMajor") ? (short)0 : (short)row["CabMajor"];
                short cabMinor = row.IsNull("CabMinor") ? (short)0 : (short)row["CabMinor"];
                short cabBuild = row.IsNull("CabBuild") ? (short)0 : (short)row["CabBuild"];
                short cabRevision = row.IsNull("CabRevision") ? (short)0 : (short)row["CabRevision"];
                if (dataTableFromPublisher.Rows[0].IsNull("GueltigBis"))
                {
                    if (cabMajor > name.Version.Major || (cabMajor == name.Version.Major && (cabMinor > name.Version.Minor || (cabMinor == name.Version.Minor && (cabBuild > name.Version.Build || (cabBuild == name.Version.Build && cabRevision > name.Version.Revision))))))
                    {
                        flag = true;
                    }
                }
                else if (cabMajor != name.Version.Major || cabMinor != name.Version.Minor || cabBuild != name.Version.Build || cabRevision != name.Version.Revision)
                {
                    flag = true;
                }
            }
            return flag;
        }

        /// <summary>
        /// It returns without copying when the source file or \FlashDisk is missing.
        /// </summary>
        private void copyFile2FlashDisk(string fileName)
        {
            if (!System.IO.File.Exists(fileName))
            {
                return;
            }
            if (!System.IO.Directory.Exists("\\FlashDisk"))
            {
                return;
            }
            if (!System.IO.Directory.Exists("\\FlashDisk\\CAB"))
            {
                System.IO.Directory.CreateDirectory("\\FlashDisk\\CAB");
            }
            // Every file whose lowercased path contains "belege" is deleted first, because
            // File.Copy without overwrite would throw if the target already existed.
            foreach (string file in System.IO.Directory.GetFiles("\\FlashDisk\\CAB"))
            {
                string lower = file.ToLower();
                if (lower.IndexOf("belege") != -1 && System.IO.File.Exists(lower))
                {
                    System.IO.File.Delete(lower);
                }
            }
            string str = System.IO.Path.Combine("\\FlashDisk\\CAB", fileName);
            System.IO.File.Copy(fileName, str);
        }

        /// <summary>
        /// It uses the same validity filter and ordering as istAndereVersionExist, so it picks the
        /// entry that method judged. A null table, no rows or a null CabFile leave
        /// RunMDEInstelroLixE unchanged.
        /// </summary>
        private void downloadCAB(string fileName)
        {
            System.Reflection.AssemblyName name = System.Reflection.Assembly.GetExecutingAssembly().GetName();
            string sqlSelect = "SELECT TOP(1) CabFile FROM abaMdeGeraeteSetup WHERE  (GueltigVon <= CONVERT(DATE, GETDATE()) AND (GueltigBis >= CONVERT(DATE, GETDATE())) OR GueltigBis IS NULL) ORDER BY GueltigBis DESC, CabMajor DESC, CabMinor DESC, CabBuild DESC, CabRevision DESC";
            System.Data.DataTable dataTableFromPublisher = null;
            dataTableFromPublisher = this._dbManager.GetDataTableFromPublisher(sqlSelect, "abaMdeGeraeteSetup");
            if (dataTableFromPublisher == null)
            {
                return;
            }
            if (dataTableFromPublisher.Rows.Count == 0)
            {
                return;
            }
            if (dataTableFromPublisher.Rows[0].IsNull("CabFile"))
            {
                return;
            }
            byte[] bytes = (byte[])dataTableFromPublisher.Rows[0]["CabFile"];
            UpdateMDE.RunMDEInstelroLixE = this.writeFile(fileName, bytes);
        }

        private void downloadCABFuerDieserGeraet(string fileName)
        {
            // The version must match exactly. If several rows carry that version, the one with the
            // highest ID is taken.
            string sqlSelect = "SELECT TOP(1) CabFile FROM abaMdeGeraeteSetup WHERE  CabMajor = " + this._cabMajor + " AND CabMinor = " + this._cabMinor + " AND CabBuild = " + this._cabBuild + " AND CabRevision = " + this._cabRevision + " ORDER BY ID DESC";
            System.Data.DataTable dataTableFromPublisher = null;
            dataTableFromPublisher = this._dbManager.GetDataTableFromPublisher(sqlSelect, "abaMdeGeraeteSetup");
            if (dataTableFromPublisher == null)
            {
                return;
            }
            if (dataTableFromPublisher.Rows.Count == 0)
            {
                return;
            }
            if (dataTableFromPublisher.Rows[0].IsNull("CabFile"))
            {
                return;
            }
            byte[] bytes = (byte[])dataTableFromPublisher.Rows[0]["CabFile"];
            UpdateMDE.RunMDEInstelroLixE = this.writeFile(fileName, bytes);
        }

        /// <summary>
        /// It writes into the root directory and returns false only when opening or writing the
        /// stream throws.
        /// </summary>
        private bool writeFile(string fileName, byte[] bytes)
        {
            string Directory = "\\";
            if (!Directory.EndsWith("\\"))
            {
                Directory = Directory + "\\";
            }
            string filename = System.IO.Path.Combine(Directory, fileName);
            // The old file is removed because FileMode.CreateNew throws when the file already
            // exists. This delete is outside the try, so a failure here is not turned into false.
            if (System.IO.File.Exists(filename))
            {
                System.IO.File.Delete(filename);
            }
            bool flag = true;
            try
            {
                using (System.IO.FileStream fileStream = new System.IO.FileStream(filename, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write))
                {
                    fileStream.Write(bytes, 0, bytes.Length);
                    fileStream.Close();
                }
            }
            catch
            {
                flag = false;
            }
            return flag;
        }

        /// <summary>
        /// It returns silently when the cab or "MDE Install.exe" in the current directory is
        /// missing. Only the installer path is passed on; the cab path is used solely for the
        /// existence check.
        /// </summary>
        public static void RunInstaller(string cabFileNameAndPath)
        {
            if (!System.IO.File.Exists(cabFileNameAndPath))
            {
                return;
            }
            string CurrentDirectory = Konfigurator.GetCurrentDirectory();
            if (!CurrentDirectory.EndsWith("\\"))
            {
                CurrentDirectory = CurrentDirectory + "\\";
            }
            string installerPfad = CurrentDirectory + "MDE Install.exe";
            if (!System.IO.File.Exists(installerPfad))
            {
                return;
            }
            belnetor.MDE.Device.App.InstallCAB.execute(installerPfad);
        }
    }
    public class SortWrapper
    {
        internal System.Windows.Forms.ListViewItem sortItem;
        internal int sortColumn;

        public SortWrapper(System.Windows.Forms.ListViewItem Item, int iColumn)
        {
            this.sortItem = Item;
            this.sortColumn = iColumn;
        }

        public string Text
        {
            get
            {
                // An index past the item's subitem count throws here.
                return this.sortItem.SubItems[this.sortColumn].Text;
            }
        }

        public class SortComparer : System.Collections.IComparer
        {
            private bool ascending;

            public SortComparer(bool asc)
            {
                this.ascending = asc;
            }

            /// <summary>
            /// Both arguments must be SortWrapper instances, or the cast throws. The comparison is
            /// a culture-sensitive string comparison, so numbers sort as text: in ascending order
            /// "10" comes before "9". Descending order negates the result.
            /// </summary>
            public int Compare(object x, object y)
            {
                SortWrapper sortWrapper1 = (SortWrapper)x;
                SortWrapper sortWrapper2 = (SortWrapper)y;
                string Text1 = sortWrapper1.sortItem.SubItems[sortWrapper1.sortColumn].Text;
                string Text2 = sortWrapper2.sortItem.SubItems[sortWrapper2.sortColumn].Text;
                return Text1.CompareTo(Text2) * (this.ascending ? 1 : -1);
            }
        }
    }
}
