/*
 * Holds one production workplace row of the current Mandant from KHKPpsArbeitsplaetze and lets the
 * user pick one on the device. GetArbeitsplatzDialog asks for a term and a search mode. It then
 * either loads one workplace directly by its number or queries matching rows by Matchcode. Several
 * hits go to a list dialog, and a single hit is loaded by its number. Every loading path ends in
 * ReadArbeitsplatz, which resets the fields and fills them through InitArbeitsplatz only when a
 * row is found, so callers check IsInitialize to know whether a workplace is loaded.
 */
using System;
using System.Data;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public class Arbeitsplatz
    {
        #region Variablen

        /// <summary>
        /// Mandant filters every query of this class; it is set once by the constructor and kept
        /// across Reset.
        /// </summary>
        public Int16 Mandant = 0;
        public string Arbeitsplatznummer;
        public string Bezeichnung1;
        public string Bezeichnung2;
        public string Matchcode;
        /// <summary>
        /// Matchcode1 to Matchcode6 are neither filled by InitArbeitsplatz nor cleared by Reset.
        /// </summary>
        public string Matchcode1;
        public string Matchcode2;
        public string Matchcode3;
        public string Matchcode4;
        public string Matchcode5;
        public string Matchcode6;
        #endregion

        /// <summary>
        /// True only after InitArbeitsplatz has run since the last Reset; GetArbeitsplatzDialog
        /// uses it to tell whether a direct lookup by number found a row.
        /// </summary>
        public bool IsInitialize = false;

        DBManager _dbManager;
        Tools _tools;


        public Arbeitsplatz(DBManager dbManager, Tools Tools, Int16 mandant)
        {
            _dbManager = dbManager;
            _tools = Tools;

            this.Mandant = mandant;
        }

        /// <summary>
        /// Copies the given values into the fields and marks the object as loaded without any
        /// database check, so any caller passing values makes IsInitialize true.
        /// </summary>
        public void InitArbeitsplatz(string arbeitsplatz,
                                     string bezeichnung1,
                                     string bezeichnung2,
                                     string matchcode)
        {
            this.Arbeitsplatznummer = arbeitsplatz;
            this.Bezeichnung1 = bezeichnung1;
            this.Bezeichnung2 = bezeichnung2;
            this.Matchcode = matchcode;

            this.IsInitialize = true;
        }

        /// <summary>
        /// Clears the four loaded fields to empty strings, not null, and marks the object as not
        /// loaded; Mandant stays as it is.
        /// </summary>
        public void Reset()
        {
            this.Arbeitsplatznummer = "";
            this.Bezeichnung1 = "";
            this.Bezeichnung2 = "";
            this.Matchcode = "";
            this.IsInitialize = false;
        }

        /// <summary>
        /// Loads one workplace by exact number within this Mandant. Reset runs first, so when the
        /// query returns null or no row, the object ends up empty with IsInitialize false instead
        /// of keeping an earlier workplace.
        /// </summary>
        public void ReadArbeitsplatz(string Arbeitsplatznummer)
        {
            string SQL = string.Empty;
            Reset();

            DataTable rs = null;

            // The number passes through Tools.Str2Sql before it is concatenated into the
            // statement; if several rows match, only the first one is used.
            SQL = "SELECT " + 
                  "Arbeitsplatznummer,Bezeichnung1,Bezeichnung2,Matchcode " +
                  "FROM KHKPpsArbeitsplaetze WHERE " +
                  "Mandant = " + this.Mandant.ToString() + " AND " +
                  "Arbeitsplatznummer = " + Tools.Str2Sql(Arbeitsplatznummer);

            rs = _dbManager.GetDataTableFromPublisher(SQL, "KHKPpsArbeitsplaetze");

            string _bez1 = string.Empty;
            string _bez2 = string.Empty;
            string _matchcode = string.Empty;
            bool flagFunc = false;

            if (rs != null)
            {
                if (rs.Rows.Count > 0)
                {
                    
                    // NULL columns become empty strings, so the string fields never hold null
                    // after a successful read.
                    _bez1 = (rs.Rows[0].IsNull("Bezeichnung1") == true) ? "" : (string)rs.Rows[0]["Bezeichnung1"];
                    _bez2 = (rs.Rows[0].IsNull("Bezeichnung2") == true) ? "" : (string)rs.Rows[0]["Bezeichnung2"];
                    _matchcode = (rs.Rows[0].IsNull("Matchcode") == true) ? "" : (string)rs.Rows[0]["Matchcode"];
                    flagFunc = true;
                }
            }

            if (!flagFunc)
            {                
                return;
            }
            
            // The number that was passed in is stored, not the Arbeitsplatznummer column value.
            InitArbeitsplatz(Arbeitsplatznummer, _bez1, _bez2, _matchcode);
        }

        /// <summary>
        /// Returns Cancel at once when the input form is cancelled. Otherwise it returns the input
        /// form's result, which is replaced by the list dialog's result when more than one row was
        /// found. The chosen workplace shows in the fields, so check IsInitialize after the call.
        /// </summary>
        internal DialogResult GetArbeitsplatzDialog(string textVorschlag)
        {
            frmInput frmInputBox;
            DialogResult dlgResult;
            string selectedTerm = string.Empty;

            DataTable rs = null;

            Cursor.Current = Cursors.WaitCursor;
            frmInputBox = new frmInput();
            Cursor.Current = Cursors.Default;

            frmInputBox.lblInfo.Text = "Bedingung";

            frmInputBox.Text = "Arbeitsplatz Auswahl";

            frmInputBox.lblInfo2.Text = "Bereich";
            frmInputBox.lblInfo2.Visible = true;

            frmInputBox.rbt1.Text = "Arbeitsplatznummer";
            frmInputBox.rbt1.Visible = true;
            frmInputBox.rbt1.Checked = true;

            frmInputBox.rbt2.Text = "Matchcode";
            frmInputBox.rbt2.Visible = true;

            frmInputBox.rbt3.Text = "";
            frmInputBox.rbt3.Visible = false;

            // A non-empty suggestion is prefilled and selected so that typing replaces it.
            if (textVorschlag != null && textVorschlag != string.Empty)
            {
                frmInputBox.txtEingabe.Text = textVorschlag;
                frmInputBox.txtEingabe.SelectAll();
            }
            else
                frmInputBox.txtEingabe.Text = "";            

            frmInputBox.ShowDialog();
            dlgResult = frmInputBox.DialogResult;
            if (dlgResult == DialogResult.Cancel)
                return dlgResult;

            selectedTerm = frmInputBox.ReturnValue;
            // Reset before searching so that IsInitialize afterwards reflects only this search.
            this.Reset();
            // An empty term lists all workplaces of the Mandant, whichever mode is checked.
            if (selectedTerm == "")
            {
                Cursor.Current = Cursors.WaitCursor;
                rs = this.GetArbeitsplaetzeByMatchcode("%");
                Cursor.Current = Cursors.Default;
                
            }
            else if (frmInputBox.rbt1.Checked)
            {
                // Search by number reads the row directly and leaves rs null, so success shows
                // only in IsInitialize.
                Cursor.Current = Cursors.WaitCursor;
                this.ReadArbeitsplatz(selectedTerm);
                Cursor.Current = Cursors.Default;
            }
            else if (frmInputBox.rbt2.Checked)
            {
                // Asterisks become SQL wildcards and a trailing % makes this a prefix match. For
                // example, the input AB*1 turns into AB%1%, which matches any Matchcode that
                // starts with AB and has a 1 somewhere after it.
                selectedTerm = selectedTerm.Replace("*", "%");
                selectedTerm = selectedTerm + "%";

                Cursor.Current = Cursors.WaitCursor;
                rs = this.GetArbeitsplaetzeByMatchcode(selectedTerm);
                Cursor.Current = Cursors.Default;
                
            }



            // Here nothing was loaded and no list exists: the direct lookup found no row, or the
            // query returned null. Message 5091 is shown with the term stripped of % signs. Yes
            // falls back to the full list of the Mandant, and message 5092 follows if that list is
            // null or empty as well.
            if (this.IsInitialize == false && rs == null)
            {
                if (Messages.ZeigeMeldung(5091, selectedTerm.Replace("%","")) == DialogResult.Yes)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    rs = this.GetArbeitsplaetzeByMatchcode("%");
                    Cursor.Current = Cursors.Default;

                    if (rs == null)
                    {
                        Messages.ZeigeMeldung(5092);
                    }
                    else if (rs != null)
                    {
                        if (rs.Rows.Count == 0)
                        {
                            Messages.ZeigeMeldung(5092);
                        }
                    }
                }
            }
            else if (this.IsInitialize == false && rs != null)
            {
                // A matchcode search that returned an empty table gets the same offer of the full
                // list.
                if (rs.Rows.Count == 0)
                {
                    if (Messages.ZeigeMeldung(5091, selectedTerm.Replace("%", "")) == DialogResult.Yes)
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        rs = this.GetArbeitsplaetzeByMatchcode("%");
                        Cursor.Current = Cursors.Default;

                        if (rs == null)
                        {
                            Messages.ZeigeMeldung(5092);
                        }
                        else if (rs != null)
                        {
                            if (rs.Rows.Count == 0)
                            {
                                Messages.ZeigeMeldung(5092);
                            }
                        }
                    }
                }
            }

            frmInputBox.txtEingabe.Text = string.Empty;

            // More than one row opens the selection list, whose result replaces the returned
            // value; the list dialog itself loads the chosen workplace.
            if (rs != null)
            {
                if (rs.Rows.Count > 1)
                    dlgResult = this.LoadArbeitsplaetze2Dialog(rs);
            }

            if (rs != null)
            {
                // Exactly one row is loaded without asking; a NULL number becomes an empty string,
                // which then finds nothing. With zero rows nothing is loaded and IsInitialize
                // stays false.
                if (rs.Rows.Count == 1)
                {
                    String arbeitsplatz = (rs.Rows[0].IsNull("Arbeitsplatznummer") == true) ? string.Empty : (string)rs.Rows[0]["Arbeitsplatznummer"];
                    this.ReadArbeitsplatz(arbeitsplatz);
                }
            }

            return dlgResult;
        }

        /// <summary>
        /// Returns Arbeitsplatznummer and Matchcode for the Mandant, ordered by Matchcode. The
        /// pattern % or an empty string drops the LIKE condition, so both return all rows; any
        /// other pattern is matched with LIKE as given.
        /// </summary>
        private DataTable GetArbeitsplaetzeByMatchcode(string matchcode)
        {
            string SQL = string.Empty;

            if (matchcode != "%" && matchcode != string.Empty)
                SQL = "SELECT Arbeitsplatznummer,Matchcode FROM KHKPpsArbeitsplaetze WHERE Mandant = " + this.Mandant.ToString() + " AND Matchcode LIKE " + Tools.Str2Sql(matchcode) + " ORDER BY Matchcode";
            else
                SQL = "SELECT Arbeitsplatznummer,Matchcode FROM KHKPpsArbeitsplaetze WHERE Mandant = " + this.Mandant.ToString() + " ORDER BY Matchcode";

            DataTable rs = null;
            rs = _dbManager.GetDataTableFromPublisher(SQL, "KHKPpsArbeitsplaetze");

            return rs;
        }

        /// <summary>
        /// Shows the rows in a two-column list and, on OK with a row selected, loads that workplace
        /// by the number in its first column. Reset runs after the dialog closes, so cancelling or
        /// confirming without a selection leaves the object empty.
        /// </summary>
        private DialogResult LoadArbeitsplaetze2Dialog(DataTable KHKPpsArbeitsplaetze)
        {
            string selectedTerm = string.Empty; ;

            System.Windows.Forms.ListViewItem item;

            frmAuswahl frmArbeitsplatzAuswahl = new frmAuswahl();
            Tools.ScaleWidth(frmArbeitsplatzAuswahl, 100);
            Tools.ScaleWidth(frmArbeitsplatzAuswahl, 130);
            frmArbeitsplatzAuswahl.Text = "Arbeitsplatze";
            frmArbeitsplatzAuswahl.lstView.View = View.Details;
            frmArbeitsplatzAuswahl.lstView.CheckBoxes = false;
            frmArbeitsplatzAuswahl.lstView.FullRowSelect = true;

            // A width of -2 sizes each column to fit its header.
            frmArbeitsplatzAuswahl.lstView.Columns.Add("Arbeitsplatz", -2, HorizontalAlignment.Left);
            frmArbeitsplatzAuswahl.lstView.Columns.Add("Matchcode", -2, HorizontalAlignment.Left);

            
            Cursor.Current = Cursors.WaitCursor;
            this.LoadAuswahlForm2Arbeitsplatze(frmArbeitsplatzAuswahl, KHKPpsArbeitsplaetze);
            Cursor.Current = Cursors.Default;

            
            frmArbeitsplatzAuswahl.ShowDialog();


            int intIndex = 0;
            this.Reset();

            if (frmArbeitsplatzAuswahl.DialogResult == DialogResult.OK)
            {
                if (frmArbeitsplatzAuswahl.lstView.SelectedIndices.Count != 0)
                {
                    intIndex = frmArbeitsplatzAuswahl.lstView.SelectedIndices[0];

                    item = frmArbeitsplatzAuswahl.lstView.Items[intIndex];

                    selectedTerm = item.Text;

                    Cursor.Current = Cursors.WaitCursor;
                    this.ReadArbeitsplatz(selectedTerm);
                    Cursor.Current = Cursors.Default;                    
                }
            }

            return frmArbeitsplatzAuswahl.DialogResult;
        }

        /// <summary>
        /// Adds one list item per row in table order; an empty table adds nothing, and rows whose
        /// columns fail to convert are skipped.
        /// </summary>
        private void LoadAuswahlForm2Arbeitsplatze(frmAuswahl frmArbeitsplatzAuswahl, DataTable KHKPpsArbeitsplaetze)
        {
            if (KHKPpsArbeitsplaetze.Rows.Count == 0)
                return;

            System.Windows.Forms.ListViewItem item = new System.Windows.Forms.ListViewItem();

            for (int i = 0; i < KHKPpsArbeitsplaetze.Rows.Count; i++)
            {
                DataRow dr = KHKPpsArbeitsplaetze.Rows[i];

                item = this.GetItem2Arbeitsplaetz(dr);

                // dump empty items
                if (item != null)
                    frmArbeitsplatzAuswahl.lstView.Items.Add(item);
            }

        }

        /// <summary>
        /// Builds an item whose text is the workplace number, which LoadArbeitsplaetze2Dialog later
        /// reads back, and whose first sub-item is the Matchcode. If a column cannot be cast to
        /// string, message 5092 is shown with the table name and null is returned.
        /// </summary>
        private System.Windows.Forms.ListViewItem GetItem2Arbeitsplaetz(DataRow dr)
        {
            string _arbeitsplatznummer = string.Empty;
            string _matchcode = string.Empty;


            System.Windows.Forms.ListViewItem item = new System.Windows.Forms.ListViewItem();
            try
            {
                _arbeitsplatznummer = (dr.IsNull("Arbeitsplatznummer") == true) ? string.Empty : (string)dr["Arbeitsplatznummer"];
                _matchcode = (dr.IsNull("Matchcode") == true) ? string.Empty : (string)dr["Matchcode"];

                item.Text = _arbeitsplatznummer;
                item.SubItems.Add(_matchcode);
            }
            catch
            {
                Messages.ZeigeMeldung(5092, "KHKPpsArbeitsplaetze");
                return null;
            }

            return item;

        }
    
    }
}
