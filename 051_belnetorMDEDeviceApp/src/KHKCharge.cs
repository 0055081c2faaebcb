/*
 * Holds one batch record (Charge) of an article and variant for the current Mandant, filled from a
 * DataRow, from a KHKChargen query or from a preloaded stock DataSet, and written back through a
 * stored procedure. The two selection dialogs fill an frmAuswahl list view from the database or
 * from KhkChargenBestandDS, show it modally and load the chosen row into this instance. Reset
 * clears the base fields and IsInitialize before each read or selection. Save does nothing until
 * an InitCharge overload has set IsInitialize. DBManager.MitRueckverfolgbarkeit decides whether
 * the USER_ and status columns are queried.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlServerCe;

using static belnetor.MDE.Device.App.Structurs;
using FreigabeStatus = belnetor.MDE.Device.App.Enumerations.FreigabeStatus;

namespace belnetor.MDE.Device.App
{	
	#region CChargen
	/// <summary>
	/// Klasse KHKCharge
	/// </summary>
	public class KHKCharge
	{
		#region Eigenschaften

		private DBManager _dbManager;
		private Mandant _mandant;
		private IFormatProvider _dateFormat;
		private Tools _tools;

        /// <summary>
        /// Reset does not clear these two fields or the other USER_ fields, so a value from an
        /// earlier load stays until a later load sets it again.
        /// </summary>
        public string USER_MaschinenNr = String.Empty;
        public string USER_ChargeExtern = String.Empty;

        #endregion // Eigenschaften

        #region Member

		// MandantenId
		public short MandantID;
		public string Artikel;
		public int AuspraegungID;
		public string Charge;
		public string Langtext;
		public DateTime Verfallsdatum;
		public bool IsInitialize;
        public bool IsNewCharge;
        /// <summary>
        /// When a caller sets this, its first table replaces the database as the source for
        /// ReadChargeFromDS and GetChargeDialog; that table must have the columns Charge,
        /// Verfallsdatum, Menge and kurzbezeichnung, while abaFreigabeStatus and the USER_ columns
        /// are optional.
        /// </summary>
        public DataSet KhkChargenBestandDS = null;

		// Felder aus KHKChargen
		public int USER_FaBelID;
		/// <summary>
		/// Reset sets this to Ungeprueft; GetFreigabeStatusBezeichnung turns it into a display
		/// name.
		/// </summary>
		public FreigabeStatus abaFreigabeStatus;
		public short USER_Sperrgrund;
		public DateTime USER_AuslieferterminHersteller;
		public DateTime USER_AuslieferterminZentrallager;
		public DateTime USER_AuslieferterminVerkaufsstelle; 
        		
		#endregion // Member

		#region Konstruktor/Destruktor
		/// <summary>
		/// MandantID is copied once from the Mandant and is added to every KHKChargen query and to
		/// Save, so one instance only ever works inside that Mandant.
		/// </summary>
		public KHKCharge(DBManager dbManager, Mandant mandant)
		{
			this._dbManager = dbManager;
			this._mandant = mandant;
			this.MandantID = mandant.MandantID;
			this._dateFormat = new System.Globalization.CultureInfo("en-US", true);
			this._tools = new Tools(this._dbManager, this.MandantID);

			// Starts from the empty state: no article, date DateTime(0), IsInitialize false.
			this.Reset();
		}
        
		#endregion // Konstruktor/Destruktor

		#region Methoden

		#region Init

		/// <summary>
		/// Sets the fields straight from the arguments and marks the instance as initialized so
		/// Save will run; the delivery dates and USER_ChargeExtern are not touched. faBelID is a
		/// short that is widened into the int field.
		/// </summary>
		public void InitCharge(string artikel, int auspraegungID, string charge, string langtext, DateTime verfallsdatum, short faBelID, FreigabeStatus freigabestatus, string maschinenNr, short sperrgrund, bool istNeueCharge)
		{
			Artikel = artikel;
			AuspraegungID = auspraegungID;
			Charge = charge;
            Langtext = langtext;
			Verfallsdatum = verfallsdatum;
			IsInitialize = true;
			IsNewCharge = true;

			USER_FaBelID = faBelID;
            abaFreigabeStatus = freigabestatus;
			USER_MaschinenNr = maschinenNr;
			USER_Sperrgrund = sperrgrund;
            // Being the last assignment, this decides IsNewCharge, so the earlier true never
            // survives the call.
            IsNewCharge = istNeueCharge;
		}

		/// <summary>
		/// A null row leaves the instance unchanged. Charge and Verfallsdatum must exist as
		/// columns; every other column is optional, and a missing column leaves its field at the
		/// previous value. A DBNull maps to 0, empty, Ungeprueft or DateTime(0).
		/// </summary>
		public void InitCharge(DataRow dr)
		{
			if(dr == null)
				return;

			// Prefers an Artikel column and falls back to Artikelnummer; with neither, Artikel
			// keeps its old value.
			if(dr.Table.Columns.Contains("Artikel"))
				Artikel = (string)dr["Artikel"];
			else if(dr.Table.Columns.Contains("Artikelnummer"))
				Artikel = (string)dr["Artikelnummer"];
			// Trims padding, so "B17   " becomes "B17"; a DBNull gives an empty string through
			// ToString.
			Charge = dr["Charge"].ToString().Trim();
			Langtext = "";
			// A missing date becomes DateTime(0), the value Validate reports as absent.
			Verfallsdatum = dr.IsNull("Verfallsdatum") ? new DateTime(0) : (DateTime)dr["Verfallsdatum"];

			if(dr.Table.Columns.Contains("AuspraegungID"))
				AuspraegungID =  (int)dr["AuspraegungID"];

			if(dr.Table.Columns.Contains("USER_FaBelID"))
				USER_FaBelID = (!dr.IsNull("USER_FaBelID")) ? (int)dr["USER_FaBelID"] : 0;

			if(dr.Table.Columns.Contains("abaFreigabeStatus"))
				abaFreigabeStatus = (!dr.IsNull("abaFreigabeStatus")) ? (FreigabeStatus)dr["abaFreigabeStatus"] : FreigabeStatus.Ungeprueft;

			if(dr.Table.Columns.Contains("USER_MaschinenNr"))
				USER_MaschinenNr = (!dr.IsNull("USER_MaschinenNr")) ? (string)dr["USER_MaschinenNr"] : String.Empty;

			if(dr.Table.Columns.Contains("USER_AuslieferterminHersteller"))
				USER_AuslieferterminHersteller = (!dr.IsNull("USER_AuslieferterminHersteller")) ? (DateTime)dr["USER_AuslieferterminHersteller"] : new DateTime(0);

			if(dr.Table.Columns.Contains("USER_AuslieferterminZentrallager"))
				USER_AuslieferterminZentrallager = (!dr.IsNull("USER_AuslieferterminZentrallager")) ? (DateTime)dr["USER_AuslieferterminZentrallager"] : new DateTime(0);

			if(dr.Table.Columns.Contains("USER_AuslieferterminVerkaufsstelle"))
				USER_AuslieferterminVerkaufsstelle = (!dr.IsNull("USER_AuslieferterminVerkaufsstelle")) ? (DateTime)dr["USER_AuslieferterminVerkaufsstelle"] : new DateTime(0);

			if (dr.Table.Columns.Contains("USER_Sperrgrund"))
				USER_Sperrgrund = (!dr.IsNull("USER_Sperrgrund")) ? (short)dr["USER_Sperrgrund"] : (short)0;
            
            if (dr.Table.Columns.Contains("USER_ChargeExtern"))
                USER_ChargeExtern = (!dr.IsNull("USER_ChargeExtern")) ? (String)dr["USER_ChargeExtern"] : String.Empty;

			// IsNewCharge is not set on this path, so it keeps whatever value it had.
			IsInitialize = true;
		} 

		#endregion

		/// <summary>
		/// Reset runs first, so when no row matches the instance stays empty with IsInitialize
		/// false and callers must check that flag. Without traceability the query ignores
		/// AuspraegungID and returns a constant 0 for it and only the base columns. Only the first
		/// matching row is used.
		/// </summary>
		public void ReadChargeFromDB(String Artikel, int AuspraegungID, string Charge)
		{
			this.Reset();
			String strSQL;
            if (this._dbManager.MitRueckverfolgbarkeit)
            {
                strSQL = @"SELECT Artikel,AuspraegungID,Charge,Langtext,Verfallsdatum,USER_FaBelID,USER_IstFreigegeben, " +
                              "abaFreigabeStatus,USER_MaschinenNr,USER_AuslieferterminHersteller," +
                              "USER_AuslieferterminZentrallager,USER_AuslieferterminVerkaufsstelle, " +
                              "USER_Sperrgrund, USER_ChargeExtern " +
                           "FROM KHKChargen " +
                           " WHERE " + 
                                " Artikel = " + Tools.Str2Sql(Artikel, true) + " " +
                                "AND AuspraegungID = " + AuspraegungID.ToString() + " " +
                                "AND Charge  = " + Tools.Str2Sql(Charge, true) + " " +
                                "AND Mandant = " + this.MandantID.ToString();
            }
            else
            {
                strSQL = @"SELECT Artikel, 0 as AuspraegungID, Charge, Langtext, Verfallsdatum " +
                           "FROM KHKChargen " +
                           " WHERE " + 
                                " Artikel = " + Tools.Str2Sql(Artikel, true) + " " +
                                "AND Charge  = " + Tools.Str2Sql(Charge, true) + " " +
                                "AND Mandant = " + this.MandantID.ToString();
            }
			
			// A null table or no rows returns with the reset state from above.
			DataTable dt = this._dbManager.GetDataTable(strSQL, "KHKChargen");
			if(dt == null)
				return;

			if(dt.Rows.Count == 0)
				return;

			// Artikeldaten
			this.InitCharge(Artikel,
				(int)dt.Rows[0]["AuspraegungID"],
				Charge,
                dt.Rows[0].IsNull("Langtext") ? "" : (string)dt.Rows[0]["Langtext"],
				dt.Rows[0].IsNull("Verfallsdatum") ? (Convert.ToDateTime("0001-01-01")) :(DateTime)dt.Rows[0]["Verfallsdatum"],
                0, 
                FreigabeStatus.Freigegeben,
                "",
                0,
                false);

            // Mit Rückverfolgbarkeit
            if (this._dbManager.MitRueckverfolgbarkeit)
            {
                // Only this branch reads the USER_ columns, which the non-traceability query does
                // not select; a NULL status becomes Ungeprueft and overrides the Freigegeben
                // default above.
                this.USER_FaBelID = dt.Rows[0].IsNull("USER_FaBelID") ? 0 : (int)dt.Rows[0]["USER_FaBelID"];
                this.abaFreigabeStatus = dt.Rows[0].IsNull("abaFreigabeStatus") ? FreigabeStatus.Ungeprueft : (FreigabeStatus)dt.Rows[0]["abaFreigabeStatus"];
                this.USER_MaschinenNr = dt.Rows[0].IsNull("USER_MaschinenNr") ? "" : (string)dt.Rows[0]["USER_MaschinenNr"];

                this.USER_AuslieferterminHersteller = dt.Rows[0].IsNull("USER_AuslieferterminHersteller") ? (Convert.ToDateTime("0001-01-01")) : (DateTime)dt.Rows[0]["USER_AuslieferterminHersteller"];
                this.USER_AuslieferterminZentrallager = dt.Rows[0].IsNull("USER_AuslieferterminZentrallager") ? (Convert.ToDateTime("0001-01-01")) : (DateTime)dt.Rows[0]["USER_AuslieferterminZentrallager"];
                this.USER_AuslieferterminVerkaufsstelle = dt.Rows[0].IsNull("USER_AuslieferterminVerkaufsstelle") ? (Convert.ToDateTime("0001-01-01")) : (DateTime)dt.Rows[0]["USER_AuslieferterminVerkaufsstelle"];
				this.USER_Sperrgrund = dt.Rows[0].IsNull("USER_Sperrgrund") ? (short)0 : (short)dt.Rows[0]["USER_Sperrgrund"];
            
                this.USER_ChargeExtern = dt.Rows[0].IsNull("USER_ChargeExtern") ? "" : (string)dt.Rows[0]["USER_ChargeExtern"];
            }
		}

		/// <summary>
		/// Looks up a charge in the preloaded stock table without a database query. Reset runs
		/// first, so a missing DataSet, no tables or no match leave the instance empty.
		/// </summary>
		public void ReadChargeFromDS(string charge)
		{
			this.Reset();
			if(this.KhkChargenBestandDS == null)
				return;

			if(this.KhkChargenBestandDS.Tables.Count == 0)
				return;
	
			DataTable dt = this.KhkChargenBestandDS.Tables[0];
		    // The filter is set on the table's shared DefaultView and stays in place after return;
		    // Rows indexing, which GetChargeDialog uses, is not affected by it.
		    dt.DefaultView.RowFilter = "Charge  = " + Tools.Str2Sql(charge, true);
			// With several matching rows only the first in view order is loaded.
			if(dt.DefaultView.Count > 0)
				this.InitCharge(dt.DefaultView[0].Row);
		}

		/// <summary>
		/// Returns the selected charge number, or an empty string on cancel or no selection. In
		/// both outcomes the instance is reset, and after a selection it holds the chosen record.
		/// The list comes from KhkChargenBestandDS when set, otherwise from the database.
		/// </summary>
		public String GetChargeDialog(String artikelnummer, int auspraegungID)
		{
			String retVal = String.Empty;

			frmAuswahl frmChargenAuswahl = new App.frmAuswahl();
			frmChargenAuswahl.Text = Tools.Str2Sql(artikelnummer);

			// lstView initialseisieren
			frmChargenAuswahl.lstView.View = System.Windows.Forms.View.Details;
			frmChargenAuswahl.lstView.CheckBoxes = false;
			frmChargenAuswahl.lstView.FullRowSelect = true;

			// Spalte Chargennummer
			String sChargen = Strings.String("*", 66).String;
			// This first column gets width 0 and shows the item Text, the charge key, so the key
			// is hidden and the next column shows the same charge number visibly.
			frmChargenAuswahl.lstView.Columns.Add(sChargen, 0, System.Windows.Forms.HorizontalAlignment.Left);

			System.Windows.Forms.ColumnHeader spaltechargennr = new System.Windows.Forms.ColumnHeader();
			spaltechargennr.Text = sChargen;
			spaltechargennr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			// A width of -2 lets the ListView size the column to its header text.
			spaltechargennr.Width = -2;
			frmChargenAuswahl.lstView.Columns.Add(spaltechargennr);

			System.Windows.Forms.ColumnHeader ersteller = new System.Windows.Forms.ColumnHeader();
			ersteller.Text = Strings.String("*", 118).String;
			ersteller.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			ersteller.Width = -2;
			frmChargenAuswahl.lstView.Columns.Add(ersteller);
			// Chargen füllen
			
			// Optimiert, falls möglich aus DS nur die Chargen holen
			if(this.KhkChargenBestandDS == null)
			{
				Cursor.Current = Cursors.WaitCursor;
				LoadAuswahlForm2Charge(frmChargenAuswahl, artikelnummer, auspraegungID);
				Cursor.Current = Cursors.Default;
			}
			else
			{
				// The stock table path adds two columns for the quantity and storage place
				// subitems that the DataSet loader appends.
				ersteller = new System.Windows.Forms.ColumnHeader();
				ersteller.Text = Strings.String("*", 60).String;
				ersteller.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
				ersteller.Width = -2;
				frmChargenAuswahl.lstView.Columns.Add(ersteller);

				ersteller = new System.Windows.Forms.ColumnHeader();
				ersteller.Text = Strings.String("*", 281).String;
				ersteller.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
				ersteller.Width = -2;
				frmChargenAuswahl.lstView.Columns.Add(ersteller);

				Cursor.Current = Cursors.WaitCursor;
				LoadAuswahlForm2Charge(frmChargenAuswahl);
				Cursor.Current = Cursors.Default;
			}

			// Dialogaufruf
			frmChargenAuswahl.ShowDialog();

			// Runs after the dialog closes, so cancel also leaves the instance empty.
			this.Reset();

			if (frmChargenAuswahl.DialogResult == DialogResult.OK && frmChargenAuswahl.lstView.SelectedIndices.Count != 0)
			{
				// Only the first selected row counts.
				int nAuwahl = frmChargenAuswahl.lstView.SelectedIndices[0];

				ListViewItem eintrag = frmChargenAuswahl.lstView.Items[nAuwahl];

				// Key
				retVal = eintrag.Text;
				if(this.KhkChargenBestandDS == null)
				{
					// The database path has only the charge number, so the full record is reloaded
					// by article, variant and charge.
					this.ReadChargeFromDB(artikelnummer, auspraegungID, retVal);
				}
				else
				{
					// The list index equals the row index because the DataSet loader adds exactly
					// one item per row in row order; changing that loader to skip or reorder rows
					// would load the wrong charge here.
					this.InitCharge(this.KhkChargenBestandDS.Tables[0].Rows[nAuwahl]);
				}
			}
			
			return retVal;
		}

		/// <summary>
		/// Maps the four known statuses to fixed names; any other value, such as Unbekannt, yields
		/// an empty string.
		/// </summary>
		public string GetFreigabeStatusBezeichnung()
		{
            string sFreigabe = string.Empty;
			if(this.abaFreigabeStatus == FreigabeStatus.Gesperrt)
            {
                return sFreigabe = "Gesperrt";
            }
			
            if(this.abaFreigabeStatus == FreigabeStatus.Ungeprueft)
            {
                return sFreigabe = "Ungeprueft";
            }
				
            if(this.abaFreigabeStatus == FreigabeStatus.Freigegeben)
            {
                return sFreigabe = "Freigegeben";
            }
			
            if(this.abaFreigabeStatus == FreigabeStatus.Sonderfreigabe)
            {
               return sFreigabe = "Sonderfreigabe";
            }
			
            return sFreigabe;
		}

        /// <summary>
        /// Gets list of charges used on a abaOfficeLine production order
        /// </summary>
        /// <param name="FaBelID">Id of production order</param>
        /// <returns></returns>
        public List<ChargeWareneinsatzStructur> GetChargeWareneinsatz2FA(int FaBelID)
        {
            // Returns the charges booked on a production order. If they span more than one
            // article, every row is returned; otherwise only the first row of the ordered result,
            // the newest by USER_ErstelltDatum and then the highest Charge. An order with no
            // charges gives an empty list.
            List<ChargeWareneinsatzStructur> chargeWareneinsatzStruktur = new List<ChargeWareneinsatzStructur>();
            DataTable dtCharge = null;
            String strSQL_CountTyp = "" +
            "SELECT DISTINCT Artikel " +
            "FROM KHKChargen " +
            "WHERE USER_FaBelID = " + FaBelID.ToString() + " " +
            "AND Mandant = " + this.MandantID.ToString();
            
            String strSQL = "" +
            "SELECT " + 
                "Artikel, AuspraegungID, " +
                "Charge, Verfallsdatum, " +
                "USER_MaschinenNr " +
        	"FROM KHKChargen " +
        	"WHERE USER_FaBelID = " + FaBelID.ToString() + " " +
        	"AND Mandant = " + this.MandantID.ToString() + " " + 
            "ORDER BY USER_ErstelltDatum DESC,Charge DESC, Artikel";

            // Count wenn Typ > 1 dann 2te Auswahlliste anzeigen, ansonsten direkt rückgabe
            if (this._dbManager.GetDataTable(strSQL_CountTyp, "KHKChargen").Rows.Count > 1)
            {
                dtCharge = this._dbManager.GetDataTable(strSQL, "KHKChargen");
                for (int i = 0; dtCharge.Rows.Count > i; i++)
                {
                    ChargeWareneinsatzStructur chargeWareneinsatzstruktur = new ChargeWareneinsatzStructur();

                    chargeWareneinsatzstruktur.Artikelnummer = (string)dtCharge.Rows[i]["Artikel"];
                    chargeWareneinsatzstruktur.AuspraegungID = (int)dtCharge.Rows[i]["AuspraegungID"];
                    chargeWareneinsatzstruktur.Charge = dtCharge.Rows[i]["Charge"].ToString().Trim();
                    chargeWareneinsatzstruktur.FaBelId = FaBelID;
                    chargeWareneinsatzstruktur.Arbeitsplatznummer = (!dtCharge.Rows[i].IsNull("USER_MaschinenNr")) ? (string)dtCharge.Rows[i]["USER_MaschinenNr"] : string.Empty;

                    chargeWareneinsatzStruktur.Add(chargeWareneinsatzstruktur);
                }
            }
            else
            {
                // Example: three rows all for article X give one entry, the newest; two rows for X
                // and one for Y give all three entries in the query order.
                dtCharge = this._dbManager.GetDataTable(strSQL, "KHKChargen");
                if (dtCharge.Rows.Count > 0)
                {
                    ChargeWareneinsatzStructur chargeWareneinsatzstruktur = new ChargeWareneinsatzStructur();

                    chargeWareneinsatzstruktur.Artikelnummer = (string)dtCharge.Rows[0]["Artikel"];
                    chargeWareneinsatzstruktur.AuspraegungID = (int)dtCharge.Rows[0]["AuspraegungID"];
                    chargeWareneinsatzstruktur.Charge = dtCharge.Rows[0]["Charge"].ToString().Trim();
                    chargeWareneinsatzstruktur.FaBelId = FaBelID;
                    chargeWareneinsatzstruktur.Arbeitsplatznummer = (!dtCharge.Rows[0].IsNull("USER_MaschinenNr")) ? (string)dtCharge.Rows[0]["USER_MaschinenNr"] : string.Empty;

                    chargeWareneinsatzStruktur.Add(chargeWareneinsatzstruktur);
                }
            }

            return chargeWareneinsatzStruktur;
        }

		/// <summary>
		/// Shows the charges booked on production order FaBelID, keeps the dialog open until a row
		/// is chosen or it is cancelled, then loads the chosen charge from the database. Returns
		/// the final dialog result; on anything but OK the instance is left reset.
		/// </summary>
		public DialogResult OpenChargeDialog2Fertigungsauftrag(int FaBelID)
		{
			// Dialog erzeugen
			frmAuswahl frmChargenAuswahl = new App.frmAuswahl();
			frmChargenAuswahl.Text = Strings.String("*", 229).String;

			// lstView initialseisieren
			frmChargenAuswahl.lstView.View = System.Windows.Forms.View.Details;
			frmChargenAuswahl.lstView.CheckBoxes = false;
			frmChargenAuswahl.lstView.FullRowSelect = true;

			// Spalte Artikelnummer
			System.Windows.Forms.ColumnHeader spalteartikelnr = new System.Windows.Forms.ColumnHeader();
			spalteartikelnr.Text = Strings.String("*", 8).String;
			spalteartikelnr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			spalteartikelnr.Width = -2;
			frmChargenAuswahl.lstView.Columns.Add(spalteartikelnr);
			
			// Spalte AuspraegungID
			spalteartikelnr = new System.Windows.Forms.ColumnHeader();
			spalteartikelnr.Text = "AuspraegungID";
			spalteartikelnr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			spalteartikelnr.Width = -2;
			frmChargenAuswahl.lstView.Columns.Add(spalteartikelnr);


			// Spalte Chargennummer
			System.Windows.Forms.ColumnHeader spaltechargennr = new System.Windows.Forms.ColumnHeader();
			spaltechargennr.Text = Strings.String("*", 66).String;
			spaltechargennr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			spaltechargennr.Width = -2;
			frmChargenAuswahl.lstView.Columns.Add(spaltechargennr);

			System.Windows.Forms.ColumnHeader ersteller = new System.Windows.Forms.ColumnHeader();
			ersteller.Text = Strings.String("*", 228).String;
			ersteller.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			ersteller.Width = -2;
			frmChargenAuswahl.lstView.Columns.Add(ersteller);

			// Chargen füllen
			Cursor.Current = Cursors.WaitCursor;
			LoadAuswahlForm2FertigungsAuftrag(frmChargenAuswahl, FaBelID);
			Cursor.Current = Cursors.Default;

			// Dialog anzeigen
			bool dlg_canceled;
			// OK with no row selected shows message 5128 and reopens the dialog, so after the loop
			// OK always comes with a selection.
			do
			{
				dlg_canceled = false;
				frmChargenAuswahl.ShowDialog();
				if(frmChargenAuswahl.DialogResult == DialogResult.OK)
					if(frmChargenAuswahl.lstView.SelectedIndices.Count == 0)
					{
						Messages.ZeigeMeldung(5128);
						dlg_canceled = true;
					}
			}
			while(dlg_canceled);
				
				
			// Ergebnis holen
			this.Reset();
			if (frmChargenAuswahl.DialogResult == DialogResult.OK && frmChargenAuswahl.lstView.SelectedIndices.Count != 0)
			{
				int nAuwahl = frmChargenAuswahl.lstView.SelectedIndices[0];

				ListViewItem eintrag = frmChargenAuswahl.lstView.Items[nAuwahl];
				// Key
				String valArtikel = eintrag.Text;
				// Subitem 1 holds the AuspraegungID and subitem 2 the charge, matching the order
				// GetItem2FertigungsAuftrag adds them; changing that layout breaks this parse.
				int valAuspraegungID = int.Parse(eintrag.SubItems[1].Text);
				String valCharge = eintrag.SubItems[2].Text;

				this.ReadChargeFromDB(valArtikel, valAuspraegungID, valCharge);
			}

			return frmChargenAuswahl.DialogResult;
		}

		/// <summary>
		/// Only Verfallsdatum equal to DateTime(0) makes the result false. An empty or null Charge
		/// adds a message line but leaves the result true. Each problem adds one line ending in
		/// "\n" to meldungString.
		/// </summary>
		public bool Validate(out string meldungString)
		{
			Constanten constans = new Constanten();

			meldungString = String.Empty;
			bool bRetValue = true;

			// maxDatum holds new DateTime(0), the value Reset and the loaders use for no date.
			DateTime maxDatum = new DateTime(0);

			if(Charge == null ||Charge == "")
				meldungString = Strings.String("*", 66).String + "\n";

			if(Verfallsdatum == maxDatum)
			{
                meldungString += Strings.String("*", 67).String + "\n";
				bRetValue = false;
			}
			return bRetValue;
		}

		/// <summary>
		/// Returns false without touching the database when no InitCharge overload has run. With a
		/// null transaction it opens one on the local connection and commits or rolls it back
		/// itself; with a caller's transaction, commit and rollback are left to the caller.
		/// </summary>
		public bool Save(SqlCeTransaction t)
		{
			int res = 0;
            bool catchTransaction = true;

			if(!IsInitialize)
				return false;

			SqlCeConnection conn = null;
			if(t == null)
			{
				catchTransaction = false;
				conn = this._dbManager.LokaleVerbindung;
				t = conn.BeginTransaction();
			}

			// The placeholder order must match the format arguments: {0} Mandant, {1} Artikel, {2}
			// AuspraegungID, {3} Charge, {4} USER_ChargeExtern and {5} the expiry date, which is
			// first assigned to @mhd and then passed to the procedure.
			String strSQLx = "DECLARE @mhd as datetime; SET @mhd = {5}; "
				+ "EXEC [abaMDEsp_InsertCharge] {0},{1},{2},{3},{4},@mhd;";
			strSQLx = String.Format(strSQLx, 
				this.MandantID.ToString(),
				Tools.Str2Sql(Artikel),
				AuspraegungID.ToString(),
				Tools.Str2Sql(Charge),
                Tools.Str2Sql(USER_ChargeExtern), 
				Tools.DateTime2SQl(Verfallsdatum, "d", _mandant.DateFormat, true));

			strSQLx = Tools.Str2Sql(strSQLx);
			// The finished batch, DECLARE and EXEC, is run as one string through execute(...).
			string strSQL = "execute(" + strSQLx + ")";

			try
			{
				res =_dbManager.ExecuteNonQuery(strSQL, t);
			}
			catch
			{
				// A transaction opened here is rolled back before the exception is rethrown; a
				// caller's transaction stays open for the caller to handle.
				if(!catchTransaction)
					t.Rollback();
				throw;
			}

			// Only -1 from ExecuteNonQuery counts as failure. On failure a transaction started
			// here is rolled back.
			if(res != -1)
			{
				if(!catchTransaction)
					t.Commit();
				return true;
			}
			else
			{
				if(!catchTransaction)
					t.Rollback();
				return false;
			}
		}
		
		/// <summary>
		/// Clears only the base fields, the status and IsInitialize; MandantID, IsNewCharge,
		/// KhkChargenBestandDS and the USER_ fields keep their values.
		/// </summary>
		public void Reset()
		{
			// Felder aus Basistabelle
			Artikel = string.Empty;
			AuspraegungID = 0;
			Charge = string.Empty;
			Langtext = string.Empty;
			Verfallsdatum = new DateTime(0);

			// Felder aus KHKChargen
			abaFreigabeStatus = FreigabeStatus.Ungeprueft;

			IsInitialize = false;
		}

		#region Hilfsmethoden
        /// <summary>
        /// Loads item list for FA Supply Charges
        /// </summary>
        /// <param name="frmChargenAuswahl"></param>
        /// <param name="FaBelId"></param>
		private void LoadAuswahlForm2FertigungsAuftrag(frmAuswahl frmChargenAuswahl, int FaBelId)
		{
            string strSQL = string.Empty;

            if(this._dbManager.MitRueckverfolgbarkeit)
            {
                strSQL = @"SELECT Artikel, Charge, Verfallsdatum, AuspraegungID " +
                         "FROM KHKChargen " +
                         "WHERE USER_FaBelID = " + FaBelId.ToString() + " " + 
                         "AND Mandant = " + this.MandantID.ToString() + " " + 
                         "ORDER BY Verfallsdatum DESC,Charge DESC, Artikel";
            }
            else
            {
                strSQL = @"SELECT Artikel, Charge, Verfallsdatum,  0 as AuspraegungID " +
                         "FROM KHKChargen " +
                         "WHERE USER_FaBelID = " + FaBelId.ToString() + " " + 
                         "AND Mandant = " + this.MandantID.ToString() + " " + 
                         "ORDER BY Verfallsdatum DESC,Charge DESC, Artikel";
            }
			
            DataTable dt = this._dbManager.GetDataTable(strSQL, "KHKChargen");
			for(int i = 0; dt.Rows.Count > i; i++)
			{
				ListViewItem item  = GetItem2FertigungsAuftrag(dt.Rows[i]);
				if(item == null)
					return;
				frmChargenAuswahl.lstView.Items.Add(item);
			}
		}
		
		/// <summary>
		/// Loads the database charges of an article in charge order. With traceability the query
		/// also filters by AuspraegungID and reads the release column; a value of 0 or NULL greys
		/// the row. Without it, userFreigabe stays -1 and no colour is set. Any exception shows
		/// message 5068 and keeps the items loaded so far.
		/// </summary>
		private void LoadAuswahlForm2Charge(frmAuswahl frmChargenAuswahl, String artikelnummer, int auspraegungID)
		{
			string strSQL;
			bool erweitert = false;
            if (this._dbManager.MitRueckverfolgbarkeit)
            {
                strSQL = @"SELECT Charge, Verfallsdatum, USER_IstFreigegeben, abaFreigabeStatus " +
                "FROM KHKChargen WHERE Artikel = " + Tools.Str2Sql(artikelnummer, true) + " " +
                "AND AuspraegungID = " + auspraegungID.ToString() + " " +
                "AND Mandant = " + this.MandantID.ToString() + " ORDER BY Charge,Verfallsdatum";
                erweitert = true;
            }
            else
            {
                strSQL = @"SELECT Charge,Verfallsdatum FROM KHKChargen WHERE " +
                "Artikel = " + Tools.Str2Sql(artikelnummer, true) + " AND " +
                "Mandant = " + this.MandantID.ToString() + " " +
                "ORDER BY Charge,Verfallsdatum";
                erweitert = false;
            }

			try
			{
				using (SqlCeDataReader dr = this._dbManager.ExecuteReader(strSQL))
				{
					while(dr.Read())
					{
						String sChargennr = string.Empty;
						DateTime dtVerfallsDatum;
						Int16 userFreigabe = -1;

						sChargennr = dr.GetString(0);
						dtVerfallsDatum = (dr.IsDBNull(1))? (Convert.ToDateTime("0001-01-01")) : dr.GetDateTime(1);
						if(erweitert)
							userFreigabe = (dr.IsDBNull(2))? (short)(0) : dr.GetInt16(2);

						System.Windows.Forms.ListViewItem eintrag = new System.Windows.Forms.ListViewItem();
						// Keydatenfeld
						eintrag.Text = sChargennr;
						// im Key ist dieser Wert: Charge 
						eintrag.SubItems.Add(sChargennr);
						// Verfallsdatum
						if(dtVerfallsDatum != Convert.ToDateTime("0001-01-01"))
							eintrag.SubItems.Add(dtVerfallsDatum.ToString(Tools.CurrentDateFormat));
						else
							eintrag.SubItems.Add("");

						// Grau falls nicht freigegeben
						if(erweitert)
							if (userFreigabe == 0)
								eintrag.BackColor = System.Drawing.Color.LightGray;

						frmChargenAuswahl.lstView.Items.Add(eintrag);
					}
					// The using block disposes the reader as well; this only closes it earlier.
					if(!dr.IsClosed)
						dr.Close();
				}
			}
			catch(Exception)
			{
				Messages.ZeigeMeldung(5068, "KHKChargen");
			}
		}

		/// <summary>
		/// Adds one item per table row in row order, ignoring any DefaultView filter;
		/// GetChargeDialog relies on this to map a list index back to a row. Menge and
		/// kurzbezeichnung are read unconditionally, so the table must have them; abaFreigabeStatus
		/// is optional.
		/// </summary>
		private void LoadAuswahlForm2Charge(frmAuswahl frmChargenAuswahl)
		{
			if(this.KhkChargenBestandDS == null)
				return;

			if(this.KhkChargenBestandDS.Tables.Count == 0)
				return;

			DataTable dt = this.KhkChargenBestandDS.Tables[0];
            for (int i = 0; i < dt.Rows.Count; i++)
			{
				String sChargennr = String.Empty;
				DateTime dtVerfallsDatum;
				decimal nMenge = 0;
				String sLagerplatzBez = String.Empty;
				bool exAbaFreigabeStatus = true;
				FreigabeStatus abaFreigabeStatusCv = FreigabeStatus.Unbekannt;

				sChargennr = dt.Rows[i]["Charge"].ToString().Trim();
				dtVerfallsDatum = (dt.Rows[i].IsNull("Verfallsdatum"))? (Convert.ToDateTime("0001-01-01")) : (DateTime)dt.Rows[i]["Verfallsdatum"];
				nMenge = dt.Rows[i].IsNull("Menge") ? 0 : (decimal)dt.Rows[i]["Menge"];
				sLagerplatzBez = dt.Rows[i].IsNull("kurzbezeichnung") ? "" : (string)dt.Rows[i]["kurzbezeichnung"];

				// Freigabe
				if(dt.Columns.Contains("abaFreigabeStatus"))
				{
					if(dt.Rows[i].IsNull("abaFreigabeStatus"))
						abaFreigabeStatusCv = FreigabeStatus.Unbekannt;
					else
						abaFreigabeStatusCv = (FreigabeStatus)dt.Rows[i]["abaFreigabeStatus"];
				}
				else
					exAbaFreigabeStatus = false;

				
				System.Windows.Forms.ListViewItem eintrag = new System.Windows.Forms.ListViewItem();
				// Keydatenfeld
				eintrag.Text = sChargennr;
				// im Key ist dieser Wert: Charge 
				eintrag.SubItems.Add(sChargennr);
				if(dtVerfallsDatum != Convert.ToDateTime("0001-01-01"))
					eintrag.SubItems.Add(dtVerfallsDatum.ToString(Tools.CurrentDateFormat));
				else
					eintrag.SubItems.Add("");
				// Quantity goes into the fourth column and the storage place into the fifth,
				// matching the two extra columns GetChargeDialog adds.
				eintrag.SubItems.Add(nMenge.ToString("G0"));
				eintrag.SubItems.Add(sLagerplatzBez);

				// Farbe je nach Freigabestatus
				if (exAbaFreigabeStatus)
				{
					if (abaFreigabeStatusCv == FreigabeStatus.Ungeprueft)
						eintrag.BackColor = System.Drawing.Color.LightBlue;
					else if (abaFreigabeStatusCv == FreigabeStatus.Gesperrt)
							eintrag.BackColor = System.Drawing.Color.Red;
				}

				frmChargenAuswahl.lstView.Items.Add(eintrag);
			}
		}

		/// <summary>
		/// Builds one list item with Artikel as Text and AuspraegungID and charge as subitems 1 and
		/// 2. The date subitem is added only when a real date exists, so items can have different
		/// subitem counts. Any read or cast error shows message 5068 with the exception text and
		/// returns null, which ends the calling loader.
		/// </summary>
		private System.Windows.Forms.ListViewItem GetItem2FertigungsAuftrag(DataRow drCharge)
		{
			string artikelnr = string.Empty;
			string chargennr = string.Empty;
			DateTime verfallsdatum;
			int auspraegungID = 0;

			System.Windows.Forms.ListViewItem eintrag = new System.Windows.Forms.ListViewItem();


			try
			{
				// Artikeldaten lesen
				artikelnr = (string)drCharge["Artikel"];
				chargennr = drCharge["Charge"].ToString().Trim();
				verfallsdatum = (DateTime) ((drCharge.IsNull("Verfallsdatum"))? (Convert.ToDateTime("0001-01-01")) : drCharge["Verfallsdatum"]);
				auspraegungID = (int)drCharge["AuspraegungID"];

				// Keydatenfeld
				eintrag.Text = artikelnr;
				// im Key ist diese Werte: AuspraegungID, Charge 
				eintrag.SubItems.Add(auspraegungID.ToString());
				eintrag.SubItems.Add(chargennr);

				if(verfallsdatum != Convert.ToDateTime("0001-01-01"))
					eintrag.SubItems.Add(verfallsdatum.ToString(Tools.CurrentDateFormat));

			}
			catch(Exception ex)
			{
				string strText = Messages.MeldungString(5068);
				strText = String.Format(strText, "KHKChargen");
				strText = strText + "\n" + ex.Message;

				MessageBox.Show(	strText, 
					"belnetor MDE", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1);
				return null;
			}

			return eintrag;
		}
		#endregion // Hilfsmethoden

		#endregion // Methoden
    }
	#endregion // Klasse KHKCharge
}
