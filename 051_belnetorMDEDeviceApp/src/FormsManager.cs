/*
 * Drives the device's login dialog and the document-type picker. ShowAnmelden opens the database
 * connection when the configured file exists, fills the Mandant and Erfasser combo boxes from the
 * engine, restores the last saved selections, checks the device and then shows the dialog modally.
 * ShowBelegartenList fills a list form from a SQL query and shows it again and again until a real
 * entry is picked. Both rely on the shared Engine's configurator and database manager.
 */
using belnetor.MDE.Shared;
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    internal class FormsManager
    {
        private Engine _engine;

        public FormsManager(Engine engine)
        {
            _engine = engine;
        }

        public void ShowAnmelden()
        {
            frmAnmelden frm = new frmAnmelden(_engine);

            // The path goes into the text box only when the file exists; later steps test that
            // text, not the file, to decide whether to query the database.
            if (System.IO.File.Exists(_engine._konfigurator.DataBasePath))
            {
                frm.txtAnmeldungDBPath.Text = _engine._konfigurator.DataBasePath;
                _engine._dbManager.OpenConnectionCE();
            }
            else
            {
                frm.txtAnmeldungDBPath.Text = "";
            }

            // This must run before loadLastDeviceSettings, which can only select items already
            // loaded here.
            loadErfasserAndMandanten(frm);
            loadLastDeviceSettings(frm);
            Application.DoEvents();

            frm.Text = "belnetor MDE";
            // Check if the software is of Nature of "TEST".
            if (Konfigurator.IstTestVersion)
            {
                MessageBox.Show("Achtung Beta-Version!", "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }

            // Test versions skip this check, so they run on unsupported devices; otherwise message
            // 5120 is shown and the application exits before the dialog opens.
            if (!_engine._konfigurator.IsDviceSupported() && !Konfigurator.IstTestVersion)
            {
                Messages.ZeigeMeldung(5120);
                Application.Exit();
                return;
            }

            if (frm.txtAnmeldungDBPath.Text != string.Empty)
            {
                _engine._dbManager.LoadConfigFromDB();
            }

            frm.ShowDialog();
        }

        private void loadErfasserAndMandanten(frmAnmelden frm)
        {
            frm.cboAnmeldungMandant.Items.Clear();
            frm.cboAnmeldungErfasser.Items.Clear();

            Cursor.Current = Cursors.WaitCursor;
            // A non-empty path is written back to the configurator before the engine reads the
            // lists below.
            if (!frm.txtAnmeldungDBPath.Text.Equals(""))
            {
                _engine._konfigurator.DataBasePath = frm.txtAnmeldungDBPath.Text;
            }

            if (!frm.txtAnmeldungDBPath.Text.Equals(""))
            {
                List<short> mandanten = _engine.GetMandantenList();

                for (int i = 0; i < mandanten.Count; i++)
                {
                    frm.cboAnmeldungMandant.Items.Add(mandanten[i]);
                }

                List<string> erfasser = _engine.GetBenutzersList();

                for (int i = 0; i < erfasser.Count; i++)
                {
                    frm.cboAnmeldungErfasser.Items.Add(erfasser[i]);
                }
            }

            // This entry is added even without a database, so the Erfasser combo is never empty
            // and index 0 below always exists.
            frm.cboAnmeldungErfasser.Items.Add(Strings.String("*", 39).String);

            if (frm.cboAnmeldungMandant.Items.Count > 0)
            {
                frm.cboAnmeldungMandant.SelectedIndex = 0;
            }
            if (frm.cboAnmeldungErfasser.Items.Count > 0)
            {
                frm.cboAnmeldungErfasser.SelectedIndex = 0;
            }
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Items are matched by their ToString text: a Mandant item holding short 3 matches a saved
        /// Mandant of "3". When nothing matches, the index-0 selection from
        /// loadErfasserAndMandanten stays.
        /// </summary>
        private void loadLastDeviceSettings(frmAnmelden frm)
        {
            int belegjahr = _engine._konfigurator.Settings.BelegJahr;
            string mandant = _engine._konfigurator.Settings.Mandant;
            string erfasser = _engine._konfigurator.Settings.Erfasser;

            for (int i = 0; i < frm.cboAnmeldungMandant.Items.Count; i++)
            {
                if (frm.cboAnmeldungMandant.Items[i].ToString() == mandant)
                {
                    frm.cboAnmeldungMandant.SelectedIndex = i;
                    break;
                }
            }

            for (int i = 0; i < frm.cboAnmeldungErfasser.Items.Count; i++)
            {
                if (frm.cboAnmeldungErfasser.Items[i].ToString() == erfasser)
                {
                    frm.cboAnmeldungErfasser.SelectedIndex = i;
                    break;
                }
            }
        }

        public void ShowBelegarten()
        { }

        //return a code
        public string ShowBelegartenList(string qury)
        {
            string code = string.Empty;

            List<string> codes = new List<string>();
            frmBelegartenList frm = new frmBelegartenList(_engine._dbManager, qury);
            codes = fillBelegartenForm(qury, frm);

            bool showagain = false;
            do
            {
                showagain = false;
                frm.ShowDialog();
                int index = frm.lstBelegarten.SelectedIndex;
                // No selection (-1) reopens the dialog.
                if (index == -1)
                {
                    showagain = true;
                }
                else
                {
                    if (index >= 0)
                    {
                        code = codes[index];
                        // Odd rows are blank spacers whose code is empty, so picking one also
                        // reopens the dialog.
                        if (code == string.Empty)
                        {
                            showagain = true;
                        }
                    }
                }
            }
            while (showagain && codes.Count > 0);

            return code;
        }

        /// <summary>
        /// Each result row adds two entries to both lists: for rows (A, "Alpha") and (B, "Beta")
        /// the codes are A, "", B, "" and the list shows Alpha, blank, Beta, blank, so list index
        /// and code index stay aligned.
        /// </summary>
        private List<string> fillBelegartenForm(string sql, frmBelegartenList frm)
        {
            List<string> retval = new List<string>();
            frm.lstBelegarten.Items.Clear();

            using (SqlCeDataReader dr = _engine._dbManager.ExecuteReader(sql))
            {
                string code = "";
                string bez = "";
                try
                {
                    while (dr.Read())
                    {
                        code = dr.GetString(0);
                        // A null description shows as an empty row, but its code is still kept.
                        bez = dr.IsDBNull(1) ? "" : dr.GetString(1);
                        retval.Add(code);
                        frm.lstBelegarten.Items.Add(bez);
                        retval.Add(string.Empty);
                        frm.lstBelegarten.Items.Add(string.Empty);
                    }
                }
                catch { }
                finally
                {
                    if (!dr.IsClosed)
                    {
                        dr.Close();
                    }
                }
            }

            return retval;
        }
    }
}
