/*
 * Holds the inventory count list (a KHKIVBelege row) that the device works on for the current
 * Mandant, and lets the user pick one in a list dialog or load one by its ID. LoadIVBelege and
 * LoadIVBeleg both reset the state with Clear and end in InitIVBEleg, which fills the internal
 * fields and sets IsInitialize. The storage place queries read MandantID, ZaehllisteID and Jahr
 * from those fields, so they rely on a list having been loaded first. The constructor probes once
 * whether the USER_MDEInventurmethode column exists, and that flag decides whether the column is
 * read from each row.
 */
using belnetor.MDE.Shared;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public class KHKIVBeleg
    {
        private DBManager _dbManager;
        private Mandant _mandant;
        private Tools _tools;
        internal string Zaehlliste = string.Empty;
        internal short Jahr;
        internal short MandantID;
        internal bool IstVerbucht;
        internal int ZaehllisteID;
        internal short USER_MDEInventurmethode;
        /// <summary>
        /// Set once by the constructor's probe and never refreshed, so it holds for the whole life
        /// of the instance.
        /// </summary>
        internal bool IstUserMDEInventurmethodeExist;
        /// <summary>
        /// True only after InitIVBEleg has run; Clear resets it, so a cancelled dialog or a list ID
        /// with no open match leaves it false.
        /// </summary>
        internal bool IsInitialize;

        public KHKIVBeleg(DBManager dbManager, Mandant Mandant, Tools Tools)
        {
            _dbManager = dbManager;
            _mandant = Mandant;
            _tools = Tools;
            // Runs the column probe before any row is read, because LoadIVBeleg and
            // GetItem2SIVBeleg only touch USER_MDEInventurmethode when the flag is set.
            this.istUserMDEInventurmethodeExist();
        }

        /// <summary>
        /// Clears first, so cancelling the selection dialog leaves the instance uninitialised and
        /// not holding the previous list.
        /// </summary>
        internal void LoadIVBelege(string filter)
        {
            this.Clear();
            this.OpenKHKIVBelegeAuswahlForm(filter);
        }

        internal void LoadIVBeleg(int zaehllisteID)
        {
            this.Clear();
            // Only lists of the session's Mandant that are not yet booked match, with a NULL
            // IstVerbucht counted as 0, so IstVerbucht is passed as false further down.
            string query = "SELECT * FROM KHKIVBelege WHERE Mandant = " + this._mandant.MandantID + " AND zaehllisteID = " + zaehllisteID + " AND COALESCE(IstVerbucht, 0) = 0 ";
            DataTable dataTable = _dbManager.GetDataTable(query, "KHKIVBelege");
            if (dataTable == null)
                return;
            if (dataTable.Rows.Count == 0)
                return;
            DataRow dataRow = dataTable.Rows[0];
            string zaehlliste = string.Empty;
            short jahr = (short)0;
            short mandantID = (short)0;
            short user_MDEInventurmethode = (short)0;
            // The parameter is overwritten with the stored value, and only the first returned row
            // is used.
            zaehllisteID = dataRow["ZaehllisteID"] == DBNull.Value ? 0 : (int)dataRow["ZaehllisteID"];
            zaehlliste = dataRow["Zaehlliste"] == DBNull.Value ? string.Empty : (string)dataRow["Zaehlliste"];
            jahr = dataRow["Jahr"] == DBNull.Value ? (short)0 : (short)dataRow["Jahr"];
            mandantID = dataRow["Mandant"] == DBNull.Value ? (short)0 : (short)dataRow["Mandant"];
            if (this.IstUserMDEInventurmethodeExist)
                user_MDEInventurmethode = dataRow["USER_MDEInventurmethode"] == DBNull.Value ? (short)0 : (short)dataRow["USER_MDEInventurmethode"];
            this.InitIVBEleg(zaehlliste, jahr, mandantID, false, zaehllisteID, user_MDEInventurmethode);
        }

        internal void InitIVBEleg(
          string zaehlliste,
          short jahr,
          short mandantID,
          bool istVerbucht,
          int zaehllisteID,
          short user_MDEInventurmethode)
        {
            this.Zaehlliste = zaehlliste;
            this.Jahr = jahr;
            this.MandantID = mandantID;
            this.IstVerbucht = istVerbucht;
            this.ZaehllisteID = zaehllisteID;
            this.USER_MDEInventurmethode = user_MDEInventurmethode;
            this.IsInitialize = true;
        }

        /// <summary>
        /// Uses the loaded list's Mandant, list ID and year, so it answers false for any place
        /// while no list is loaded and all three are 0.
        /// </summary>
        internal bool IstLagerInIVLagerplatzeExistiert(int PlatzID)
        {
            bool flag = false;
            string query = "SELECT PlatzID FROM abaMdeIVLagerplaetze WHERE Mandant = " + this.MandantID + " AND ZaehllisteID = " + this.ZaehllisteID + " AND Jahr = " + this.Jahr + " AND PlatzID = " + PlatzID;
            DataTable dataTable = _dbManager.GetDataTable(query, "abaMdeIVLagerplaetze");
            if (dataTable.Rows.Count > 0)
                flag = true;
            dataTable.Dispose();
            return flag;
        }

        public List<Structurs.Lager> ReadLagerZuZaehlliste(int zaehllisteID, Lager lager)
        {
            // Although abaMdeIVLagerplaetze is LEFT JOINed, the WHERE clause tests its columns, so
            // only places with a row there for this list and Mandant come back, ordered by place
            // ID and storage code.
            string query = "SELECT KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager FROM KHKLagerplaetze INNER JOIN KHKLagerorte ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) LEFT JOIN abaMdeIVLagerplaetze ON (abaMdeIVLagerplaetze.PlatzID = KHKLagerplaetze.PlatzID AND abaMdeIVLagerplaetze.Mandant = KHKLagerplaetze.Mandant) WHERE abaMdeIVLagerplaetze.Mandant = " + this.MandantID + " AND abaMdeIVLagerplaetze.ZaehllisteID = " + zaehllisteID + " ORDER BY KHKLagerplaetze.PlatzID, KHKLagerplaetze.Lagerkennung";
            DataTable table = _dbManager.GetDataTable(query, "KHKLagerplaetze");
            return lager.Getlagercollection(table);
        }

        private void OpenKHKIVBelegeAuswahlForm(string filter)
        {
            frmAuswahl frmIVBeleg = new frmAuswahl();
            // The list shows one visible column; the ID, year and Mandant columns have width 0 and
            // only carry data that InitIVBeleg reads back from the selected item.
            frmIVBeleg.Text = Strings.String("*", 31).String;
            frmIVBeleg.lstView.View = View.Details;
            frmIVBeleg.lstView.CheckBoxes = false;
            frmIVBeleg.lstView.FullRowSelect = true;
            // The font scales with the configured factor, for example a factor of 1.25 gives 15
            // point.
            float num = 12f * this._dbManager.Konfiguration.Settings.Form_Scale_Factor;
            frmIVBeleg.lstView.Font = new System.Drawing.Font("Tahoma", num, System.Drawing.FontStyle.Bold);
            ColumnHeader columnHeader1 = new ColumnHeader();
            columnHeader1.Text = "listeID";
            columnHeader1.TextAlign = HorizontalAlignment.Left;
            columnHeader1.Width = 0;
            frmIVBeleg.lstView.Columns.Add(columnHeader1);
            ColumnHeader columnHeader2 = new ColumnHeader();
            columnHeader2.Text = Strings.String("*", 337).String;
            columnHeader2.TextAlign = HorizontalAlignment.Left;
            // Width is 226 times the scale factor, rounded to whole pixels, for example 226 × 1.5
            // = 339.
            columnHeader2.Width = (int)Decimal.Round(new Decimal(226) * (Decimal)(float)this._dbManager.Konfiguration.Settings.Form_Scale_Factor, 0);
            frmIVBeleg.lstView.Columns.Add(columnHeader2);
            ColumnHeader columnHeader3 = new ColumnHeader();
            columnHeader3.Text = "Jahr";
            columnHeader3.TextAlign = HorizontalAlignment.Left;
            columnHeader3.Width = 0;
            frmIVBeleg.lstView.Columns.Add(columnHeader3);
            ColumnHeader columnHeader4 = new ColumnHeader();
            columnHeader4.Text = "Mandant";
            columnHeader4.TextAlign = HorizontalAlignment.Left;
            columnHeader4.Width = 0;
            frmIVBeleg.lstView.Columns.Add(columnHeader4);
            this.loadAuswahlForm(filter, frmIVBeleg);
            Application.DoEvents();
            bool flag;
            // The dialog reopens while the user confirms an odd index, which is always one of the
            // blank spacer rows that loadAuswahlForm puts after each list.
            do
            {
                flag = false;
                frmIVBeleg.ShowDialog();
                if (frmIVBeleg.DialogResult == DialogResult.OK && frmIVBeleg.lstView.SelectedIndices.Count > 0)
                {
                    int selectedIndex = frmIVBeleg.lstView.SelectedIndices[0];
                    if (!this.IsEven(selectedIndex))
                    {
                        flag = true;
                        Messages.ZeigeMeldung(407);
                    }
                }
            }
            while (flag);
            // Confirming with nothing selected only shows the message and leaves the instance
            // cleared; any result other than OK returns without loading.
            if (frmIVBeleg.DialogResult == DialogResult.OK && frmIVBeleg.lstView.SelectedIndices.Count == 0)
            {
                Messages.ZeigeMeldung(407);
            }
            else
            {
                if (frmIVBeleg.DialogResult != DialogResult.OK)
                    return;
                this.InitIVBeleg(frmIVBeleg);
            }
        }

        /// <summary>
        /// Tests the lowest bit, so 0, 2, 4 count as even and pick real list rows.
        /// </summary>
        private bool IsEven(int x) => (x & 1) == 0;

        private void InitIVBeleg(frmAuswahl frmIVBelegeAuswahl)
        {
            string zaehlliste = string.Empty;
            short jahr;
            short mandantID;
            int zaehllisteID;
            short user_MDEInventurmethode = (short)0;
            // Only a single selection is read back; the ID, year, Mandant and method come from the
            // item text and sub-items 2 to 4, which GetItem2SIVBeleg wrote as numbers.
            if (frmIVBelegeAuswahl.lstView.SelectedIndices.Count > 1 || frmIVBelegeAuswahl.lstView.SelectedIndices.Count == 0)
                return;
            int selectedIndex = frmIVBelegeAuswahl.lstView.SelectedIndices[0];
            zaehllisteID = int.Parse(frmIVBelegeAuswahl.lstView.Items[selectedIndex].Text);
            zaehlliste = frmIVBelegeAuswahl.lstView.Items[selectedIndex].SubItems[1].Text;
            jahr = short.Parse(frmIVBelegeAuswahl.lstView.Items[selectedIndex].SubItems[2].Text);
            mandantID = short.Parse(frmIVBelegeAuswahl.lstView.Items[selectedIndex].SubItems[3].Text);
            user_MDEInventurmethode = short.Parse(frmIVBelegeAuswahl.lstView.Items[selectedIndex].SubItems[4].Text);
            this.InitIVBEleg(zaehlliste, jahr, mandantID, false, zaehllisteID, user_MDEInventurmethode);
        }

        private void loadAuswahlForm(string filter, frmAuswahl frmIVBelegeAuswahl)
        {
            // Setting 1018 can replace the default query; its value is used as a format string
            // with {0} replaced by the Mandant ID.
            Structurs.Grundlage grundlage1 = this._tools.Grundlage(1018);
            string str;
            if (grundlage1.Exist)
            {
                Structurs.Grundlage grundlage2 = this._tools.Grundlage(1018);
                str = string.Format(grundlage2.Wert, this._mandant.MandantID);
            }
            else
                str = "SELECT * FROM KHKIVBelege WHERE Mandant = " + this._mandant.MandantID + " AND COALESCE(IstVerbucht, 0) = 0 ";
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // The caller's filter is appended after a space, so it must continue the WHERE clause
            // or add an ORDER BY.
            DataTable dataTable = _dbManager.GetDataTable(str + " " + filter, "KHKIVBelege");
            for (int index = 0; index < dataTable.Rows.Count; ++index)
            {
                DataRow dataRow = dataTable.Rows[index];
                ListViewItem itemIvBeleg = this.GetItem2SIVBeleg(dataRow);
                frmIVBelegeAuswahl.lstView.Items.Add(itemIvBeleg);
                // Each list is followed by a blank row with text "0", which is why only even
                // indices are accepted as selections.
                ListViewItem itemIvBelegLehr = this.GetItem2SIVBelegLehr();
                frmIVBelegeAuswahl.lstView.Items.Add(itemIvBelegLehr);
            }
            dataTable.Dispose();
            dataTable = (DataTable)null;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        private ListViewItem GetItem2SIVBeleg(DataRow dr)
        {
            string zaehlliste = string.Empty;
            short jahr;
            short mandantID;
            short num = 0;
            ListViewItem itemIvBeleg = new ListViewItem();
            int zaehllisteId = dr["ZaehllisteID"] == DBNull.Value ? 0 : (int)dr["ZaehllisteID"];
            zaehlliste = dr["Zaehlliste"] == DBNull.Value ? string.Empty : (string)dr["Zaehlliste"];
            jahr = dr["Jahr"] == DBNull.Value ? (short)0 : (short)dr["Jahr"];
            mandantID = dr["Mandant"] == DBNull.Value ? (short)0 : (short)dr["Mandant"];
            if (this.IstUserMDEInventurmethodeExist)
                num = dr["USER_MDEInventurmethode"] == DBNull.Value ? (short)0 : (short)dr["USER_MDEInventurmethode"];
            itemIvBeleg.Text = zaehllisteId.ToString();
            itemIvBeleg.SubItems.Add(zaehlliste);
            itemIvBeleg.SubItems.Add(jahr.ToString());
            itemIvBeleg.SubItems.Add(mandantID.ToString());
            itemIvBeleg.SubItems.Add(num.ToString());
            return itemIvBeleg;
        }

        private ListViewItem GetItem2SIVBelegLehr()
        {
            ListViewItem itemIvBelegLehr = new ListViewItem();
            itemIvBelegLehr.Text = "0";
            itemIvBelegLehr.SubItems.Add("");
            itemIvBelegLehr.SubItems.Add("");
            itemIvBelegLehr.SubItems.Add("");
            itemIvBelegLehr.SubItems.Add("");
            return itemIvBelegLehr;
        }

        /// <summary>
        /// Resets the list identity and IsInitialize but keeps IstVerbucht and
        /// USER_MDEInventurmethode from the previous load.
        /// </summary>
        internal void Clear()
        {
            this.Zaehlliste = string.Empty;
            this.Jahr = (short)0;
            this.MandantID = (short)0;
            this.ZaehllisteID = 0;
            this.IsInitialize = false;
        }

        private bool istUserMDEInventurmethodeExist()
        {
            // Comparing with NULL is never true in standard SQL, so the query returns no rows and
            // only shows whether the column can be selected.
            string query = "SELECT USER_MDEInventurmethode FROM KHKIVBelege WHERE Mandant = NULL";
            DataTable dataTableFromCe = _dbManager.getDataTableFromCE(query, "KHKIVBelege");
            // A null table clears the flag and an empty table sets it; a table with rows leaves
            // the flag unchanged.
            if (dataTableFromCe == null)
                this.IstUserMDEInventurmethodeExist = false;
            else if (dataTableFromCe != null && dataTableFromCe.Rows.Count == 0)
                this.IstUserMDEInventurmethodeExist = true;
            return this.IstUserMDEInventurmethodeExist;
        }
    }
}
