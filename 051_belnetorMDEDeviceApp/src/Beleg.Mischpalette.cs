/*
 * Builds and stores the header and scanned lines of an MDE document (Beleg), and turns a pallet
 * (Palette) into document positions. getSaveBelegSQL writes every header field into one INSERT
 * string for abaMdeBelege. SaveGescanntePositionen sends each scanned position to the stored
 * procedure abaMDEsp_SaveGescanntePositionen, once per charge or once without one.
 * SaveDinamischFelder writes up to two dynamic info columns back to the same header row through
 * Convert2Sql. The Mischpalette methods copy each pallet line, with its charges and serial
 * numbers, into BelegPosition and reference objects, and can register a load carrier. They all
 * read MandantID, SessionID, MdeBelID, Belegart and _dbManager, so these must be set first.
 */
namespace belnetor.MDE.Device.App
{
	using System;
	using System.Windows.Forms;
	using System.Data;
	using System.Text;
	using System.Collections.Generic;
	using System.Data.SqlServerCe;
	using System.Data.SqlClient;


	public partial class Beleg 
	{
        /// <summary>
        /// Part of the row key together with MandantID, SessionID and MdeBelID, and used in the
        /// WHERE clause of SaveDinamischFelder. getSaveBelegSQL overwrites it from the
        /// configuration before building the INSERT.
        /// </summary>
        public string MachineID;                    //Primärschlüssel
        public short MandantID;                     //Primärschlüssel
        public int SessionID;                       //Primärschlüssel
        public Int64 MdeBelID;                      //Primärschlüssel                    
        /// <summary>
        /// Supplies the code and name written by getSaveBelegSQL, and the Bestandswirkung and
        /// IstLagerUmbuchung values passed to the stored procedure. Its IstSollBeleg, info-field
        /// and load-carrier flags also decide which branches the methods below take.
        /// </summary>
        public Belegart Belegart;
        public string StandardBelegartKennzeichen;
        public string StandardBelegartBezeichnung;
        public int VorgangID;
        public string Empfaenger;
        public DateTime Belegdatum;
        public string MdeErfasser;        
        public bool IstVerarbeitet;
        public bool IstBearbeitet;
        public bool IstSollBeleg;
        public string Referenznummer;
        public int ReferenzBelID;
        public string Memo;
        public string Transporteinheit;
        public string EmpfaengerILN;              
        public string Bestellnummer;
        public bool IstTransporteinheitSchliessen;
        public string InBearbeitung;
        public DateTime Liefertermin;
        public string Projektnummer;
        public string ProjektMatchcode;
        public DateTime Endtermin;      
        public int FaBelID;
        public string Kostenstelle;                 // $1875
        public string Kostentraeger;                // $1875
        public int FarbeID;
        public int DefaultZiellagerplatzID;
        public Decimal MdeErfassungDauer;  
        public DateTime MdeErfassungBeginn;
        public DateTime MdeErfassungEnde;          
        public string ReferenzMachineId;
        public int ReferenzSessionId;
        public Int64 ReferenzMdeBelId;
        public short ZielbelegDrucken;
        public int LagerPlatzID;           
        public short SperrStatus;   
        public short ScanModus;    
        /// <summary>
        /// Row whose first two columns name the header columns that SaveDinamischFelder updates,
        /// and whose values become the new contents. Null means there is nothing to update.
        /// </summary>
        public DataRow DinamischFelder;            
        public bool IstSammelbeleg;
        public bool IsInitialize;
        /// <summary>
        /// Only its Sollbeleg is read here, to link scanned positions and pallet lines to a target
        /// document.
        /// </summary>
        public Session Sesion;
        /// <summary>
        /// Its column-name fragment and value fragment are appended right after the fixed columns
        /// and fixed values of the INSERT, so both must list the same fields in the same order.
        /// </summary>
        public UserFeldes UserFeldes;
        /// <summary>
        /// Positions of this document. ValidateSeriennummer searches it, and addBelegPositionenSub
        /// appends to it.
        /// </summary>
        public List<BelegPosition> BelPosList;
        /// <summary>
        /// Set to true only while InitBelegPosition2MischpaletteAufloesen builds its position, and
        /// reset to false before that position is added to BelPosList.
        /// </summary>
        public bool IstTemplatePosition;

        private DBManager _dbManager;
        private Tools _tools;
        private Mandant _mandant;
        public string Matchcode;            // Nicht in DB
        public Guid RowGuid;
        public string ReferenzTyp;                      // BDE-3891
        /// <summary>
        /// Format provider passed to every Tools.DateTime2SQl call in this file.
        /// </summary>
        private IFormatProvider _dateFormat;

        /// <summary>
        /// Returns, and does not run, an INSERT with one value for each listed column. The column
        /// list and the value list are two separate sequences, so a column added or moved must be
        /// added or moved in both at the same place. Several integer references (FaBelID, FarbeID,
        /// DefaultZiellagerplatzID, ReferenzSessionId, ReferenzMdeBelId, LagerPlatzID) become SQL
        /// NULL when they are 0. For example, FaBelID 0 gives ",NULL" and FaBelID 17 gives ",17".
        /// </summary>
        private StringBuilder getSaveBelegSQL()
        {
            
             // Refreshed from the configuration first, so the MachineID value written below is the
             // configured one and not whatever the field held before.
             MachineID = _dbManager.Konfiguration.MachineID;

            StringBuilder insert = new StringBuilder("INSERT INTO abaMdeBelege");
            insert.Append("(Mandant,SessionID,MdeBelID,MdeBelegKennzeichen,MdeBelegart,BelegKennzeichen,Belegart");
            insert.Append(",VorgangID,Empfaenger,Belegdatum,MdeErfasser,MachineID,IstVerarbeitet,Referenznummer,ReferenzBelID,IstSollBeleg,Memo,Transporteinheit");
            insert.Append(",EmpfaengerILN,Bestellnummer,IstBearbeitet,TransporteinheitSchliessen,InBearbeitung");
            insert.Append(",Liefertermin,Projektnummer,ProjektMatchcode,Endtermin,FaBelID,Kostenstelle,Kostentraeger");
            insert.Append(",AnzahlPositionen,IstSammelbeleg,ReferenzTyp,FarbeID,Matchcode,DefaultZiellagerplatzID");
            insert.Append(",UnterschriftFormat,Belegjahr,MdeErfassungDauer,MdeErfassungBeginn,MdeErfassungEnde,ReferenzMachineId,ReferenzSessionId,ReferenzMdeBelId");
            insert.Append(",ZielbelegDrucken,LagerPlatzID, SperrStatus, ScanModus, RowGuid");
            // The user-field column names go last, after RowGuid. This matches the user-field
            // values appended after NEWID() below.
            insert.Append(UserFeldes.GetUserFieldsName);
            insert.Append(") VALUES (");
            insert.Append(MandantID.ToString());
            insert.Append("," + SessionID.ToString());
            insert.Append("," + MdeBelID.ToString());
            // The four Belegart strings fill MdeBelegKennzeichen, MdeBelegart, BelegKennzeichen
            // and Belegart, in that column order.
            insert.Append("," + Tools.Str2Sql(Belegart.Kennzeichen)); //MdeBelegKennzeichen
            insert.Append("," + Tools.Str2Sql(Belegart.Bezeichnung)); //MdeBelegart 
            insert.Append("," + Tools.Str2Sql(StandardBelegartKennzeichen)); //StandardBelegKennzeichen
            insert.Append("," + Tools.Str2Sql(StandardBelegartBezeichnung)); //StandardBelegBezeichnung 
            insert.Append("," + Tools.Decimal2SqlString(VorgangID.ToString()));
            insert.Append("," + Tools.Str2Sql(Empfaenger));
            // The Belegdatum column gets the database server's current time, not the Belegdatum
            // field.
            insert.Append(",GETDATE()");
            insert.Append("," + Tools.Str2Sql(MdeErfasser));
            insert.Append("," + Tools.Str2Sql(MachineID));
            insert.Append(","+ Tools.BoolToKHKbool(IstVerarbeitet));
            insert.Append("," + Tools.Str2Sql(Referenznummer, true));
            insert.Append("," + Tools.Str2Sql(ReferenzBelID.ToString()));
            insert.Append("," + Tools.BoolToKHKbool(IstSollBeleg));
            insert.Append("," + Tools.Str2Sql(Memo, true));
            insert.Append("," + Tools.Str2Sql(Transporteinheit, true));
            insert.Append("," + Tools.Str2Sql(EmpfaengerILN, true));
            insert.Append("," + Tools.Str2Sql(Bestellnummer, true));
            insert.Append("," + Tools.BoolToKHKbool(IstBearbeitet));
            insert.Append("," + Tools.BoolToKHKbool(IstTransporteinheitSchliessen));
            insert.Append("," + Tools.Str2Sql(InBearbeitung, true));
            insert.Append("," + Tools.DateTime2SQl(Liefertermin, "d", this._dateFormat, true));
            insert.Append("," + Tools.Str2Sql(Projektnummer, true));
            insert.Append("," + Tools.Str2Sql(ProjektMatchcode, true));
            insert.Append("," + Tools.DateTime2SQl(Endtermin, "d", this._dateFormat, true));      
            insert.Append("," + (FaBelID != 0 ? FaBelID.ToString() : "NULL"));
            insert.Append("," + Tools.Str2Sql(Kostenstelle, true));           // $1875
            insert.Append("," + Tools.Str2Sql(Kostentraeger, true));         // $1875
            // AnzahlPositionen is computed when the string is built, so positions added afterwards
            // are not counted in this statement.
            insert.Append("," + GetAnzahlPositionen());
            insert.Append("," + Tools.BoolToKHKbool(IstSammelbeleg));
            insert.Append("," + Tools.Str2Sql(ReferenzTyp, true));      // BDE-3891            
            insert.Append("," + (FarbeID != 0 ? FarbeID.ToString() : "NULL"));
            insert.Append("," + Tools.Str2Sql(Matchcode, true));
            insert.Append("," + (DefaultZiellagerplatzID != 0 ? DefaultZiellagerplatzID.ToString() : "NULL"));
            //Standard-Unterschriftformat: jpg
            insert.Append(",'Jpg'");
            // Belegjahr comes from the Mandant object, not from a position or a palette.
            insert.Append("," + _mandant.BelegIahr.ToString());
            insert.Append("," + Tools.Decimal2SqlString(MdeErfassungDauer.ToString()));
            insert.Append("," + Tools.DateTime2SQl(MdeErfassungBeginn, "d", this._dateFormat, true));
            insert.Append("," + Tools.DateTime2SQl(MdeErfassungEnde, "d", this._dateFormat, true));
            insert.Append("," + Tools.Str2Sql(ReferenzMachineId, true));
            insert.Append("," + (ReferenzSessionId != 0 ? ReferenzSessionId.ToString() : "NULL")); 
            insert.Append("," + (ReferenzMdeBelId != 0 ? ReferenzMdeBelId.ToString() : "NULL"));
            insert.Append("," + ZielbelegDrucken.ToString());
            insert.Append("," + (LagerPlatzID != 0 ?  LagerPlatzID.ToString() : "NULL"));
            insert.Append("," + SperrStatus.ToString());          
            insert.Append("," + ScanModus.ToString());
            // RowGuid is produced by the server with NEWID(), so the RowGuid field of this object
            // is not what gets stored.
            insert.Append(",NEWID()");
            insert.Append(UserFeldes.GetUserFieldsValues);
            insert.Append(")");

            return insert;
        }

        /// <summary>Prüft die Seriennummern ( ob diese alle eindeutig sind)</summary>
        /// <param name="Artikelnummer"></param>
        /// <param name="Seriennummer"></param>
        /// <param name="fehlertext"></param>
        /// <returns></returns>
        public bool ValidateSeriennummer(string Artikelnummer, string Seriennummer, out string fehlertext)
        {
            // Counts how often the given serial number occurs in the reference serial lists of
            // every position with the same Artikelnummer. The number being checked is expected to
            // already be in the list once, so a count of 1 passes and only 2 or more fails. For
            // example, two positions of that article that each hold the number give Id = 2, so the
            // method returns false.
            bool erg = true;
            fehlertext = "";
            int Id = 0;

            for (int i = 0; i < BelPosList.Count; i++)
            {
                BelegPosition pos = BelPosList[i];
                // Positions of other articles are skipped, so the same serial number on a
                // different article is not counted as a duplicate.
                if (pos.Artikelnummer == Artikelnummer)
                {
                    for (int k = 0; k < pos.BelPosReferenzListe.Count; k++)
                    {
                        BelegPositionReferenz belege = pos.BelPosReferenzListe[k];
                        for (int m = 0; m < belege.BelPosReferenzSnListe.Count; m++)
                        {
                            BelegPositionReferenzSN v = belege.BelPosReferenzSnListe[m];
                            if (v.Seriennummer == Seriennummer)
                            {
                                Id += 1;
                            }
                        }
                    }
                }
            }

            if (Id > 1)
            {
                erg = false;
                // Message 5172 is filled with the serial number as argument 0 and the article
                // number as argument 1.
                fehlertext = Messages.MeldungString(5172);
                fehlertext = string.Format(fehlertext, Seriennummer, Artikelnummer);
            }

            return erg;
        }

        /// <summary>
        /// Collects the pallet, target-document, storage-location and stock-structure values for
        /// one position, then calls saveGescanntePositionen once when there are no charges, or once
        /// for each charge. Versandeinheit stays 0 unless the position is a pallet or single-line
        /// mixed-pallet position with an initialized pallet.
        /// </summary>
        public void SaveGescanntePositionen(BelegPosition pos)
        {
            Int64 versandeinheit = 0;
            Int16 belegjahr = 0;
            int stID = 0;

            string sollBelegMachineId = string.Empty;
            Int64 sollBelegMdeBelId = 0;
            int sollBelegMdeBelPosId = 0;

            // Both pallet position types take the shipping unit and document year from the pallet.
            // Every other case uses the configured document year and shipping unit 0.
            if (pos.Typ == Enumerations.PositionTyp.Palette && pos.Palette != null && pos.Palette.IsInitialize)
            {
                versandeinheit = pos.Palette.Versandeinheit;
                belegjahr = pos.Palette.BelegJahr;
            }
            else if (pos.Typ == Enumerations.PositionTyp.MishPaletteMitEinzelnePosition && pos.Palette != null && pos.Palette.IsInitialize)
            {
                versandeinheit = pos.Palette.Versandeinheit;
                belegjahr = pos.Palette.BelegJahr;
            }
            else
            {
                belegjahr = _dbManager.Konfiguration.Settings.BelegJahr;
            }

            // Only the StID of the first pallet entry of the first reference is used. Without any
            // reference or pallet entry it stays 0.
            if (pos.BelPosReferenzListe.Count > 0 && pos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Count > 0)
            {
                stID = pos.BelPosReferenzListe[0].BelPosReferenzPalettenList[0].StID;
            }

            var chargenList = pos.ChargenListe;

            // The target-document keys are passed only when the position has a target position and
            // the session has a target document. Otherwise the empty string and zeros are sent.
            if (pos.ReferenzBelegPositionSoll != null && this.Sesion.Sollbeleg != null)
            {
                sollBelegMachineId = this.Sesion.Sollbeleg.MachineID;
                sollBelegMdeBelId = this.Sesion.Sollbeleg.MdeBelID;
                sollBelegMdeBelPosId = pos.ReferenzBelegPositionSoll.MdeBelPosID;
            }

            int lagerPlatzID = 0;

            // A non-zero HerkunftsLPKennung takes precedence over the position's own LagerplatzID.
            if (pos.HerkunftsLPKennung != 0)
            {
                // Wenn diese Property für diese Position gefüllt ist, dann darüber LP_ID ermitteln LPM-3982
                lagerPlatzID = pos.HerkunftsLPKennung;
            }
            else
            {
                // sonst von BelegPosition Objekt
                lagerPlatzID = pos.LagerplatzID;
            }

            // Without charges, the full MengeBasis is sent with an empty charge string.
            if (chargenList.Count == 0)
            {
                // Eine Position ohne Charge in datenbank schreiben
                this.saveGescanntePositionen(MandantID, MachineID, MdeBelID, pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, 
                    pos.MengeBasis, lagerPlatzID, sollBelegMachineId, sollBelegMdeBelId, sollBelegMdeBelPosId, versandeinheit, 
                    belegjahr, string.Empty, this.Belegart.Kennzeichen, this.Belegart.Bestandswirkung, Tools.BoolToKHKbool(this.Belegart.IstLagerUmbuchung), stID);
            }
            else
            {
                // mehrere Positionen mit der gleichen Artikelnummer aber mit unterschiedlichem charge in datenbank schreiben
                for (int i = 0; i < chargenList.Count; i++)
                {
                    string charge = chargenList[i].Charge;
                    // With charges, each call sends that charge's Menge, not the position's
                    // MengeBasis. For example, charges of 3 and 5 lead to two procedure calls with
                    // 3 and 5.
                    decimal menge = chargenList[i].Menge;
                    this.saveGescanntePositionen(MandantID, MachineID, MdeBelID, pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, menge,
                    lagerPlatzID, sollBelegMachineId, sollBelegMdeBelId, sollBelegMdeBelPosId, versandeinheit, belegjahr, charge, this.Belegart.Kennzeichen, 
                    this.Belegart.Bestandswirkung, Tools.BoolToKHKbool(this.Belegart.IstLagerUmbuchung), stID);
                }
            }
        }

        /// <summary>
        /// Wraps the 18 values as typed SqlParameters and runs abaMDEsp_SaveGescanntePositionen
        /// through _dbManager. Zero keys and empty strings are sent as they are, not converted to
        /// DBNull, unlike the NULL mapping in getSaveBelegSQL.
        /// </summary>
        private void saveGescanntePositionen(short mandant, string machineID, Int64 mdeBelID, int mdeBelPosID, string artikelnummer, int auspraegungID, decimal mengeBasis, 
            int lagerPlatzId, string sollBelegMachineId, Int64 sollBelegMdeBelId, int sollBelegMdeBelPosId, Int64 versandeinheit, short belegjahr, 
            string charge, string mdeBelegKennzeichen, short bestandswirkung, short istLagerUmbuchung, int stID)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();

            SqlParameter mandantParameter = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            mandantParameter.Value = mandant;
            parameters.Add(mandantParameter);

            SqlParameter machineIdParameter = new SqlParameter("@MachineID", SqlDbType.VarChar);
            machineIdParameter.Value = machineID;
            parameters.Add(machineIdParameter);

            SqlParameter mdeBelIdParameter = new SqlParameter("@MdeBelID", SqlDbType.BigInt);
            mdeBelIdParameter.Value = mdeBelID;
            parameters.Add(mdeBelIdParameter);

            SqlParameter mdeBelPosIdParameter = new SqlParameter("@MdeBelPosID", SqlDbType.Int);
            mdeBelPosIdParameter.Value = mdeBelPosID;
            parameters.Add(mdeBelPosIdParameter);

            SqlParameter artikelnummerParameter = new SqlParameter("@Artikelnummer", SqlDbType.VarChar);
            artikelnummerParameter.Value = artikelnummer;
            parameters.Add(artikelnummerParameter);

            // The quantity is sent as SQL money, so its decimal value is carried with the
            // precision of that type.
            SqlParameter mengeBasisParameter = new SqlParameter("@MengeBasis", SqlDbType.Money);
            mengeBasisParameter.Value = mengeBasis;
            parameters.Add(mengeBasisParameter);

            SqlParameter lagerPlatzIdParameter = new SqlParameter("@LagerPlatzId", SqlDbType.Int);
            lagerPlatzIdParameter.Value = lagerPlatzId;
            parameters.Add(lagerPlatzIdParameter);

            SqlParameter sollBelegMachineIdParameter = new SqlParameter("@SollBelegMachineId", SqlDbType.VarChar);
            sollBelegMachineIdParameter.Value = sollBelegMachineId;
            parameters.Add(sollBelegMachineIdParameter);

            SqlParameter sollBelegMdeBelIdParameter = new SqlParameter("@SollBelegMdeBelId", SqlDbType.BigInt);
            sollBelegMdeBelIdParameter.Value = sollBelegMdeBelId;
            parameters.Add(sollBelegMdeBelIdParameter);

            SqlParameter sollBelegMdeBelPosIdParameter = new SqlParameter("@SollBelegMdeBelPosId", SqlDbType.Int);
            sollBelegMdeBelPosIdParameter.Value = sollBelegMdeBelPosId;
            parameters.Add(sollBelegMdeBelPosIdParameter);

            SqlParameter versandeinheitParameter = new SqlParameter("@Versandeinheit", SqlDbType.BigInt);
            versandeinheitParameter.Value = versandeinheit;
            parameters.Add(versandeinheitParameter);

            SqlParameter belegjahrParameter = new SqlParameter("@Belegjahr", SqlDbType.SmallInt);
            belegjahrParameter.Value = belegjahr;
            parameters.Add(belegjahrParameter);

            SqlParameter chargeParameter = new SqlParameter("@Charge", SqlDbType.VarChar);
            chargeParameter.Value = charge;
            parameters.Add(chargeParameter);

            SqlParameter mdeBelegKennzeichenParameter = new SqlParameter("@MdeBelegKennzeichen", SqlDbType.VarChar);
            mdeBelegKennzeichenParameter.Value = mdeBelegKennzeichen;
            parameters.Add(mdeBelegKennzeichenParameter);

            SqlParameter bestandswirkungParameter = new SqlParameter("@Bestandswirkung", SqlDbType.SmallInt);
            bestandswirkungParameter.Value = bestandswirkung;
            parameters.Add(bestandswirkungParameter);

            // The caller has already converted the bool with Tools.BoolToKHKbool, hence the
            // SmallInt type.
            SqlParameter istLagerUmbuchungParameter = new SqlParameter("@IstLagerUmbuchung", SqlDbType.SmallInt);
            istLagerUmbuchungParameter.Value = istLagerUmbuchung;
            parameters.Add(istLagerUmbuchungParameter);

            SqlParameter auspraegungParameter = new SqlParameter("@AuspraegungID", SqlDbType.Int);
            auspraegungParameter.Value = auspraegungID;
            parameters.Add(auspraegungParameter);

            SqlParameter stIDParameter = new SqlParameter("@StID", SqlDbType.Int);
            stIDParameter.Value = stID;
            parameters.Add(stIDParameter);

            // The parameter list is built up to this point and then handed over in one call.
            // Nothing is returned, so any result of the procedure is not read here.
            this._dbManager.ExecuteProcedure("abaMDEsp_SaveGescanntePositionen", parameters);
        }

		/// <summary>
		/// Builds an UPDATE of abaMdeBelege from the first two columns of DinamischFelder. A column
		/// is used only when its Belegart flag allows changes, its name is not "NOTHING", and its
		/// value is not null. For example, if only column 1 qualifies, the SET part is
		/// "&lt;name1&gt; = &lt;value&gt;" with no leading comma.
		/// </summary>
		private void SaveDinamischFelder(SqlCeTransaction t)
		{
			if (DinamischFelder == null)
				return; 
			string Insert;
			string Set = "";
			string where = "";

			Insert  = "UPDATE abaMdeBelege SET ";

			try
			{
				// Column 0 is read only when the first flag is set, so a row with fewer columns
				// fails only for the info fields that are enabled.
				if (Belegart.IstInfoField1Aenderbar && DinamischFelder.Table.Columns[0].ColumnName  != "NOTHING" && !DinamischFelder.IsNull(0))
				{
					Set = DinamischFelder.Table.Columns[0].ColumnName;
					Set = Set + " = " + Convert2Sql(DinamischFelder, 0);
				}
				if (Belegart.IstInfoField2Aenderbar && DinamischFelder.Table.Columns[1].ColumnName  != "NOTHING" && !DinamischFelder.IsNull(1))
				{
					if (Set != "") 
						Set += ",";
					Set += DinamischFelder.Table.Columns[1].ColumnName;
					Set = Set + " = " +  Convert2Sql(DinamischFelder, 1);
				}
			}
			catch(Exception ex) 
			{
				System.Windows.Forms.MessageBox.Show(ex.Message, "MDE Scanner");
				return;
			}

			// When no column qualified, no statement is built or logged.
			if (Set == "") 
				return;

			where = " WHERE Mandant = " + MandantID + " AND MachineID = " + Tools.Str2Sql(MachineID) +
				" AND SessionID = " + SessionID  + " AND MdeBelID = " + MdeBelID;

			Insert = Insert + Set + where;
			// When the transaction's TrackingContext equals the value from
			// GetTransactionErrorNummer, the statement is only written to the log and not
			// executed.
			if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
			{   
				_dbManager.ExecuteNonQuery(Insert, t);
			} 
			else
			{
				Log.AddLine(Insert);
			}
			Insert = null;
		}


		/// <summary>
		/// Formats one cell as an SQL literal based on its column's .NET type. Int16 and Int32 are
		/// written as plain text, Decimal goes through Decimal2SqlString, DateTime uses the "G"
		/// format with _dateFormat, and anything else is quoted through Str2Sql. A null cell gives
		/// the literal NULL.
		/// </summary>
		private string Convert2Sql(DataRow dr, int ColumnId)
		{
			if (dr.IsNull(ColumnId))
				return "NULL";

			string Result;

			// The type is compared by its full name, so a type not listed here, such as Int64 or
			// Boolean, falls through to the quoted-string branch.
			if (dr.Table.Columns[ColumnId].DataType.ToString() == "System.Int16")
			{
				Result  =  dr[ColumnId].ToString() ;
			}
			else if (dr.Table.Columns[ColumnId].DataType.ToString() == "System.Int32")
			{
				Result =  dr[ColumnId].ToString();
			}
			else if (dr.Table.Columns[ColumnId].DataType.ToString() == "System.Decimal")
			{
				Result =  dr[ColumnId].ToString();  
				Result = Tools.Decimal2SqlString(Result);
			}
			else if (dr.Table.Columns[ColumnId].DataType.ToString() == "System.DateTime")
			{
				DateTime ms = (DateTime)dr[ColumnId];
				Result = Tools.DateTime2SQl(ms, "G", this._dateFormat, true);
			}
			else
			{
				Result =  dr[ColumnId].ToString();
				Result = Tools.Str2Sql(Result, true);
			}
			return Result;
		}

		/// <summary>
		/// Falls sich ein Indikator nicht finden lässt, gibt es diese Meldung aus. 
		/// </summary>
		/// <returns>Fehlermeldung</returns>
		private string getFehlerMeldung()
		{		
			string fehlertext; 
			fehlertext = Messages.MeldungString(5100);
			return fehlertext;
		}
        /// <summary>
        /// Builds one parent position of type MischPalette for the whole pallet, with one
        /// sub-position per pallet line. Each sub-position gets the line's article, quantity,
        /// pallet entry, charges and serial numbers, and is recorded through
        /// initTmpMDEGescanntePositionen. The parent's quantity comes from Pal.GetMenge(), and it
        /// gets an empty Artikel object.
        /// </summary>
        private BelegPosition InitBelegPosition2Mischpalette(Palette Pal)
        {
            decimal mengeSoll = 0;
            int vzPos = 0;
            BelegPosition pos;
            BelegPositionReferenz belegPosRef;

            short belPosMengeNachkommastellen;
            string belPosMengeEinheit;
            short belPosMengeBasisNachkommastellen;

            // initialisieren des kompletten Belegsegmentes (Aktuell)
            pos = InitBelegPosition(0, Pal.BelegJahr, 0, "", 0, "", "", "".PadLeft(68, '*'), "", "", 0, 0, 0, 0, 0,
                0.0000M, 0.0000M, 0.0000M, 0.0000M,
                0, 0, Pal.Versandeinheit, 0, 0, 1,
                "", 0, 0, 0, false);

            pos.Menge = Pal.GetMenge();
            pos.Artikel = new Artikel(this._dbManager, this._tools, this._mandant.MandantID, true);
            pos.Palette = Pal;
            pos.Typ = Enumerations.PositionTyp.MischPalette;

            // The parent's own reference gets a single pallet entry with all values zero. It is
            // created before the empty-pallet check, so even an empty pallet returns a parent with
            // this entry.
            belegPosRef =
                pos.InitBelegPositionReferenz(0, 0.0000M, 0.0000M, 0.0000M, 0, "", "", 0, "", "", 0, false);
            belegPosRef.NewPaletteRefPos(0,          // "MandantID",
                                       0, // "Versandeinheit",
                                       0, // "StID",
                                       0, //  "ReferenzStID",
                                       0, //  "Menge",
                                       0, // "MengeBasis",
                                       0, //  "ReferenzBelPosStID",
                                      false);

            // An empty pallet returns the parent without sub-positions and also skips the
            // load-carrier step below.
            if (Pal.PalettePosList.Count == 0)
                return pos;

            for (int i = 0; i < Pal.PalettePosList.Count; i++)
            {
                // Unlike the other two builders, each sub-position here is a new BelegPosition
                // initialized with this document's SessionID, MdeBelID and MachineID, and it does
                // not set a position type.
                BelegPosition subPos = new BelegPosition(this, this._dbManager, this._mandant, this._tools);

                mengeSoll = 0;
                // Provides the unit and decimal places passed to the sub-position's
                // initialization.
                SetPaletteMengeArt(Pal.PalettePosition(i), out belPosMengeNachkommastellen, out belPosMengeEinheit, out belPosMengeBasisNachkommastellen);
                //Initialisieren der Sub Positionen
                subPos.InitBelegPosition(SessionID, MdeBelID, MachineID, 0, Pal.BelegJahr, 0, Pal.PalettePosition(i).Artikelnummer, Pal.PalettePosition(i).AuspraegungID, Pal.PalettePosition(i).Artikel.EANNummer,
                    Pal.PalettePosition(i).Artikel.Matchcode, Pal.PalettePosition(i).Bezeichnung1, Pal.PalettePosition(i).Bezeichnung2, belPosMengeEinheit, belPosMengeNachkommastellen, belPosMengeBasisNachkommastellen,
                    Pal.LagerPlatzID, 0, 0, mengeSoll, 0.0000M, 0.0000M, 0.0000M,
                    Pal.PalettePosition(i).Artikel.Nachweispflicht, Pal.PalettePosition(i).Artikel.Chargenpflicht,
                    Pal.Versandeinheit, 0, 0, 1,
                    "", 0, 0, 0, true);

                // Stuecklistentyp von PaletPos nehmen
                subPos.StuecklistenTyp = Pal.PalettePosition(i).StuecklistenTyp;
                //Refwerte setzen
                subPos.Palette = Pal;
                subPos.Artikel = Pal.PalettePosition(i).Artikel;

                belegPosRef = subPos.InitBelegPositionReferenz(0, 0.0000M, 0.0000M, 0.0000M, 0, "", "", 0, "", "", Pal.PalettePosition(i).ReferenzBelPosStID, true);

                BelegPosition osp = null;

                // Looks for a matching target-document position. osp stays null when none is
                // found.
                this.CopyValuesFromSollPosition(subPos, out osp);

                // The line's own pallet quantity is used unless the document type is a target
                // document and a target position was found. In that case
                // setPaletteMengeSoll2Position is used with that position.
                if (!Belegart.IstSollBeleg)
                {
                    this.setPaletteMenge2Position(subPos, Pal.PalettePosition(i));
                }
                else if (Belegart.IstSollBeleg && osp == null)
                {
                    this.setPaletteMenge2Position(subPos, Pal.PalettePosition(i));
                }
                else if (Belegart.IstSollBeleg && osp != null)
                {
                    setPaletteMengeSoll2Position(subPos, Pal.PalettePosition(i), osp);
                }

                // Copied only after the quantity step above, because the pallet entry below takes
                // its quantities from belegPosRef.
                belegPosRef.Menge = subPos.Menge;
                belegPosRef.MengeBasis = subPos.MengeBasis;

                // Initialisieren der BelPosRef Paletten
                // Initialisieren der BelReferndzPalettenListe
                PalettePos palPos = Pal.PalettePosList[i];

                // Only this builder passes the line's ReferenzBelPosStID to the pallet, charge and
                // serial-number entries. The other two pass 0.
                belegPosRef.NewPaletteRefPos(0,          // "MandantID",
                                             Pal.Versandeinheit, // "Versandeinheit",
                                             Pal.PalettePosition(i).StID, // "StID",
                                             Pal.PalettePosition(i).ReferenzStID, //  "ReferenzStID",
                                             belegPosRef.Menge, //  "Menge",
                                             belegPosRef.MengeBasis, // "MengeBasis",
                                             Pal.PalettePosition(i).ReferenzBelPosStID, //  "ReferenzBelPosStID",
                                             true);


                // BelegPos.BelPosReferenzListe
                // Initialisieren der BelegRefCharge Lists
                for (int y = 0; y < palPos.ChargeList.Count; y++)
                {
                    PalettePosCharge palCharge = palPos.ChargeList[y];

                    // Every copied charge is marked with status Freigegeben, whatever the pallet
                    // line held.
                    belegPosRef.NewBelPosRefCh(0,
                        0,
                        palCharge.Charge,
                        palCharge.Menge,
                        palCharge.Verfallsdatum,
                        Enumerations.FreigabeStatus.Freigegeben,
                        Pal.PalettePosition(i).ReferenzBelPosStID,
                        true);
                }

                // Initialisieren der BelegRefSN Lists
                for (int e = 0; e < palPos.SerienNrList.Count; e++)
                {
                    PalettePosSerienNr palSN = palPos.SerienNrList[e];

                    // Serial numbers are copied with an empty second string and a default
                    // DateTime.
                    belegPosRef.NewBelPosRefSN(0,
                        palSN.Seriennummer,
                        string.Empty,
                        new DateTime(),
                        Pal.PalettePosition(i).ReferenzBelPosStID);
                }

                // Sub-positions are attached to the parent only, not added to BelPosList here.
                pos.AddSubPosition(subPos);
                this.initTmpMDEGescanntePositionen(subPos);
            }

            // Initilaize Palette Ladungsträger
            if (Belegart.LadungstraegerAbfrageModus != 0 && Pal.Ladungstraeger != "" && !Belegart.IstKommissionierung)
            {
                string LadungstraegerText = string.Empty;
                string Where;
                BelegLadungstraeger BelLadungstraeger = new BelegLadungstraeger(this._dbManager, this._mandant, this._tools);

                // SQL String für Zusätzliches Ladeungsträgerfeld in der Positions Tabelle
                Where = "WHERE Mandant = " + MandantID + " AND Ladungstraeger = " + Tools.Str2Sql(Pal.Ladungstraeger) + " AND Typ = 0 AND Aktiv = -1";
                // vntLookup receives the field, the table, the WHERE text and a default, and its
                // result is cast to string.
                LadungstraegerText = (string)_mandant.vntLookup("Bezeichnung", "jallaRex", Where, "");

                BelLadungstraeger.InitBelegLadungstraeger(this.SessionID, 0, Pal.Ladungstraeger, LadungstraegerText,0, 1);
                this.AddLadungstraeger(BelLadungstraeger);
            }

            // Returnwert

            return pos;
        }

        /// <summary>Beleg-Positionen zur Mischpalette erstellen</summary>
        /// <param name="Pal"></param>
        /// <returns> List von BelegPositionen</returns>
        private List<BelegPosition> InitBelegPositionen2Mischpalette(Palette Pal)
        {
            // Like InitBelegPosition2Mischpalette, but returns one standalone position per pallet
            // line, each of type MishPaletteMitEinzelnePosition, with no parent position. The
            // positions are not added to BelPosList here. An empty pallet returns an empty list
            // and skips the load-carrier step.
            decimal mengeSoll = 0;
            short belPosMengeNachkommastellen;
            string belPosMengeEinheit;
            short belPosMengeBasisNachkommastellen;
            BelegPositionReferenz belegPosRef;
            BelegPosition subPos = null;
            BelegPosition osp = null;
            List<BelegPosition> bpList4Save = new List<BelegPosition>(); // Liste der neugenerierten Belege

            List<BelegPosition> result = new List<BelegPosition>();

            if (Pal.PalettePosList.Count == 0)
                return result;

            for (int i = 0; i < Pal.PalettePosList.Count; i++)
            {
                mengeSoll = 0;
                SetPaletteMengeArt(Pal.PalettePosition(i), out belPosMengeNachkommastellen, out belPosMengeEinheit, out belPosMengeBasisNachkommastellen);
                //Initialisieren der Sub Positionen
                subPos = InitBelegPosition(0, Pal.BelegJahr, 0, Pal.PalettePosition(i).Artikelnummer, Pal.PalettePosition(i).AuspraegungID, Pal.PalettePosition(i).Artikel.EANNummer,
                    Pal.PalettePosition(i).Artikel.Matchcode, Pal.PalettePosition(i).Bezeichnung1, Pal.PalettePosition(i).Bezeichnung2, belPosMengeEinheit, belPosMengeNachkommastellen, belPosMengeBasisNachkommastellen,
                    Pal.LagerPlatzID, 0, 0, mengeSoll, 0.0000M, 0.0000M, 0.0000M,
                    Pal.PalettePosition(i).Artikel.Nachweispflicht, Pal.PalettePosition(i).Artikel.Chargenpflicht,
                    Pal.Versandeinheit, 0, 0, 1,
                    "", 0, 0, 0, true);

                subPos.Palette = Pal;
                subPos.Artikel = Pal.PalettePosition(i).Artikel;

                subPos.Typ = Enumerations.PositionTyp.MishPaletteMitEinzelnePosition;
                // Stuecklistentyp von PaletPos nehmen
                subPos.StuecklistenTyp = Pal.PalettePosition(i).StuecklistenTyp;
                // MengeNKS takes the basis decimal places from SetPaletteMengeArt.
                // MengeBasiseinheit and MengeBasisNKS come straight from the pallet line.
                subPos.MengeNKS = belPosMengeBasisNachkommastellen;
                subPos.MengeBasiseinheit = Pal.PalettePosition(i).MengeBasisEinheit;
                subPos.MengeBasisNKS = Pal.PalettePosition(i).MengeBasisNKS;


                // The reference still receives the line's ReferenzBelPosStID, but the pallet,
                // charge and serial entries below get 0.
                belegPosRef = subPos.InitBelegPositionReferenz(0, 0.0000M, 0.0000M, 0.0000M, 0, "", "", 0, "", "", Pal.PalettePosition(i).ReferenzBelPosStID, true);

                this.CopyValuesFromSollPosition(subPos, out osp);

                if (!Belegart.IstSollBeleg)
                {
                    this.setPaletteMenge2Position(subPos, Pal.PalettePosition(i));
                }
                else if (Belegart.IstSollBeleg && osp == null)
                {
                    this.setPaletteMenge2Position(subPos, Pal.PalettePosition(i));
                }
                else if (Belegart.IstSollBeleg && osp != null)
                {
                    setPaletteMengeSoll2Position(subPos, Pal.PalettePosition(i), osp);
                }

                belegPosRef.Menge = subPos.Menge;
                belegPosRef.MengeBasis = subPos.MengeBasis;

                // Initialisieren der BelPosRef Paletten
                // Initialisieren der BelReferndzPalettenListe
                PalettePos palPos = Pal.PalettePosList[i];

                belegPosRef.NewPaletteRefPos(0,          // "MandantID",
                                             Pal.Versandeinheit, // "Versandeinheit",
                                             Pal.PalettePosition(i).StID, // "StID",
                                             Pal.PalettePosition(i).ReferenzStID, //  "ReferenzStID",
                                             belegPosRef.Menge, //  "Menge",
                                             belegPosRef.MengeBasis, // "MengeBasis",
                                             0, //  "ReferenzBelPosStID",
                                             true);


                // BelegPos.BelPosReferenzListe
                // Initialisieren der BelegRefCharge Lists
                for (int y = 0; y < palPos.ChargeList.Count; y++)
                {
                    PalettePosCharge palCharge = palPos.ChargeList[y];

                    belegPosRef.NewBelPosRefCh(0,
                        0,
                        palCharge.Charge,
                        palCharge.Menge,
                        palCharge.Verfallsdatum,
                        Enumerations.FreigabeStatus.Freigegeben,
                        0,
                        true);
                }

                // Initialisieren der BelegRefSN Lists
                for (int e = 0; e < palPos.SerienNrList.Count; e++)
                {
                    PalettePosSerienNr palSN = palPos.SerienNrList[e];

                    belegPosRef.NewBelPosRefSN(0,
                        palSN.Seriennummer,
                        string.Empty,
                        new DateTime(),
                        0);
                }
                // The capture end time is set for each position when it is built, so positions
                // built later in the loop get later times.
                subPos.MdeErfassungEnde = DateTime.Now;
                // This list is what the method returns. result is returned only when the pallet
                // has no lines.
                bpList4Save.Add(subPos);
                this.initTmpMDEGescanntePositionen(subPos);
            }

            // LPM-2755: erzeuge ggf Ladungsträger Object
            if (Belegart.LadungstraegerAbfrageModus != 0 && Pal.Ladungstraeger != "" && !Belegart.IstKommissionierung)
            {
                string LadungstraegerText = string.Empty;
                string Where;
                BelegLadungstraeger BelLadungstraeger = new BelegLadungstraeger(this._dbManager, this._mandant, this._tools);

                // SQL String für Zusätzliches Ladeungsträgerfeld in der Positions Tabelle
                Where = "WHERE Mandant = " + MandantID + " AND Ladungstraeger = " + Tools.Str2Sql(Pal.Ladungstraeger) + " AND Typ = 0 AND Aktiv = -1";
                LadungstraegerText = (string)_mandant.vntLookup("Bezeichnung", "jallaRex", Where, "");

                BelLadungstraeger.InitBelegLadungstraeger(this.SessionID, 0, Pal.Ladungstraeger, LadungstraegerText, 0, 1);
                this.AddLadungstraeger(BelLadungstraeger);
            }

            // Returnwert

            return bpList4Save;
        }

        /// <summary>Erzeuge für Mischpalette mit Einzelpositionen die Belegpositionen</summary>
        /// <param name="pal">Paletten Objekt</param>
        /// <returns>Liste der erzeuten BelPos</returns>
        private List<BelegPosition> initPositionZuMischPaletteMitEinzelnePalettePosition(Palette pal)
        {
            // Die ausgewählten Positionen der Mischpalette werden einzeln als Belegpositionen übernommen

            var end = false;
            // Pending window messages are processed before the dialog opens, and again after it
            // closes.
            Application.DoEvents();
            DialogResult? result;
            BelegPosition pos = null;
            List<BelegPosition> retPos = new List<BelegPosition>();
            List<Int32> indexList = new List<Int32>();
            bool again;

            // The cursor in use before the dialog is restored once the dialog is closed.
            Cursor cursor = Cursor.Current; // BDE-3022
            // Shows the line-selection dialog of the pallet until the user confirms with at least
            // one line selected. OK with an empty selection shows the dialog again, and any other
            // result ends with null.
            do
            {
                again = false;
                result = pal.OpenPalettePositionen2(out indexList, this); // neu BDE-418
                if (result != DialogResult.OK)
                    end = true;
                if (result == DialogResult.OK && indexList.Count == 0)
                    again = true;
            }
            while (again);
            Cursor.Current = cursor;
            Application.DoEvents();
            if (end)
                return null;

            // Builds one position per selected index, in the order the dialog returned them. Each
            // call also runs the load-carrier step, so it runs once for every selected line.
            for (int i = 0; i < indexList.Count; i++)
            {
                int index = indexList[i];
                // Indices come from the dialog and are used directly on PalettePosList.
                PalettePos palpos = pal.PalettePosList[index];
                // durchlauf der palettenpositionen
                pos = this.InitBelegPosition2MischpaletteAufloesen(pal, palpos);

                retPos.Add(pos);
            }
            return retPos;

        }// end initPositionenZuMischPaletteMitEinzelnePalettePosition

        /// <summary>
        /// Builds a single MishPaletteMitEinzelnePosition position from one pallet line. It marks
        /// the quantity as confirmed, adds the position to BelPosList through
        /// addBelegPositionenSub, records it through initTmpMDEGescanntePositionen, and returns it.
        /// A null line returns null with no side effects.
        /// </summary>
        public BelegPosition InitBelegPosition2MischpaletteAufloesen(Palette pal, PalettePos palPos)
        {
            decimal mengeSoll = 0;
            short belPosMengeNachkommastellen;
            string belPosMengeEinheit;
            short belPosMengeBasisNachkommastellen;
            BelegPositionReferenz belegPosRef;
            BelegPosition subPos = null;
            BelegPosition osp = null;
            List<BelegPosition> bpList4Save = new List<BelegPosition>(); // Liste der neugenerierten Belege

            List<BelegPosition> result = new List<BelegPosition>();

            if (palPos == null)
                return null;

            mengeSoll = 0;
            SetPaletteMengeArt(palPos, out belPosMengeNachkommastellen, out belPosMengeEinheit, out belPosMengeBasisNachkommastellen);
            //Initialisieren der Sub Positionen
            IstTemplatePosition = true;
            subPos = InitBelegPosition(0, pal.BelegJahr, 0, palPos.Artikelnummer, palPos.AuspraegungID, palPos.Artikel.EANNummer,
                palPos.Artikel.Matchcode, palPos.Bezeichnung1, palPos.Bezeichnung2, belPosMengeEinheit, belPosMengeNachkommastellen, belPosMengeBasisNachkommastellen,
                pal.LagerPlatzID, 0, 0, mengeSoll, 0.0000M, 0.0000M, 0.0000M,
                palPos.Artikel.Nachweispflicht, palPos.Artikel.Chargenpflicht,
                pal.Versandeinheit, 0, 0, 1,
                "", 0, 0, 0, true);

            subPos.Palette = pal;
            subPos.Artikel = palPos.Artikel;
            subPos.Typ = Enumerations.PositionTyp.MishPaletteMitEinzelnePosition;
            subPos.StuecklistenTyp = palPos.StuecklistenTyp;  // Stuecklistentyp von PaletPos nehmen
            subPos.MengeNKS = belPosMengeBasisNachkommastellen;
            subPos.MengeBasiseinheit = palPos.MengeBasisEinheit;
            subPos.MengeBasisNKS = palPos.MengeBasisNKS;
            belegPosRef = subPos.InitBelegPositionReferenz(0, 0.0000M, 0.0000M, 0.0000M, 0, "", "", 0, "", "", palPos.ReferenzBelPosStID, true);

            // The target-position lookup runs before the quantity is set, because the quantity
            // branch depends on whether osp was found.
            this.CopyValuesFromSollPosition(subPos, out osp);

            if (!Belegart.IstSollBeleg)
            {
                this.setPaletteMenge2Position(subPos, palPos);
            }
            else if (Belegart.IstSollBeleg && osp == null)
            {
                this.setPaletteMenge2Position(subPos, palPos);
            }
            else if (Belegart.IstSollBeleg && osp != null)
            {
                setPaletteMengeSoll2Position(subPos, palPos, osp);
            }

           
            // Quantities taken from a pallet line count as confirmed. The two list-building
            // methods above do not set this flag.
            subPos.IstMengeBestaetigt = true;
           

            // Must follow the quantity step so that the pallet entry below records the final
            // quantities.
            belegPosRef.Menge = subPos.Menge;
            belegPosRef.MengeBasis = subPos.MengeBasis;

            // Initialisieren der BelPosRef Paletten
            // Initialisieren der BelReferndzPalettenListe

            belegPosRef.NewPaletteRefPos(0,          // "MandantID",
                                         pal.Versandeinheit, // "Versandeinheit",
                                         palPos.StID, // "StID",
                                         palPos.ReferenzStID, //  "ReferenzStID",
                                         belegPosRef.Menge, //  "Menge",
                                         belegPosRef.MengeBasis, // "MengeBasis",
                                         0, //  "ReferenzBelPosStID",
                                         true);


            // BelegPos.BelPosReferenzListe
            // Initialisieren der BelegRefCharge Lists
            for (int y = 0; y < palPos.ChargeList.Count; y++)
            {
                PalettePosCharge palCharge = palPos.ChargeList[y];

                belegPosRef.NewBelPosRefCh(0,
                    0,
                    palCharge.Charge,
                    palCharge.Menge,
                    palCharge.Verfallsdatum,
                    Enumerations.FreigabeStatus.Freigegeben,
                    0,
                    true);
            }

            // Initialisieren der BelegRefSN Lists
            for (int e = 0; e < palPos.SerienNrList.Count; e++)
            {
                PalettePosSerienNr palSN = palPos.SerienNrList[e];

                belegPosRef.NewBelPosRefSN(0,
                    palSN.Seriennummer,
                    string.Empty,
                    new DateTime(),
                    0);
            }

            subPos.MdeErfassungEnde = DateTime.Now;
            IstTemplatePosition = false;
            // The position is added to the document list before being recorded as scanned, and
            // only after the flag has been reset.
            this.addBelegPositionenSub(subPos);
            bpList4Save.Add(subPos);
            this.initTmpMDEGescanntePositionen(subPos);

            // Initilaize Palette Ladungsträger
            if (Belegart.LadungstraegerAbfrageModus != 0 && pal.Ladungstraeger != "" && !Belegart.IstKommissionierung)
            {
                string LadungstraegerText = string.Empty;
                string Where;
                BelegLadungstraeger BelLadungstraeger = new BelegLadungstraeger(this._dbManager, this._mandant, this._tools);

                // SQL String für Zusätzliches Ladeungsträgerfeld in der Positions Tabelle
                Where = "WHERE Mandant = " + MandantID + " AND Ladungstraeger = " + Tools.Str2Sql(pal.Ladungstraeger) + " AND Typ = 0 AND Aktiv = -1";
                LadungstraegerText = (string)_mandant.vntLookup("Bezeichnung", "jallaRex", Where, "");

                BelLadungstraeger.InitBelegLadungstraeger(this.SessionID, 0, pal.Ladungstraeger, LadungstraegerText, 0, 1);
                this.AddLadungstraeger(BelLadungstraeger);
            }
            return subPos;

        }

        /// <summary>
        /// Positions whose MdeBelPosStID is 0 are appended at the end, with Index set to the list
        /// length before the add. For example, with 3 positions present the new one gets Index 3,
        /// its position in the list. Other positions are handed to addBelegPositionSub with the
        /// whole list.
        /// </summary>
        private void addBelegPositionenSub(BelegPosition pos)
        {
            if (pos.MdeBelPosStID == 0)
            {
                pos.Index = this.BelPosList.Count;
                this.BelPosList.Add(pos);
            }
            else
            {
                this.addBelegPositionSub(this.BelPosList, pos);
            }
        }
	}
}
