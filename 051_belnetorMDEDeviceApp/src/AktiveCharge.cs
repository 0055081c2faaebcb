/*
 * Keeps one record of the abaAktiveChargen table, which ties a Charge to a Mandant, a workplace
 * and an article between a begin and an end date. It also lets the user choose among several
 * active Charge values. ReadAktiveCharge fills the record through InitAktiveCharge when a matching
 * row exists. InitAktiveCharge sets IsInitialize, and Save needs that flag before it inserts a new
 * row. UpdateEndeDatum2ActiveCharge closes the rows matched by a clause from the caller, stamping
 * the current database time and the configured Erfasser. GetAktiveChargenDialog resolves a list of
 * Charge strings and opens a selection form only when the list holds two or more.
 */
namespace belnetor.MDE.Device.App
{
    using System;


    using System.Data.SqlServerCe;
    using System.Collections;
    using System.Windows.Forms;
    using System.Globalization;


    #region AktiveChargen
    

    public class AktiveCharge
    {
     
        // abaAktiveChargen
        public int Mandant;
        public string Arbeitsplatz;
        public string Artikelnummer;
        public DateTime BeginnDatum;
        public string BeginBearbeiter;
        public DateTime EndeDatum;
        public string EndeBearbeiter;
        public string Charge;
        /// <summary>
        /// Zero stands for none: Save writes NULL for it, and ReadAktiveCharge maps a NULL column
        /// back to 0.
        /// </summary>
        internal long Versandeinheit;
        internal short BelegJahr;

        /// <summary>
        /// Set only by InitAktiveCharge; while it is false, Save returns false without touching the
        /// database.
        /// </summary>
        public bool IsInitialize;
        /// <summary>
        /// A fixed en-US culture formats every date placed into the SQL text, rather than the
        /// device's current culture.
        /// </summary>
        private IFormatProvider _dateFormat;

        private DBManager _dbManager;
        private Tools    _tools;

        #region Constructor

        /// <summary>
        /// Only Mandant and BelegJahr are set here; the record fields keep their defaults and
        /// IsInitialize stays false until InitAktiveCharge runs.
        /// </summary>
        public AktiveCharge(DBManager dbManager, Tools Tools, short mandant, short belegJahr)
        {
            _dbManager= dbManager;
            _tools = Tools;
            Mandant = mandant;
            BelegJahr = belegJahr;
            _dateFormat = new CultureInfo("en-US", true);
        }
        #endregion

        #region InitAktiveCharge
        /// <summary>
        /// Copies every value, overwriting the BelegJahr given to the constructor, and marks the
        /// instance ready for Save.
        /// </summary>
        public void InitAktiveCharge(string arbeitsplatz, string artikelnummer, DateTime beginnDatum, string beginBearbeiter,
                                     DateTime endeDatum, String endeBearbeiter, string charge, long versandeinheit, short belegJahr)
        {
            Arbeitsplatz = arbeitsplatz;
            Artikelnummer = artikelnummer;
            BeginnDatum = beginnDatum;
            BeginBearbeiter = beginBearbeiter;
            EndeDatum = endeDatum;
            EndeBearbeiter = endeBearbeiter;
            Charge = charge;
            Versandeinheit = versandeinheit;
            BelegJahr = belegJahr;
            IsInitialize = true;
        }
        #endregion InitAktiveCharge

        #region ReadAktiveCharge
        /// <summary>
        /// Looks up rows by Mandant, workplace, article and end date, with the end date formatted
        /// with the "d" pattern and _dateFormat. If no row matches, the fields and IsInitialize
        /// keep their previous values.
        /// </summary>
        public void ReadAktiveCharge(string arbeitspaltz, string artikelnummer, DateTime endeDatum)
        {
            SqlCeDataReader myReader;

            //Query
            string myQuery = "SELECT * FROM abaAktiveChargen WHERE " +
            "Mandant = " + Mandant.ToString() + " " +
            "AND Arbeitsplatz = " + Tools.Str2Sql(arbeitspaltz) + " " +
            "AND Artikelnummer = " + Tools.Str2Sql(artikelnummer) + " " +
            "AND EndeDatum = " + Tools.DateTime2SQl(endeDatum, "d", _dateFormat, true);

            try
            {

                using (myReader = _dbManager.ExecuteReader(myQuery))
                {
                    // Only the first row is used. NULL columns become empty strings, a default
                    // DateTime or 0, and Charge is trimmed, so "AB12  " is stored as "AB12".
                    if (myReader.Read())
                        InitAktiveCharge(
                                (myReader["Arbeitsplatz"] == System.DBNull.Value ? string.Empty : (string)myReader["Arbeitsplatz"]),
                                (myReader["Artikelnummer"] == System.DBNull.Value ? string.Empty : (string)myReader["Artikelnummer"]),
                                (myReader["BeginnDatum"] == System.DBNull.Value ? new DateTime() : (DateTime)myReader["BeginnDatum"]),
                                (myReader["BeginnBearbeiter"] == System.DBNull.Value ? string.Empty : (string)myReader["BeginnBearbeiter"]),
                                (myReader["EndeDatum"] == System.DBNull.Value ? new DateTime() : (DateTime)myReader["EndeDatum"]),
                                (myReader["EndeBearbeiter"] == System.DBNull.Value ? string.Empty : (string)myReader["EndeBearbeiter"]),
                                (myReader["Charge"] == System.DBNull.Value ? string.Empty : myReader["Charge"].ToString().Trim()),
                                (myReader["Versandeinheit"] == System.DBNull.Value ? 0 : (long)myReader["Versandeinheit"]),
                                (myReader["BelegJahr"] == System.DBNull.Value ? (short)0 : (short)myReader["BelegJahr"])
                        );

                    if (!myReader.IsClosed) myReader.Close();
                }

            } catch
            {
                // Any failure, including a cast error from an unexpected column type, shows
                // message 5085 and calls Application.Exit instead of rethrowing.
                Messages.ZeigeMeldung(5085, "abaAktiveCharge");
                Application.Exit();
            }
        }
        #endregion

        #region Save
        /// <summary>
        /// Always inserts a new row and never updates an existing one. Exceptions from
        /// ExecuteNonQuery propagate and its return value is ignored, so true only means the call
        /// returned.
        /// </summary>
        public bool Save()
        {
            if (IsInitialize != true) { return false;  }
         
            string myQuery = "INSERT INTO abaAktiveChargen(" +
                "Mandant," +
                "Arbeitsplatz," +
                "Artikelnummer," +
                "BeginnDatum," +
                "BeginnBearbeiter ," +
                "EndeDatum," +
                "EndeBearbeiter," +
                "Charge," +
                "Versandeinheit,"+ 
                "BelegJahr" + 
                ")" +
                " VALUES(" +
                Mandant.ToString() + "," +
                Tools.Str2Sql(Arbeitsplatz) + "," +
                Tools.Str2Sql(Artikelnummer) + "," +
                Tools.DateTime2SQl(BeginnDatum, "d", _dateFormat, true) + "," +
                Tools.Str2Sql(BeginBearbeiter, true) + "," +
                Tools.DateTime2SQl(EndeDatum, "d", _dateFormat, true) + "," +
                Tools.Str2Sql(EndeBearbeiter, true) + "," +
                Tools.Str2Sql(Charge) + "," +
                (Versandeinheit != 0 ? Versandeinheit.ToString() : "NULL") + "," +
                BelegJahr.ToString() + ")";

            _dbManager.ExecuteNonQuery(myQuery);
            
            return true;
        }
        #endregion Save

        /// <summary>
        /// Aktualisieren 
        /// </summary>
        /// <param name="clause">where clause</param>
        public void UpdateEndeDatum2ActiveCharge(string clause) 
        {
            // The clause is appended verbatim after a space, so it must bring its own WHERE
            // keyword; an empty clause leaves the statement with no filter, so every row is
            // updated. EndeDatum gets the database's current time and EndeBearbeiter gets the
            // configured Erfasser.
            string myQuery = "UPDATE abaAktiveChargen SET " +
                            "EndeDatum = GETDATE() " +
                        ",EndeBearbeiter = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + " "
                       + clause;

            //Update Query
            _dbManager.ExecuteNonQuery(myQuery);
        }

        /// <summary>
        /// Frage dem Anwender welche aktive Charge verwendet werden soll 
        /// </summary>
        /// <param name="AktiveCharge"></param>
        /// <param name="AktiveChargen"></param>
        /// <returns></returns>
        public DialogResult GetAktiveChargenDialog(out string AktiveCharge, ArrayList AktiveChargen)
        {
            Int32 ChargeIndex = -1;
            AktiveCharge = String.Empty;

            // An empty list cancels with an empty string, and a single entry is taken without
            // showing any dialog.
            if (AktiveChargen.Count == 0) return DialogResult.Cancel;
            if (AktiveChargen.Count == 1)
            {
                AktiveCharge = (string)AktiveChargen[0];
                return DialogResult.OK;
            }

            // For two or more entries the user picks from a list. With A, B and C and the third
            // row chosen, ChargeIndex is 2 and AktiveCharge becomes C.
            DialogResult myDialogresult = OpenAuswahlForm2AktiveChargen(out ChargeIndex, AktiveChargen);

            // The helper starts ChargeIndex at 0, so any result other than Cancel without a usable
            // selection still yields the first entry.
            if (myDialogresult != DialogResult.Cancel && ChargeIndex > -1)
            {
                AktiveCharge = (string)AktiveChargen[ChargeIndex];
            }
            return myDialogresult;
        }

        /// <summary>
        /// Shows frmAuswahl with one row per entry and returns its DialogResult; ChargeIndex is
        /// read from the selection only when that result is OK.
        /// </summary>
        private DialogResult OpenAuswahlForm2AktiveChargen(out Int32 ChargeIndex, ArrayList AktiveChargen)
        {
            ChargeIndex = 0;
            ListViewItem Item;

            frmAuswahl frmdlgAuswahlChargen = new frmAuswahl();

            // The column header and the window title both come from Strings lookups.
            string myHeader = Strings.String("*", 226).String;
     
            // Form-Eigenschaften Festlegen
            frmdlgAuswahlChargen.Text = Strings.String("*", 66).String;
            frmdlgAuswahlChargen.lstView.View = View.Details;
            frmdlgAuswahlChargen.lstView.CheckBoxes = false;
            frmdlgAuswahlChargen.lstView.FullRowSelect = true;
            frmdlgAuswahlChargen.lstView.Columns.Add(myHeader, -2, HorizontalAlignment.Left);
            // The wait cursor covers the time spent filling the list.
            Cursor.Current = Cursors.WaitCursor;

            // Alle Chargen einlesen und anzeigen
            for (int i = 0; i < AktiveChargen.Count; i++)
            {
                Item = new ListViewItem();
                // Entries must be strings; any other type throws InvalidCastException here.
                Item.Text = (string)AktiveChargen[i];
                frmdlgAuswahlChargen.lstView.Items.Add(Item);
            }

            // Ersten Eintrag markieren
            if (frmdlgAuswahlChargen.lstView.Items.Count > 0)
                frmdlgAuswahlChargen.lstView.Items[0].Selected = true;

            // Cursor zurücksetzen
            Cursor.Current = Cursors.Default;
  
            // Form anzeigen
            frmdlgAuswahlChargen.ShowDialog();
            
            // OK-Button gedrückt
            if (frmdlgAuswahlChargen.DialogResult == DialogResult.OK)
            {
                // With OK and nothing selected, ChargeIndex keeps its initial 0.
                if (frmdlgAuswahlChargen.lstView.SelectedIndices.Count > 0)
                {
                    // Index auslesen    
                    ChargeIndex = frmdlgAuswahlChargen.lstView.SelectedIndices[0];
                }
            }
            return frmdlgAuswahlChargen.DialogResult;
        }

        

    }
    #endregion AktiveChargen

}
