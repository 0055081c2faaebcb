/*
 * Holds one selected group, a number in Gruppe and a text in Bezeichnung, from the abaMdeGruppen
 * rows that have a fixed Typ and the mandant given at construction. Read looks up one group by its
 * number. OpenAuswahlForm fills a list dialog with all matching groups and copies the row the user
 * picks into the same two fields. A failed lookup, a cancelled dialog, or anything other than
 * exactly one selected row resets the fields to 0 and an empty string. ErrorCount goes up each
 * time the list loads no rows.
 */
namespace belnetor.MDE.Device.App
{
    using System;
    using System.Data;
    using System.Windows.Forms;
    using belnetor.MDE.Shared;
    using System.Data.SqlServerCe;

    public class Sperrgruende
    {
        /// <summary>
        /// Gruppe 0 with an empty Bezeichnung is the value the methods below leave behind whenever
        /// nothing was found or chosen.
        /// </summary>
        internal int  Gruppe;
        internal string Bezeichnung;

        private DBManager _dbManager;
        private Tools _tools;
        private short _mandantID;
        /// <summary>
        /// Only LoadAuswahlForm increments this, once per load that returns no rows, and nothing in
        /// this class resets it.
        /// </summary>
        internal int ErrorCount;

        public Sperrgruende(DBManager dbManager, Tools tools, short mandantID)
        {
            _dbManager = dbManager;
            _tools = tools;
            _mandantID = mandantID;
            Gruppe = 0;
            Bezeichnung = "";
        }

        public void Read(int gruppe)
        {
            var query = "SELECT Gruppe,Bezeichnung FROM abaMdeGruppen " +
                               "WHERE Typ = " + 250203802.ToString() + " " +
                               "AND Mandant = " + _mandantID.ToString() + " " +
                               "AND Gruppe = " + gruppe.ToString();

            // Sperrgruende lesen...
            DataTable dtSperrgruende = _dbManager.GetDataTable(query, "abaMdeGruppen");
            // The fields are cleared before the result is checked, so a lookup with no hit does
            // not keep the previous selection.
            Gruppe = 0;
            Bezeichnung = string.Empty;
            if (((dtSperrgruende != null) && (dtSperrgruende.Rows.Count > 0)))
            {
                // Gruppe is copied from the argument, not from the row. A NULL Bezeichnung becomes
                // an empty string.
                Gruppe = gruppe;
                Bezeichnung = dtSperrgruende.Rows[0].IsNull("Bezeichnung") ? string.Empty : (string)dtSperrgruende.Rows[0]["Bezeichnung"];
            }
        }

        public void OpenAuswahlForm(System.Drawing.Point formLocation)
        {
            // Sperrgruende anzeigen...
            var frmSperrgruendeAuswahl = new frmAuswahl();
            frmSperrgruendeAuswahl.Text = Strings.String("*", 27).String;
            frmSperrgruendeAuswahl.lstView.View = View.Details;
            frmSperrgruendeAuswahl.lstView.CheckBoxes = false;
            frmSperrgruendeAuswahl.lstView.FullRowSelect = true;
            var cHeader = new ColumnHeader();
            cHeader.Text = Strings.String("*", 341).String; //nummer
            cHeader.TextAlign = HorizontalAlignment.Left;
            // In a WinForms ListView, a width of -2 sizes the column to fit its header text.
            cHeader.Width = -2;
            frmSperrgruendeAuswahl.lstView.Columns.Add(cHeader);

            ColumnHeader cHeader2 = new ColumnHeader();
            cHeader2.Text = Strings.String("*", 195).String; //bezeichnung
            cHeader2.TextAlign = HorizontalAlignment.Left;
            cHeader2.Width = -2;
            frmSperrgruendeAuswahl.lstView.Columns.Add(cHeader2);

            // The list is filled before ShowDialog, because the modal call blocks until the user
            // closes the form.
            LoadAuswahlForm(frmSperrgruendeAuswahl);
            frmSperrgruendeAuswahl.ShowDialog();

            if (frmSperrgruendeAuswahl.DialogResult == DialogResult.OK)
            {
                if ((frmSperrgruendeAuswahl.lstView.SelectedIndices.Count > 1) || (frmSperrgruendeAuswahl.lstView.SelectedIndices.Count == 0))
                {
                    Gruppe = 0;
                    Bezeichnung = "";
                    return;
                }

                // This is reached only with an OK result and exactly one selected row.
                LoadSperrgruendeDaten(frmSperrgruendeAuswahl);
                return;
            }

            // Any result other than OK, such as cancelling or closing the form, clears the
            // selection.
            Gruppe = 0;
            Bezeichnung = "";
        }

        private void LoadSperrgruendeDaten(frmAuswahl frmSperrgruendeAuswahl)
        {
            if ((frmSperrgruendeAuswahl.lstView.SelectedIndices.Count > 1) || (frmSperrgruendeAuswahl.lstView.SelectedIndices.Count == 0))
            {
                Gruppe = 0;
                Bezeichnung = "";
                return;
            }

            int intSelectedListNumber = frmSperrgruendeAuswahl.lstView.SelectedIndices[0];
            // Column 0 holds the group number as text and SubItems[1] holds the description, in
            // the order GetItem2Sperrgruende adds them.
            Gruppe = int.Parse(frmSperrgruendeAuswahl.lstView.Items[intSelectedListNumber].Text);
            Bezeichnung = frmSperrgruendeAuswahl.lstView.Items[intSelectedListNumber].SubItems[1].Text;
        }

        private void LoadAuswahlForm(frmAuswahl frmSperrgruendeAuswahl)
        {
            string strSQL;
            ListViewItem item;
            int row = 0;

            Cursor.Current = Cursors.WaitCursor;
            strSQL = GetQuery2Sperrgruende();
            Cursor.Current = Cursors.Default;

            // Read data in SQL CE
            try
            {
                // The using block disposes the reader even when reading fails. The catch below
                // replaces any such failure with a generic exception carrying a fixed message.
                using (SqlCeDataReader dr = _dbManager.ExecuteReader(strSQL))
                {
                    while (dr.Read())
                    {
                        item = GetItem2Sperrgruende(dr);
                        frmSperrgruendeAuswahl.lstView.Items.Add(item);
                        row++;
                    }
                    if (!dr.IsClosed) dr.Close();
                }
            }
            catch
            {
                throw new Exception("Fehler bei initialisierung Sperrgruende!\nabaMdeGruppen");
            }

            Cursor.Current = Cursors.Default;
            // row counts the items that were added. When it is zero, a message is shown and
            // ErrorCount is raised, but OpenAuswahlForm still opens the empty list afterwards.
            if (row == 0)
            {
                Messages.ZeigeMeldung(5050);
                ErrorCount++;
            }
        }

        /// <summary>
        /// The filter is the same as in Read but without the Gruppe condition, and ORDER BY makes
        /// the list ascend by group number.
        /// </summary>
        private string GetQuery2Sperrgruende()
        {
            var cQry = "SELECT Gruppe,Bezeichnung FROM abaMdeGruppen" +
            " WHERE Typ = " + 250203802.ToString() +
            " AND Mandant = " + _mandantID.ToString() +
            " ORDER BY Gruppe";
            return cQry;
        }

        private ListViewItem GetItem2Sperrgruende(SqlCeDataReader dr)
        {
            string strGruppe;
            string strBezeichnung;
            var item = new ListViewItem();

            // NULL columns are turned into empty strings, so every list item has text and a second
            // column.
            strGruppe = dr["Gruppe"] == DBNull.Value ? string.Empty : (string)dr["Gruppe"];
            item.Text = strGruppe;

            strBezeichnung = dr["Bezeichnung"] == DBNull.Value ? string.Empty : (string)dr["Bezeichnung"];
            item.SubItems.Add(strBezeichnung);

            return item;
        }
    }
}
