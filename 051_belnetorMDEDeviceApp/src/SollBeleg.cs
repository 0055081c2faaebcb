/*
 * Loads a Soll-Beleg into DataTables (header, positions and their reference, batch, serial-number
 * and pallet rows): through the abaMDEsp_GetSollBeleg procedure when online, through plain SQL
 * otherwise. It then answers quantity questions about it for an Ist-Beleg captured against it.
 * ReadBeleg must succeed first: it resets state, fills dtBelege, hands the header to the base
 * InitBeleg and loads the row tables the other methods read. BelegPosition objects are built
 * lazily from position rows and cached by row index, and further hashtables remember finished rows
 * and counted Ist positions so repeated passes do not count twice. Suggestions, locking and
 * unlocking go through stored procedures.
 */
using belnetor.MDE.Device.App;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using belnetor.MDE.Shared;
namespace belnetor.MDE.Device.App
{
	/// <summary>
	/// Keeps the Soll rows in public DataTables and derives BelegPosition objects from them on
	/// demand. Header values such as MachineID, SessionID, MdeBelID, Belegart, BelPosList,
	/// ResourcePosition and IsInitialize are inherited from Beleg and set through its InitBeleg, so
	/// most methods here only work after a ReadBeleg call has filled both the header and the
	/// tables.
	/// </summary>
	public class SollBeleg : Beleg
	{
	    /// <summary>
	    /// Header rows of the Soll-Beleg. ReadBeleg replaces this table on every call with either
	    /// the procedure's renamed result table or a local query result, and only its first row is
	    /// ever read.
	    /// </summary>
	    public DataTable dtBelege = new DataTable();   //Daten für Belegdetails 
	    /// <summary>
	    /// Position rows of the Soll-Beleg. A row's index in this table is the key used by
	    /// _htInitialisierteSollPositionen and _htFertigeSollPositionen and the value shown in the
	    /// browse form, so replacing or reordering the table changes what those cached indexes
	    /// point to. LoadBelegPositionen adds a MengeErfasst column that is not read from the
	    /// database; it starts as DBNull on every row.
	    /// </summary>
	    public DataTable dtBelegePositionen = new DataTable();   //Daten für Belegpositionen
	    public DataTable dtBelegePositionenReferenz = new DataTable();   //Daten für Belegpositionenreferenz
	    /// <summary>
	    /// Filled by LoadBelegPositionenCopy from the publisher database and, in lock mode 2,
	    /// swapped into dtBelegePositionen by getNechsteNichtErfasstePosition; it is null when that
	    /// query returned nothing and is set back to null after the swap.
	    /// </summary>
	    public DataTable dtBelegePositionenCopy = null;    //Kopie von dtBelegePositionen
        /// <summary>
        /// Batch rows per reference position. ReadBeleg always loads this table, with the real keys
        /// only when SollChargenModus is above zero, so after a read it is non-null;
        /// InitBelegPosition skips batches only while it is still null.
        /// </summary>
        public DataTable dtBelegePositionenReferenzCh = null;    //Daten für BelegReferenzPositionenChargen
        /// <summary>
        /// Serial-number rows per reference position. Loaded only when SollSeriennummernModus is
        /// above zero, so it can stay null, and InitBelegPosition then builds references without
        /// serial numbers.
        /// </summary>
        public DataTable dtBelegePositionenReferenzSn = null;    //Daten für BelegReferenzPositionenSerien
	    /// <summary>
	    /// Pallet rows per reference position. ReadBeleg loads it with location columns when
	    /// MitRueckverfolgbarkeit is set; OpenSollPalettenForm later replaces it with a narrower
	    /// query that returns only the pallet table's own columns.
	    /// </summary>
	    public DataTable dtBelegePositionenReferenzPal = new DataTable();   //Daten für Belegpositionenreferenz Paletten
	    /// <summary>
	    /// One vector per pairing of a position row with one of its reference rows. Created empty
	    /// by the constructor and filled once by FillSollMenge; FillIstMenge then adds Ist
	    /// quantities into the same objects. Nothing in this class empties it again.
	    /// </summary>
	    public List<PositionVector> PositionVectorList = null;

	    /// <summary>
	    /// Ist positions already counted, keyed by BelegPosition.Counter. MerkenBerechnenePosition
	    /// adds to it and FillIstMenge(list, ...) skips every position whose Counter is in it.
	    /// </summary>
	    private Hashtable _htBerechnenePositionen = new Hashtable();    
        /// <summary>
        /// Ist reference positions already added into a PositionVector, keyed by
        /// BelegPositionReferenz.Counter, so each reference is counted at most once across repeated
        /// FillIstMenge calls.
        /// </summary>
        private Hashtable _htBerechneneRefPositionen = new Hashtable(); 
        /// <summary>
        /// Row indexes of dtBelegePositionen whose rest quantity was found to be zero or below; the
        /// next-position searches skip these rows until ResetFertigeSollPositionen or RessetCash
        /// clears the table.
        /// </summary>
        private Hashtable _htFertigeSollPositionen = new Hashtable();    
        /// <summary>
        /// Cache of BelegPosition objects built from dtBelegePositionen, keyed by row index.
        /// GetBelegPosition(int) fills it, so later changes to a row are not seen until the entry
        /// is dropped with DeleteBelegPositionAusHT or RessetCash.
        /// </summary>
        private Hashtable _htInitialisierteSollPositionen = new Hashtable();
        private DBManager _dbManager = null;
        private Konfigurator _konfigurator = null;
        private Belegarten _belegArten = null; 
        private Tools _tools = null;
        private Mandant _mandant = null;
        /// <summary>
        /// Working list for the position browse form, cleared and rebuilt by the fillSollMenge
        /// methods each time the form opens.
        /// </summary>
        private List<RestPosition> _RestPositionen = new List<RestPosition>(); 
        /// <summary>
        /// Position last returned by a GetNeztPositionVorschlag overload; both set it to null
        /// first, so it stays null when no suggestion was found.
        /// </summary>
        public BelegPosition PositionSollVorschlag;
        /// <summary>
        /// Index chosen in the last OpenBelegPositionFormBlattern call that ended with OK and a
        /// selection.
        /// </summary>
        private int _positionenenListBlatternIndex = 0;

        public DataSet dsSollBelegDataSource = null;

        /// <summary>
        /// One line of the browse list. SollMenge starts as the position's Menge minus
        /// MengeVerarbeitet, IstMenge collects matching Ist quantities, and the list shows
        /// SollMenge minus IstMenge. Index is a row index of dtBelegePositionen or of
        /// ResourcePosition.BelPosSubPosListe, depending on which fill path built the list.
        /// InBearbeitung, SperrStatus and Gespert_von are only set by fillSperrStatus in lock mode
        /// 2.
        /// </summary>
        private class RestPosition
        {
            public int Index;
            public int MdeBelPosID;
            public string Artikelnummer;
            public int AuspraegungID;
            public string Bezeichnung1;
            public int MengeArt;
            public string Mengeneinheit;
            public decimal Umrechnung;
            public int FarbeID;
            public decimal Einzelpreis;
            public decimal SollMenge;
            public decimal IstMenge;
            public short StuecklistenTyp;
            public int MdeBelPosStID;
            public decimal MengeFaktor;
            public string InBearbeitung; 
            public short SperrStatus;
            public string Gespert_von;
        }
      
        /// <summary>
        /// Stores the collaborators the query and form methods need, builds a Tools helper bound to
        /// this mandant and creates the empty PositionVectorList; no data is read until ReadBeleg
        /// is called.
        /// </summary>
        public SollBeleg(Session sesion, DBManager dbManager, Mandant mandant, Belegarten belegArten, MDEGeraet mdeGeraet) : base(sesion, dbManager, mandant, belegArten, mdeGeraet)
        {
            Sesion = sesion;
            MandantID = mandant.MandantID;           
            _dbManager = dbManager;
            _mandant = mandant;           
            _tools = new Tools(_dbManager, MandantID);
            _belegArten = belegArten;
            _konfigurator = _dbManager.Konfiguration;
            // Makes PositionVectorList non-null, so FillSollMenge and FillIstMenge can add to it
            // without a null check.
            InitSollbelegReferenzesTabelle();
        }

        /// <summary>
        /// Replaces all four hashtables, dropping the cached positions, finished rows and counted
        /// Ist positions together. Reset does not do this, so callers that reload a document and
        /// want fresh BelegPosition objects must call this too.
        /// </summary>
        public void RessetCash()
        {
            _htBerechnenePositionen = new Hashtable();
            _htBerechneneRefPositionen = new Hashtable(); 
            _htFertigeSollPositionen = new Hashtable();    
            _htInitialisierteSollPositionen = new Hashtable();    
        }      

        /// <summary>
        /// Runs abaMDEsp_GetSollBeleg with the configured Erfasser, the mandant and the three
        /// document keys, and returns its DataSet unchanged apart from naming the second table. A
        /// null result from ExecuteProcedure is passed through as null.
        /// </summary>
        public DataSet GetSollbeleg(string MachineID, int SessionID, long BelID)
        {
            DataSet data = null;
          
            List<System.Data.SqlClient.SqlParameter> parameters = new List<System.Data.SqlClient.SqlParameter>();
            System.Data.SqlClient.SqlParameter ParaMdeUser = new System.Data.SqlClient.SqlParameter("@MdeUser", System.Data.SqlDbType.VarChar);
            ParaMdeUser.Value = _dbManager.Konfiguration.Settings.Erfasser;
            parameters.Add(ParaMdeUser);

            System.Data.SqlClient.SqlParameter ParaMandant = new System.Data.SqlClient.SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
            ParaMandant.Value = _mandant.MandantID;
            parameters.Add(ParaMandant);

            System.Data.SqlClient.SqlParameter ParaMachineId = new System.Data.SqlClient.SqlParameter("@MachineID", System.Data.SqlDbType.VarChar);
            ParaMachineId.Value = MachineID;
            parameters.Add(ParaMachineId);

            System.Data.SqlClient.SqlParameter ParaSessionID = new System.Data.SqlClient.SqlParameter("@SessionID", System.Data.SqlDbType.Int);
            ParaSessionID.Value = SessionID;
            parameters.Add(ParaSessionID);

            System.Data.SqlClient.SqlParameter ParaBelID = new System.Data.SqlClient.SqlParameter("@MdeBelID", System.Data.SqlDbType.BigInt);
            ParaBelID.Value = BelID;
            parameters.Add(ParaBelID);

            // The header rows are expected in the second result table; indexing Tables[1] throws
            // when the procedure returns only one table, and ReadBeleg turns that into its error
            // message.
            data = _dbManager.ExecuteProcedure("abaMDEsp_GetSollBeleg", parameters);
            if (data != null)
            {
                // DataSet table lookup falls back to a case-insensitive match when only one table
                // fits, so ReadBeleg finds this table under "abaMdebelege" as well.
                data.Tables[1].TableName = "abaMdeBelege";
            }
            return data;
	    }

        //Gibt true zurück , wenn Belegdaten richtig abgelesen sind. Sonst false.
	    public override bool ReadBeleg(string MachineID, int SessionID, long BelID)
        {
            Tools.SystemIdleTimerReset();
            // Clears the previous document first, so a failed read below leaves IsInitialize false
            // and the old position rows gone.
            Reset();
	        DataTable dt = null;
            //------------------------------------------------------------------
            //Belegdaten lesen
            try
            {
                dt = null;

                // Online the header comes from the stored procedure; offline a SQL string with the
                // same four keys is run against the local database.
                if (_dbManager.Konfiguration.Settings.Online)
                {
                    dsSollBelegDataSource = GetSollbeleg(MachineID, SessionID, BelID);
                    // If GetSollbeleg returned null, this line throws and the catch below reports
                    // it, so a missing procedure result behaves like a read error rather than
                    // returning false.
                    dt = dsSollBelegDataSource.Tables["abaMdebelege"];
                    dtBelege = dt;
                }
                else
                {    
                    string sql = "SELECT * FROM abaMDEBelege WHERE Mandant = " + MandantID + " AND MachineID = " + Tools.Str2Sql(MachineID) + " AND SessionID = " + SessionID + " AND MdeBelID = " + BelID;
                    dt = _dbManager.GetDataTable(sql, "abaMDEBelege");
		            dtBelege = dt;
                    dsSollBelegDataSource = null;
                }
                
                // A missing table or an empty result means the document does not exist for these
                // keys; the method returns false without showing a message.
                if (dt == null) return false;
                if (dt.Rows.Count == 0) return false;

                DataRow row = dt.Rows[0];

                // These casts need the exact column types (int, string, long); a DBNull or a
                // different type throws and is reported by the catch block below.
                int _sessionID = (int)row["SessionID"];
                string _machineID = (string)row["MachineID"];
		        long _mdeBelID = (long)row["MdeBelID"];
                // A null MdeBelegkennzeichen is looked up as an empty string, so the Belegart
                // comes from whatever GetBelegart returns for "".
                Belegart _belegart = _belegArten.GetBelegart(row["MdeBelegkennzeichen"] == DBNull.Value ? "" : (string)row["MdeBelegkennzeichen"]);
                string _belegKennzeichen = row["Belegkennzeichen"] == DBNull.Value ? "" : (string)row["Belegkennzeichen"];
                string _belegArt = row["Belegart"] == DBNull.Value ? "" : (string)row["Belegart"];
		        string _empfaenger= row["Empfaenger"] == DBNull.Value ? "" : (string)row["Empfaenger"];
                int _vorgangID = row["VorgangID"] == DBNull.Value ? 0 : (int)row["VorgangID"];
                string _mdeErfasser = row["MdeErfasser"] == DBNull.Value ? "" : (string)row["MdeErfasser"];
                // Flag columns are stored as smallint and converted through
                // Tools.KHKBooleanToBool; DBNull counts as false.
                bool _istVerabeitet= row["IstVerarbeitet"] == DBNull.Value ? false : Tools.KHKBooleanToBool(((short)row["IstVerarbeitet"]));
                bool _istSollBeleg = row["IstSollBeleg"] == DBNull.Value ? false : Tools.KHKBooleanToBool(((short)row["IstSollBeleg"]));
                string _transporteinheit = row["Transporteinheit"] == DBNull.Value ? "" : (string)row["Transporteinheit"];
                string _referenznummer = row["Referenznummer"] == DBNull.Value ? "" : (string)row["Referenznummer"];
                int referenzBelID = row["ReferenzBelID"] == DBNull.Value ? 0 : (int)row["ReferenzBelID"];
                string empfILN = row["EmpfaengerILN"] == DBNull.Value ? "" : (string)row["EmpfaengerILN"];
                string bestellNr = row["Bestellnummer"] == DBNull.Value ? "" : (string)row["Bestellnummer"];
                string _inbearbeitung = row["InBearbeitung"] == DBNull.Value ? "" : (string)row["InBearbeitung"];
                //----------------------
                DateTime _liefertermin = row["Liefertermin"] != DBNull.Value ? (DateTime)row["Liefertermin"] : new DateTime();
                string _projektnummer  = row["Projektnummer"] == DBNull.Value  ? "" : (string)row["Projektnummer"];
                string _projektmatchcode = row["ProjektMatchcode"] == DBNull.Value ? "" : (string)row["ProjektMatchcode"];
                DateTime _endtermin = row["Endtermin"] != DBNull.Value ? (DateTime)row["Endtermin"] : new DateTime();
                int _faBelID = row["FaBelID"] == DBNull.Value ? 0 : (int)row["FaBelID"];
                //----------------------
                string _kostenstelle = row["Kostenstelle"] == DBNull.Value ? "" : (string)row["Kostenstelle"];
                string _kostentraeger = row["Kostentraeger"] == DBNull.Value ? "" : (string)row["Kostentraeger"];
                bool _istSammelbeleg = row["IstSammelbeleg"] == DBNull.Value ? false : Tools.KHKBooleanToBool(((short)row["IstSammelbeleg"]));
                string _refTyp = row["ReferenzTyp"] == DBNull.Value ? "" : (string)row["ReferenzTyp"];
                //----------------------
		        int farbeID = row["FarbeID"] == DBNull.Value ? 0 : (int)row["FarbeID"];
                string belMatchcode = row["Matchcode"] == DBNull.Value ? "" : (string)row["Matchcode"];
                int defZielLagerplatzID = row["DefaultZiellagerplatzID"] == DBNull.Value ? 0 : (int)row["DefaultZiellagerplatzID"];
                string memo = row["Memo"] == DBNull.Value ? "" : (string)row["Memo"];
                short scanModus = row["ScanModus"] == DBNull.Value ? (short)0 : (short)row["ScanModus"];

                // Every header value goes through the base InitBeleg, and ReadBeleg's result is
                // IsInitialize afterwards, so that method decides whether the read counts as
                // successful.
                InitBeleg(_sessionID, _machineID, _mdeBelID, _belegart, _belegKennzeichen, _belegArt, _empfaenger, _vorgangID, _mdeErfasser,
                        _istVerabeitet, _istSollBeleg, _transporteinheit, _referenznummer, referenzBelID, empfILN, bestellNr, _inbearbeitung,
                        _liefertermin, _projektnummer, _projektmatchcode, _endtermin, _faBelID, _kostenstelle, _kostentraeger, _istSammelbeleg, _refTyp, farbeID, belMatchcode,
                        defZielLagerplatzID, memo, scanModus);

                // RowGuid is cast without a null check; a DBNull here throws into the catch block
                // below and resets the object.
                RowGuid = (Guid)row["RowGuid"];

                // Copies matching user-defined columns of the header row into UserFeldes.
                SetBelegUserFeldes(row);
            }
            catch (System.Exception e)
            {
                // Builds the message from text 5036 with {0} replaced by the table name, then
                // appends the method name and the exception text.
                string meldung = Messages.MeldungString(5036);
                meldung = meldung.Replace("{0}", "abaMDEBelege");
                meldung += "\nFunktion - ReadBeleg(MachineID,SessionID,BelID)";
                meldung = meldung + "\n" + e.Message;
                MessageBox.Show(meldung, _tools.AppName,System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation,System.Windows.Forms.MessageBoxDefaultButton.Button1);
                Reset();
                // Reset has just set IsInitialize to false, so this returns false.
                return this.IsInitialize;
            }

            //------------------------------------------------------------------
            //Belegpositionen lesen
            try
            {               
                // Runs after InitBeleg because the reference loaders filter on the MdeBelID
                // property and the branches below read this.Belegart, both of which InitBeleg
                // sets.
                LoadBelegPositionen(MachineID, SessionID, BelID);
                LoadBelegPositionReferenzes(MachineID, SessionID, BelID);
                if ( this.Belegart.SollChargenModus > 0)
                {
                    LoadBelegPositionReferenzesCH(MachineID, SessionID, BelID);
                }
                else
                {
                    // Batch mode is off, but the table is still loaded with an empty MachineID and
                    // SessionID 0, so dtBelegePositionenReferenzCh becomes a table (usually
                    // without matching rows) instead of staying null.
                    LoadBelegPositionReferenzesCH("", 0, 0);
                }

                if ( this.Belegart.SollSeriennummernModus > 0)
                {
                    // Serial numbers are only loaded when serial mode is on; otherwise
                    // dtBelegePositionenReferenzSn keeps its previous value, which is null for a
                    // new object.
                    LoadBelegPositionReferenzesSN(MachineID, SessionID, BelID);
                }
                // Pallet rows are always loaded; InitBelegPosition reads this table without a null
                // check.
                LoadBelegPositionReferenzesPal(MachineID, SessionID, BelID);
            }
            catch (ArgumentNullException e)
            {               
                // The text is assembled from two Strings table entries plus the method name and
                // exception message.
                string meldung = Strings.String("*",26).String;
                meldung = meldung + " " + Strings.String("*",23).String + "!";
                meldung += "\nFunktion - ReadBeleg(MachineID,SessionID,BelID)";
                meldung = meldung + "\n" + e.Message;
                MessageBox.Show(meldung, _tools.AppName,System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation,System.Windows.Forms.MessageBoxDefaultButton.Button1);
                Reset();
            }
	        catch (ErrorCollection err)
	        {
                // Only the first entry of the collection is shown.
                ErrorCollection.ErrorItem errItem = (ErrorCollection.ErrorItem)err.ErrList[0];
                //opens the external error message form
                int ErrorNumber = errItem.Number;
                string ErrorDesc = errItem.Description;
                string Source = errItem.Source;			
                //opens the external error message form
                Messages.ZeigeMeldung(ErrorNumber, Source);
                Reset();
	        }
            // After a caught load error Reset has cleared IsInitialize, so the same return reports
            // failure.
            return this.IsInitialize;
        }   
    
        //Belegpositionen lesen    
        public void LoadBelegPositionen(string MachineID, int SessionID, long BelID)
        {
            System.Text.StringBuilder sbSQL = new System.Text.StringBuilder();
            string sqlWhere = string.Empty;

            // The clause starts with a tab so it can be appended directly after the table name or
            // dropped into the {0} of a configured query.
            sqlWhere = "\tWHERE abaMdeBelegePositionen.Mandant = " + MandantID +
            	  		" AND abaMdeBelegePositionen.MachineID = " + Tools.Str2Sql(MachineID) +
            	  		" AND abaMdeBelegePositionen.SessionID = " + SessionID +
            	  		" AND abaMdeBelegePositionen.MdeBelID = " + BelID;

            // The selection setting comes from Sesion.aktuellerBeleg.Belegart, not from
            // this.Belegart.
            if(this.Sesion.aktuellerBeleg.Belegart.SelektionSollBelegPositionen != 0)
            {
                int grundlage = this.Sesion.aktuellerBeleg.Belegart.SelektionSollBelegPositionen;
                Structurs.Grundlage grund = this._tools.Grundlage(grundlage);
                if (grund.Exist)
                {
                    Structurs.Grundlage aGrundlage = this._tools.Grundlage(grundlage);
                    if(aGrundlage.Wert != "")
                    {
                        string sql = (string)this._tools.Grundlage(grundlage).Wert;
                        sbSQL.Append(sql.Replace("{0}", sqlWhere));
                    }
                    else
                    {
                        sbSQL.Append("SELECT * FROM abaMdeBelegePositionen");
		                sbSQL.Append(sqlWhere);
                        sbSQL.Append(" ORDER BY MdeBelPosID");
                    }
                }
                else
                {
                    sbSQL.Append("SELECT * FROM abaMdeBelegePositionen");
                    sbSQL.Append(sqlWhere);
                    sbSQL.Append(" ORDER BY MdeBelPosID"); 
                }
            }
            else
            {
                sbSQL.Append("SELECT * FROM abaMdeBelegePositionen");
                sbSQL.Append(sqlWhere);
                sbSQL.Append(" ORDER BY MdeBelPosID");                           
            }
   
            Tools.SystemIdleTimerReset();
            Cursor.Current = Cursors.WaitCursor;
		    // Loaded through GetDataTable; a configured query that changes row order changes which
		    // index every cached position has.
		    dtBelegePositionen = _dbManager.GetDataTable(sbSQL.ToString(), "abaMdeBelegePositionen");
            Cursor.Current = Cursors.Default;

		    // MengeErfasst is a client-only column; Add throws a DuplicateNameException if a
		    // configured query already returns a column of that name.
		    dtBelegePositionen.Columns.Add("MengeErfasst", System.Type.GetType("System.Decimal"));
        }
	
	    /// <summary>
	    /// Same query rules as LoadBelegPositionen, but read from the publisher database into
	    /// dtBelegePositionenCopy; used to get current lock columns before searching for the next
	    /// position in lock mode 2.
	    /// </summary>
	    public void LoadBelegPositionenCopy(string MachineID, int SessionID, long BelID)
        {
            System.Text.StringBuilder sbSQL = new System.Text.StringBuilder();
            string sqlWhere = string.Empty;

            sqlWhere = "\tWHERE abaMdeBelegePositionen.Mandant = " + MandantID +
            	  		" AND abaMdeBelegePositionen.MachineID = " + Tools.Str2Sql(MachineID) +
            	  		" AND abaMdeBelegePositionen.SessionID = " + SessionID +
            	  		" AND abaMdeBelegePositionen.MdeBelID = " + BelID;

            if(this.Sesion.aktuellerBeleg.Belegart.SelektionSollBelegPositionen != 0)
            {
                int grundlage = this.Sesion.aktuellerBeleg.Belegart.SelektionSollBelegPositionen;
                Structurs.Grundlage grund = this._tools.Grundlage(grundlage);
                if (grund.Exist)
                {
                    Structurs.Grundlage aGrundlage = this._tools.Grundlage(grundlage);
                    if(aGrundlage.Wert != "")
                    {
                        string sql = (string)this._tools.Grundlage(grundlage).Wert;
                        sbSQL.Append(sql.Replace("{0}", sqlWhere));
                    }
                    else
                    {
                        sbSQL.Append("SELECT * FROM abaMdeBelegePositionen");
		                sbSQL.Append(sqlWhere);
                        sbSQL.Append(" ORDER BY MdeBelPosID");
                    }
                }
                else
                {
                    sbSQL.Append("SELECT * FROM abaMdeBelegePositionen");
                    sbSQL.Append(sqlWhere);
                    sbSQL.Append(" ORDER BY MdeBelPosID"); 
                }
            }
            else
            {
                sbSQL.Append("SELECT * FROM abaMdeBelegePositionen");
                sbSQL.Append(sqlWhere);
                sbSQL.Append(" ORDER BY MdeBelPosID");                           
            }
		    Tools.SystemIdleTimerReset();
		    dtBelegePositionenCopy = _dbManager.GetDataTableFromPublisher(sbSQL.ToString(), "abaMdeBelegePositionen");
		    // A null result leaves dtBelegePositionenCopy null, which the caller treats as "no
		    // position".
		    if (dtBelegePositionenCopy == null) return;
		    //-----------------------------------------------
		    dtBelegePositionenCopy.Columns.Add("MengeErfasst", System.Type.GetType("System.Decimal"));
        }

	    //Belegpositionenreferenz lesen; nur Sollbelegereferenz
	    private void LoadBelegPositionReferenzes(string MachineID, int SessionID, long BelID)
        {
            string sql = "SELECT * FROM abaMdeBelegePositionenReferenz WHERE Mandant = " + MandantID + 
                                                                    " AND MachineID = " +  Tools.Str2Sql(MachineID) +
                                                                    " AND SessionID = " + SessionID +
                                                                    " AND MdeBelID = " + MdeBelID;  
                                   	  
			Tools.SystemIdleTimerReset();
		    Cursor.Current = Cursors.WaitCursor;
		    dtBelegePositionenReferenz = _dbManager.GetDataTable(sql, "abaMdeBelegePositionenReferenz");
		    Cursor.Current = Cursors.Default;
	    }
        
	    /// <summary>
	    /// Loads the pallet rows of the document ordered by GescanntMitVersandeinheit, then
	    /// MdeBelPosPalID. With MitRueckverfolgbarkeit the query joins abaPaletten and
	    /// KHKLagerplaetze and adds PlatzID and Kurzbezeichnung, which InitBelegPosition reads only
	    /// when those columns exist.
	    /// </summary>
	    private void LoadBelegPositionReferenzesPal(string MachineID, int SessionID, long BelID)
        {
            string sql;
            if(this._dbManager.MitRueckverfolgbarkeit)
            {
                // Both joins are LEFT JOINs, so pallets without a location row still appear, with
                // null PlatzID and Kurzbezeichnung.
                sql = "SELECT abaMdeBelegePositionenReferenzPal.*, KHKLagerplaetze.PlatzID,KHKLagerplaetze.Kurzbezeichnung " +
                        " FROM abaMdeBelegePositionenReferenzPal " +
                        " LEFT JOIN abaPaletten ON " +
                        " (abaMdeBelegePositionenReferenzPal.Versandeinheit = abaPaletten.Versandeinheit " +
                        " AND abaMdeBelegePositionenReferenzPal.Mandant = abaPaletten.Mandant) " +
                        " LEFT JOIN KHKLagerplaetze ON " +
                        " (abaPaletten.LagerplatzID = KHKLagerplaetze.PlatzID " +
                        " AND abaPaletten.Mandant = KHKLagerplaetze.Mandant) " +
                        " WHERE abaMdeBelegePositionenReferenzPal.Mandant = " + MandantID + 
                        " AND abaMdeBelegePositionenReferenzPal.MachineID = " + Tools.Str2Sql(MachineID) +
                        " AND abaMdeBelegePositionenReferenzPal.SessionID = " + SessionID +
                        " AND abaMdeBelegePositionenReferenzPal.MdeBelID = " + MdeBelID +
                     " ORDER BY abaMdeBelegePositionenReferenzPal.GescanntMitVersandeinheit, abaMdeBelegePositionenReferenzPal.MdeBelPosPalID "; 
            }
            else
            {
                sql = "SELECT * FROM abaMdeBelegePositionenReferenzPal WHERE Mandant = " + MandantID + 
                                                                    " AND MachineID = " +  Tools.Str2Sql(MachineID) +
                                                                    " AND SessionID = " + SessionID +
                                                                    " AND MdeBelID = " + MdeBelID +
                                                                    " ORDER BY GescanntMitVersandeinheit, MdeBelPosPalID"; 
            }
                                   	  
			Tools.SystemIdleTimerReset();
		    Cursor.Current = Cursors.WaitCursor;
		    dtBelegePositionenReferenzPal = _dbManager.GetDataTable(sql, "abaMdeBelegePositionenReferenzPal");
		    Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Loads batch rows; like the other reference loaders it filters on the MdeBelID property
        /// rather than the BelID argument.
        /// </summary>
        private void LoadBelegPositionReferenzesCH(string MachineID, int SessionID, long BelID)
        {
            string sql = "SELECT * FROM abaMdeBelegePositionenReferenzCH WHERE Mandant = " + MandantID + 
                                                                    " AND MachineID = " +  Tools.Str2Sql(MachineID) +
                                                                    " AND SessionID = " + SessionID +
                                                                    " AND MdeBelID = " + MdeBelID;  
                                   	  
			Tools.SystemIdleTimerReset();
		    Cursor.Current = Cursors.WaitCursor;
		    dtBelegePositionenReferenzCh = _dbManager.GetDataTable(sql, "abaMdeBelegePositionenReferenzCh");
		    Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Loads serial-number rows with the same key filter as the batch loader.
        /// </summary>
        private void LoadBelegPositionReferenzesSN(string MachineID, int SessionID, long BelID)
        {
            string sql = "SELECT * FROM abaMdeBelegePositionenReferenzSN WHERE Mandant = " + MandantID + 
                                                                    " AND MachineID = " +  Tools.Str2Sql(MachineID) +
                                                                    " AND SessionID = " + SessionID +
                                                                    " AND MdeBelID = " + MdeBelID;  
                                   	  
			Tools.SystemIdleTimerReset();
		    Cursor.Current = Cursors.WaitCursor;
		    dtBelegePositionenReferenzSn = _dbManager.GetDataTable(sql, "abaMdeBelegePositionenReferenzSN");
		    Cursor.Current = Cursors.Default;
        }

        private void InitSollbelegReferenzesTabelle()
	    {
		    PositionVectorList = new List<PositionVector>();
	    }

	    //set Variables to the initial value
	    public override void Reset()
	    {
            
		    MachineID = string.Empty;
		    SessionID = 0;
		    MdeBelID = 0;
		    Belegart= null;       
		    Empfaenger = string.Empty;
            VorgangID = 0;
            MdeErfasser = string.Empty;
            Belegdatum = new DateTime(0);
            IstVerarbeitet= false;
		    IstSollBeleg= false;
		    Transporteinheit= string.Empty;
		    Referenznummer= string.Empty;
		    ReferenzBelID = 0;
		    EmpfaengerILN= string.Empty;
		    Bestellnummer= string.Empty;
		    IstTransporteinheitSchliessen= false;
		    Liefertermin= new DateTime(0);
		    Projektnummer = string.Empty;
		    ProjektMatchcode = string.Empty;
		    Endtermin= new DateTime(0);
		    FaBelID = 0;
		    Kostenstelle= string.Empty;
		    Kostentraeger= string.Empty;
            //----------
		    if (this.BelPosList == null)	
            {
                BelPosList = new List<BelegPosition>();
            }
            else
            {
                BelPosList.Clear();
            }
            //----------
            if (BelPosList != null) BelPosList.Clear();
		    if (dtBelegePositionen != null) dtBelegePositionen.Clear();
		    // The reference table is emptied but kept, so methods that count its rows still work
		    // after Reset.
		    dtBelegePositionenReferenz.Clear();
		    dtBelegePositionen = null;
		    //----------
		    IsInitialize = false;
	    }

        /// <summary>
        /// Returns true when at least one reference row has the given VorPosID (a null VorPosID
        /// counts as 0) and any position row anywhere in the document has the given article number;
        /// the article search is not limited to the position that owns the matching reference.
        /// </summary>
        public bool IsArtikelMitVorPosIDInBelegExist(string artikelnummer, int vorPosID)
	    {
            bool artExist = false;

		    for (int i = 0 ; i < dtBelegePositionenReferenz.Rows.Count; i++)
		    {
                DataRow row = dtBelegePositionenReferenz.Rows[i];
                int vorposid = row.IsNull("VorPosID") ? 0 : (int)row["VorPosID"];
			    int mdebelposid = row.IsNull("MdeBelPosID") ? 0 : (int)row["MdeBelPosID"];

                if(vorPosID == vorposid)
                {
                    for (int pos = 0 ; pos < dtBelegePositionen.Rows.Count; pos++)
                    {
                        row = dtBelegePositionen.Rows[pos];
                        string artnummer = row.IsNull("Artikelnummer")? string.Empty : (string)row["Artikelnummer"];
                        if(artikelnummer == artnummer)
                            artExist = true;

                        if(artExist) break;
                    }

                    if(artExist) break;

                }			
		    }

		    return artExist;
        }
	
        //Prüfe ob der Artikel in der Belegpositionenreferenzes schon erfasst wurde
        //wenn der Program in der Artikel-Produktionsmodus laeuft
        public override bool IstArtikelInBelegExist(string artikelnummer, int auspraegungID)
        {
		    DataRow row = null;
		    bool artExist = false;
		
		    if(dtBelegePositionen.Rows.Count == 0) return artExist;

            if(ResourcePosition != null)
            {
                BelegPosition pos = null;
                for(int i= 0; i < ResourcePosition.BelPosSubPosListe.Count; i++)
                {
                    pos = ResourcePosition.BelPosSubPosListe[i];
                    if(pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID)
                    {
                        artExist = true;
                        break;
                    }
                }
                return artExist;
            }

		    for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		    {
			    row = dtBelegePositionen.Rows[i];

			    // The casts need non-null Artikelnummer and AuspraegungID in every row checked; a
			    // DBNull here throws.
			    if((string)row["Artikelnummer"] == artikelnummer && (int)row["AuspraegungID"] == auspraegungID)
			    {
				    artExist = true;
				    break;
				    
			    }			
		    }

		    return artExist;
	    }       
        /*************************************************************************
        Funktion:   getMenge2Beleg()                                             
        Zweck:      Deklarierung der Menge von alle Artikelpositionen...im Beleg 
        Parameter:  none                                                         
        Rueckgabe:  mengeVorHand (decimal)                                       
        ************************************************************************/
	    public override decimal GetMenge2Beleg() 
        {
            decimal mengeVorHand = 0;
		    DataRow row;
		    if(dtBelegePositionen.Rows.Count == 0) return 0;
		    for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		    {
			    row = dtBelegePositionen.Rows[i];
                if(row["Menge"] != DBNull.Value) 
                {
				    mengeVorHand += (decimal)row["Menge"];
			    }			
		    }
		    return mengeVorHand;
	    }
	
        /*******************************************************************************
        Funktion:   getMengeErfasst2Beleg()                                             
        Zweck:      Deklarierung der erfaßte Menge von alle Artikelpositionen...im Beleg
        Parameter:  none                                                                
        Rueckgabe:  mengeErfasst (decimal)                                              
        *******************************************************************************/
	    public decimal GetMengeErfasst2Beleg() 
        {
            decimal mengeErfasst = 0;
		    DataRow row = null;
            if (dtBelegePositionen == null) return 0;
		    if(dtBelegePositionen.Rows.Count == 0) return 0;
		    for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		    {
			    row = dtBelegePositionen.Rows[i];
                if(row["MengeErfasst"] != DBNull.Value) 
                {
				    mengeErfasst += (decimal)row["MengeErfasst"];
			    }
		    }
		    return mengeErfasst;
	    }
	
	
        /****************************************************************************
        Funktion:   getMenge2Artikel()                                             
        Zweck:      Deklarierung der Gesamtmenge von alle Artikelpositionen...im Beleg
        Parameter:  1- artikelnummer (string)                                          
                    2- auspraegungID   (int)                                           
                    3- menge     (decimal)                                             
        Rueckgabe:  gesamtMenge (decimal)                                              
        ***************************************************************************/
     public override decimal GetMenge2Artikel(int mdeBelPosID, string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal mengeUmrechnung, int farbeID, decimal einzelpreis, int mdeBelPosStID)
	    {
            decimal gesamtMenge = 0;
		    DataRow row = null;
            decimal posMenge = 0;
            decimal posMengeBasis = 0;
		    // Returns 0 before looking at ResourcePosition, so an empty or missing table hides the
		    // sub-position quantities as well.
		    if(dtBelegePositionen == null) return gesamtMenge;
		    if (dtBelegePositionen.Rows.Count == 0) return gesamtMenge;
            try
            {
                if(ResourcePosition != null)
                {
                    BelegPosition pos = null;
                    for(int i= 0; i < ResourcePosition.BelPosSubPosListe.Count; i++)
                    {
                        pos = ResourcePosition.BelPosSubPosListe[i];
                        if(pos.MdeBelPosID == mdeBelPosID &&
                            pos.Artikelnummer == artikelnummer && 
                            pos.AuspraegungID == auspraegungID && 
                            pos.MengeArt == mengeArt && 
                            pos.Mengeneinheit == mengeneinheit && 
                            pos.FarbeID == farbeID &&
                            pos.MdeBelPosStID == mdeBelPosStID)
                        {
                            if(pos.Menge != 0) 
                            {
                                if(mengeUmrechnung == 0 || pos.MengeUmrechnung == mengeUmrechnung)
                                {
                                    // Prices are compared as nullable values: equal only when both
                                    // have a value and match, or both are null; a null position
                                    // price never equals the non-null argument here.
                                    Decimal? istPreis = pos.Einzelpreis;
                                    Decimal? sollPreis = einzelpreis;
                                    if(istPreis.GetValueOrDefault() == sollPreis.GetValueOrDefault() 
                                        && istPreis.HasValue == sollPreis.HasValue)
                                    {
                                        gesamtMenge += pos.Menge;
                                    }
                                }
                            }
                        }
	                }
                    // In resource mode the table rows are not consulted at all.
                    return gesamtMenge;
                }
		        for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		        {
			        row = dtBelegePositionen.Rows[i];
                    int posMdeBelPosID = row.IsNull("MdeBelPosID") ? 0 : (int)row["MdeBelPosID"];
                    int posFarbeID = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
                    int postMdeBelPosStID = row.IsNull("MdeBelPosStID") ? 0 : (int)row["MdeBelPosStID"];
                    // The table branch compares the factor stored in the MengeUmrechnung column,
                    // whereas several other methods here derive it as MengeBasis / Menge.
                    decimal posMengeUmrechnung = row.IsNull("MengeUmrechnung") ? 0 : (decimal)row["MengeUmrechnung"];
			        if(posMdeBelPosID == mdeBelPosID &&
                        (string)row["Artikelnummer"] ==  artikelnummer && 
				        (int)row["AuspraegungID"] == auspraegungID && 
				        (Int16)row["Mengeart"] == mengeArt && 
				        (string)row["Mengeneinheit"] == mengeneinheit && 
				        posFarbeID == farbeID &&
				        postMdeBelPosStID == mdeBelPosStID)
			        {
				        if(row["Menge"] != DBNull.Value) 
                        {
                            posMenge = (decimal)row["Menge"];
                        }
                        else
                        {
                            posMenge = 0;
                        }

                        if(row["MengeBasis"] != DBNull.Value) 
                        {
                            posMengeBasis = (decimal)row["MengeBasis"];
                        }
                        else
                        {
                            posMengeBasis = 0;
                        }

                        if(posMenge != 0)
                        {
                            if(mengeUmrechnung == 0 || mengeUmrechnung == posMengeUmrechnung)
                            {
                                // The price cast needs a non-null Einzelpreis; a DBNull throws
                                // into the catch below, which turns the whole result into 0.
                                if((decimal)row["Einzelpreis"] == einzelpreis)
                                {
                                    if(row["Menge"] != DBNull.Value) 
                                        gesamtMenge += (decimal)row["Menge"];
                                }
                            }
                        }

			        }
		        }
            }
            catch(System.Exception e)
            {
                // The message lists the values from the last row examined to help trace the
                // failing row, and the same text with the stack trace goes to the error log.
                string meldung = "GetMenge2Artikel\n" + e.Message + "\nposMenge = " + posMenge.ToString() + "\nposMengeBasis = " + posMengeBasis.ToString() + "\nmengeUmrechnung = " + mengeUmrechnung.ToString() + "\ngesamtMenge = " + gesamtMenge.ToString();
                MessageBox.Show(meldung, "MDE Belege");      
                gesamtMenge = 0;       
                Tools.SaveErrLog(meldung + "\n" +  e.StackTrace);               
            }
		    return gesamtMenge;
	    }

        /// <summary>
        /// Sums MengeBasis over rows matching article, variant, quantity kind, unit, colour and
        /// price; unlike GetMenge2Artikel it does not filter by MdeBelPosID or MdeBelPosStID. The
        /// factor is checked as MengeBasis / Menge: a row with Menge 4 and MengeBasis 48 has factor
        /// 12, so it counts for umrechnung 12 or 0 but not 6. With a ResourcePosition the sub
        /// positions are searched with the same filters.
        /// </summary>
        public override decimal GetMengeBasis2Artikel(string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal umrechnung, int farbeID, decimal einzelpreis)
	    {
            decimal gesamtMengeBasis = 0;
		    DataRow row = null;
            decimal posMenge = 0;
            decimal posMengeBasis = 0;
            if(dtBelegePositionen == null) return gesamtMengeBasis;
		    if (dtBelegePositionen.Rows.Count == 0) return gesamtMengeBasis;
            try
            {
                if(ResourcePosition != null)
                {
                    BelegPosition pos = null;
                    for(int i= 0; i < ResourcePosition.BelPosSubPosListe.Count; i++)
                    {
                        pos = ResourcePosition.BelPosSubPosListe[i];
                        if(pos.Artikelnummer == artikelnummer && 
                            pos.AuspraegungID == auspraegungID && 
                            pos.MengeArt == mengeArt && 
                            pos.Mengeneinheit == mengeneinheit && 
                            pos.FarbeID == farbeID)
                        {
                            if(pos.Menge != 0) 
                            {
                                if(umrechnung == 0 || (pos.MengeBasis / pos.Menge) == umrechnung)
                                {
                                    Decimal? istPreis = pos.Einzelpreis;
                                    Decimal? sollPreis = einzelpreis;
                                    if(istPreis.GetValueOrDefault() == sollPreis.GetValueOrDefault() 
                                        && istPreis.HasValue == sollPreis.HasValue)
                                    {
                                        gesamtMengeBasis += pos.Menge;
                                    }
                                }
                            }
                        }
	                }
                    return gesamtMengeBasis;
                }
		        for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		        {
			        row = dtBelegePositionen.Rows[i];
                    int posFarbeID = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
			        if((string)row["Artikelnummer"] ==  artikelnummer && 
				        (int)row["AuspraegungID"] == auspraegungID && 
				        (Int16)row["Mengeart"] == mengeArt && 
				        (string)row["Mengeneinheit"] == mengeneinheit && 
				        posFarbeID == farbeID)
			        {
				        if(row["Menge"] != DBNull.Value) 
                        {
                            posMenge = (decimal)row["Menge"];
                        }
                        else
                        {
                            posMenge = 0;
                        }

                        if(row["MengeBasis"] != DBNull.Value) 
                        {
                            posMengeBasis = (decimal)row["MengeBasis"];
                        }
                        else
                        {
                            posMengeBasis = 0;
                        }
                        
                        // Rows with Menge 0 are skipped, which also keeps the division below from
                        // dividing by zero.
                        if(posMenge != 0)
                        {
                            if(umrechnung == 0 || (posMengeBasis / posMenge) == umrechnung)
                            {
                                if((decimal)row["Einzelpreis"] == einzelpreis)
                                {
                                    if(row["MengeBasis"] != DBNull.Value) 
                                        gesamtMengeBasis += (decimal)row["MengeBasis"];
                                }
                            }
                        }
			        }
		        }
            }
            catch(System.Exception e)
            {
                string meldung = "GetMengeBasis2Artikel\n" + e.Message + "\nposMenge = " + posMenge.ToString() + "\nposMengeBasis = " + posMengeBasis.ToString() + "\numrechnung = " + umrechnung.ToString() + "\ngesamtMengeBasis = " + gesamtMengeBasis.ToString();
                MessageBox.Show(meldung, "MDE Belege");      
                gesamtMengeBasis = 0;        
                Tools.SaveErrLog(meldung + "\n" +  e.StackTrace);              
            }
		    return gesamtMengeBasis;
	    }
        /// <summary>
        /// Sums MengeBasisMin over all positions with the given article and variant, from the sub
        /// positions when a ResourcePosition is set, otherwise from the rows; nulls and zeros add
        /// nothing.
        /// </summary>
        public decimal GetMengeBasisMin2Artikel(string artikelnummer, int auspraegungID)
	    {
            decimal gesamtMengeBasis = 0;
		    DataRow row = null;
		    if(dtBelegePositionen == null) return gesamtMengeBasis;
		    if (dtBelegePositionen.Rows.Count == 0) return gesamtMengeBasis;            
            try
            {
                if(ResourcePosition != null)
                {
                    BelegPosition pos = null;
                    for(int i= 0; i < ResourcePosition.BelPosSubPosListe.Count; i++)
                    {
                        pos = ResourcePosition.BelPosSubPosListe[i];
                        if(pos.Artikelnummer == artikelnummer && 
                            pos.AuspraegungID == auspraegungID)
                        {
                            if(pos.MengeBasisMin != 0) 
                            {
                                gesamtMengeBasis += pos.MengeBasisMin;
                            }
                        }
	                }
                    return gesamtMengeBasis;
                }
		        for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		        {
			        row = dtBelegePositionen.Rows[i];
			        if((string)row["Artikelnummer"] ==  artikelnummer && (int)row["AuspraegungID"] == auspraegungID)
			        {
				        if(row["MengeBasisMin"] != DBNull.Value) 
                            gesamtMengeBasis += (decimal)row["MengeBasisMin"];
			        }
		        }
            }
            catch(System.Exception e)
            {
                string meldung = "GetMengeBasisMin2Artikel\n" + e.Message + "\nartikelnummer = " + artikelnummer + "\nauspraegungID = " + auspraegungID.ToString();
                MessageBox.Show(meldung, "MDE Belege");          
                gesamtMengeBasis = 0;    
                Tools.SaveErrLog(meldung + "\n" +  e.StackTrace);            
            }

		    return gesamtMengeBasis;
	    }

        /// <summary>
        /// Same as GetMengeBasisMin2Artikel but for MengeBasisMax.
        /// </summary>
        public decimal GetMengeBasisMax2Artikel(string artikelnummer, int auspraegungID)
	    {
            decimal gesamtMengeBasis = 0;
		    DataRow row = null;
		    if(dtBelegePositionen == null) return gesamtMengeBasis;
		    if (dtBelegePositionen.Rows.Count == 0) return gesamtMengeBasis;            
            try
            {
                if(ResourcePosition != null)
                {
                    BelegPosition pos = null;
                    for(int i= 0; i < ResourcePosition.BelPosSubPosListe.Count; i++)
                    {
                        pos = ResourcePosition.BelPosSubPosListe[i];
                        if(pos.Artikelnummer == artikelnummer && 
                            pos.AuspraegungID == auspraegungID)
                        {
                            if(pos.MengeBasisMax != 0) 
                            {
                                gesamtMengeBasis += pos.MengeBasisMax;
                            }
                        }
	                }
                    return gesamtMengeBasis;
                }
		        for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		        {
			        row = dtBelegePositionen.Rows[i];
			        if((string)row["Artikelnummer"] ==  artikelnummer && (int)row["AuspraegungID"] == auspraegungID)
			        {
				        if(row["MengeBasisMax"] != DBNull.Value) 
                            gesamtMengeBasis += (decimal)row["MengeBasisMax"];
			        }
		        }
            }
            catch(System.Exception e)
            {
                string meldung = "GetMengeBasisMax2Artikel\n" + e.Message + "\nartikelnummer = " + artikelnummer + "\nauspraegungID = " + auspraegungID.ToString();
                MessageBox.Show(meldung, "MDE Belege");                
                gesamtMengeBasis = 0;       
                Tools.SaveErrLog(meldung + "\n" +  e.StackTrace);         
            }
		    return gesamtMengeBasis;
	    }




        /*************************************************************************
        Funktion:   getMengeErfasst2Artikel()                                             
        Zweck:      Deklarierung der erfaßte Menge von bestimmte Artikelpositionen...im Beleg             
        Parameter:  1- artikelnummer (string)                                          
                    2- auspraegungID   (int)                                           
                    3- mengeErfasst     (decimal)                                             
        Rueckgabe:  gesamtMenge (decimal)                                              
        ************************************************************************/
        public decimal GetMengeErfasst2Artikel(int mdeBelPosID, string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal umrechnung, int farbeID, decimal einzelpreis, int mdeBelPosStID)
	    {
            decimal gesamtMenge = 0;
		    DataRow row = null;
            decimal posMenge = 0;
            decimal posMengeBasis = 0;
            if(dtBelegePositionen == null) return gesamtMenge;
		    if((dtBelegePositionen.Rows.Count == 0)) return gesamtMenge;
            try
            {
		        for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		        {
			        row = dtBelegePositionen.Rows[i];
                    int posMdeBelPosID = (int)row["MdeBelPosID"];
                    int posFarbeID = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
                    int posMdeBelPosStID = row.IsNull("MdeBelPosStID") ? 0 : (int)row["MdeBelPosStID"];
			        if(posMdeBelPosID == mdeBelPosID &&
                        (string)row["Artikelnummer"] ==  artikelnummer && 
				        (int)row["AuspraegungID"] == auspraegungID && 
				        (Int16)row["Mengeart"] == mengeArt && 
				        (string)row["Mengeneinheit"] == mengeneinheit && 
				        posFarbeID == farbeID &&
				        posMdeBelPosStID == mdeBelPosStID)
			        {
				        if(row["Menge"] != DBNull.Value) 
                        {
                            posMenge = (decimal)row["Menge"];
                        }
                        else
                        {
                            posMenge = 0;
                        }

                        if(row["MengeBasis"] != DBNull.Value) 
                        {
                            posMengeBasis = (decimal)row["MengeBasis"];
                        }
                        else
                        {
                            posMengeBasis = 0;
                        }

                        if(posMenge != 0)
                        {
                            if(umrechnung == 0 || (posMengeBasis / posMenge) == umrechnung)
                            {
                                if((decimal)row["Einzelpreis"] == einzelpreis)
                                {
                                    if(row["MengeErfasst"] != DBNull.Value) 
                                        gesamtMenge += (decimal)row["MengeErfasst"];
                                }
                            }
                        }
			        }
		        }
            }
            catch(System.Exception e)
            {
                string meldung = "GetMengeErfasst2Artikel\n" + e.Message + "\nposMenge = " + posMenge.ToString() + "\nposMengeBasis = " + posMengeBasis.ToString() + "\numrechnung = " + umrechnung.ToString() + "\ngmengeErfasst = " + gesamtMenge.ToString();
                MessageBox.Show(meldung, "MDE Belege");      
                gesamtMenge = 0;           
                Tools.SaveErrLog(meldung + "\n" +  e.StackTrace);       
            }
		    return gesamtMenge;
	    }

        /// <summary>
        /// Open quantity of one Soll position: Soll amount minus what the Ist-Beleg holds, what was
        /// processed earlier and what was captured in this session. For example 10 - 3 - 2 - 1 = 4.
        /// The result can be negative when more was captured than planned; callers treat anything
        /// above 0 as still open.
        /// </summary>
        public decimal GetRestMenge2Position(Beleg istBeleg, BelegPosition sollPos)
	    {
            decimal sollMenge = 0;
            decimal ist = 0;
            decimal verarbeitet = 0;
            decimal erfasst = 0;

            sollMenge = GetMenge2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(),sollPos.MdeBelPosStID);
            ist = istBeleg.GetMenge2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(), sollPos.MdeBelPosStID);
            verarbeitet = GetMengeVerarbeitet2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(), sollPos.MdeBelPosStID);
            erfasst = GetMengeErfasst2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(), sollPos.MdeBelPosStID);
		    decimal restMenge = sollMenge - ist - verarbeitet - erfasst;
		    
            return restMenge;
	    }
	
        /*************************************************************************
        Funktion:   IstMenge2SollbelegErledigt()                                             
        Zweck:      Deklarierung Prüfen ob der Soll->Beleg Erledigt ist          
        Parameter:  1- istBeleg (Beleg)
        Rueckgabe:  true/false (bool)                                              
        ************************************************************************/
        public bool IstMenge2SollbelegErledigt(Beleg istBeleg)
	    {
            decimal sollMenge = 0;
            decimal istMenge = 0;
            decimal verarbeitet = 0;
            decimal gesamtErfasst = 0;
		    DataRow row = null;
            string artikelnummer = "";
            int auspraegungId = 0;
            int mengeArt = 0;
            string mengeneinheit = string.Empty;
            decimal posMenge = 0;
            decimal posMengeBasis = 0;
            decimal umrechnung = 0;
            int farbeId = 0;
            decimal einzelpreis = 0;
            int mdeBelPosStId = 0;

            int posMdeBelPosId = 0;
            bool istErledigt = true;

            // Stays true while tolerance lookups succeed; once getLiferungProzent returns false,
            // the tolerance is not checked for the remaining rows.
            bool istArtLieferProzentPruefen = true;
            if(istBeleg == null) 
                return false;
		    try
		    {
			    for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
			    {
				    row = dtBelegePositionen.Rows[i];

                    posMdeBelPosId= (int)row["MdeBelPosID"];
                        artikelnummer = row.IsNull("Artikelnummer") ? "" : (string)row["Artikelnummer"];
                        auspraegungId = row.IsNull("AuspraegungID") ? 0 : (int)row["AuspraegungID"];
                        mengeArt = row.IsNull("MengeArt") ? 0 : (short)row["MengeArt"];
                        mengeneinheit = row.IsNull("Mengeneinheit") ? string.Empty : (string)row["Mengeneinheit"];
                        posMenge = row.IsNull("Menge") ? 0 : (decimal)row["Menge"];
                        posMengeBasis = row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];
                        farbeId = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
                        einzelpreis = row.IsNull("Einzelpreis") ? 0 : (decimal)row["Einzelpreis"];
                        mdeBelPosStId = row.IsNull("MdeBelPosStID") ? 0 : (int)row["MdeBelPosStID"];

                        // Sub positions (MdeBelPosStID other than 0) are left out, so only
                        // top-level rows decide completion.
                        if(mdeBelPosStId == 0)
                        {
                            if(posMenge != 0)
                            {
                                // The factor is derived from the row; when Menge is 0 the value
                                // from the previous row is kept.
                                umrechnung = posMengeBasis / posMenge;
                            }

                            sollMenge = GetMenge2Artikel(posMdeBelPosId, artikelnummer, auspraegungId, mengeArt, mengeneinheit, umrechnung, farbeId, einzelpreis, mdeBelPosStId);
                            istMenge = istBeleg.GetMenge2Artikel(posMdeBelPosId, artikelnummer, auspraegungId,  mengeArt, mengeneinheit, umrechnung, farbeId, einzelpreis, mdeBelPosStId); 
                            verarbeitet = GetMengeErfasst2Artikel(posMdeBelPosId, artikelnummer, auspraegungId, mengeArt, mengeneinheit, umrechnung, farbeId, einzelpreis, mdeBelPosStId);
                            gesamtErfasst = GetMengeVerarbeitet2Artikel(posMdeBelPosId, artikelnummer, auspraegungId, mengeArt, mengeneinheit, umrechnung, farbeId, einzelpreis, mdeBelPosStId);
						    
                            // Reduces the Soll amount by both subtracted amounts so it can be
                            // compared directly with the Ist amount.
                            sollMenge = sollMenge - verarbeitet - gesamtErfasst; 
                                        
                            if(_dbManager.Konfiguration.Settings.Online)
                            {
                                if(istArtLieferProzentPruefen)
                                {
                                    decimal ueberlieferung;
                                    decimal unterlieferung;
                                    istArtLieferProzentPruefen = this.getLiferungProzent(artikelnummer, istMenge, out ueberlieferung, out unterlieferung);
                                    if(unterlieferung > 0 && sollMenge != 0)
                                    {
                                        // Deviation in percent between Ist and the reduced Soll
                                        // amount. For example Soll 100 and Ist 95 give |100 - 95|
                                        // = 5, so a configured underdelivery of 5 or more accepts
                                        // this row.
                                        decimal diffProzent = Math.Abs(100 - (istMenge * 100 / sollMenge));
                                        if(unterlieferung >= diffProzent)
                                        {
                                            // The row is accepted and the loop moves on without
                                            // the shortfall check below.
                                            continue;
                                        }
                                    }
                            
                                }
                            } 

                            // Any row whose reduced Soll amount exceeds the Ist amount makes the
                            // document open, and the search stops there.
                            if(sollMenge > istMenge)
                            {
                                istErledigt = false;
                                break;
                            }
                        }
			    }
		    }
            catch(System.Exception e)
            {
                string meldung = "IsMenge2SollbelegErledigt\n" + e.Message + "\nposMenge = " + posMenge.ToString() + "\nposMengeBasis = " + posMengeBasis.ToString() + "\numrechnung = " + umrechnung.ToString();
                MessageBox.Show(meldung, "MDE Belege");     
                Tools.SaveErrLog(meldung + "\n" +  e.StackTrace);           
                istErledigt = false;
            }
            return istErledigt;
	    }

        /// <summary>
        /// Wraps GetLieferungProzent for IstMenge2SollbelegErledigt. Returns false when the current
        /// Belegart does not check over- and underdelivery or when the lookup throws, true after a
        /// successful lookup; the out values stay 0 in both false cases. The receiver used is
        /// Sesion.Sollbeleg.Empfaenger.
        /// </summary>
        private bool getLiferungProzent(string artikelnummer, decimal menge, out decimal ueberlieferungProzent, out decimal unterlieferungProzent)
        {
            ueberlieferungProzent = 0;
            unterlieferungProzent = 0;
 
            bool error = true;
            if(!this.Sesion.aktuellerBeleg.Belegart.IstUeberUnterLieferungPruefen) 
                return false;
            try
            {
                this.GetLieferungProzent(this.Sesion.Sollbeleg.Empfaenger, artikelnummer, menge, out ueberlieferungProzent, out unterlieferungProzent);
            }
            catch
            {
                error = false;
            }
            return error;
        }

	    //Ersetzung eine SollPosition
	    public BelegPosition PositionErsetzen(BelegPosition sollPos)
        {
            Artikel artikel = new Artikel(_dbManager, _tools, MandantID, true);
			
			frmInput f0 = new frmInput();
			f0.Text = "Artikel";
			f0.lblInfo.Text = "Artikel";
			f0.ShowDialog();
			string artikelnummerRaw = f0.txtEingabe.Text;
            BarCodeParser barCodeParser = new BarCodeParser(_tools);
		    if (artikelnummerRaw == null || artikelnummerRaw == string.Empty)
		    {
			    return null;
		    }		

            // Long input is parsed as a barcode when EAN search is active; a GTIN found there is
            // preferred, then the parsed content, and otherwise the raw input is kept.
            if( _konfigurator.IsEANSearch(_konfigurator.Settings.Online) && artikelnummerRaw.Length > 13)
            {
                System.Text.StringBuilder raw = new System.Text.StringBuilder(artikelnummerRaw);
                barCodeParser.ParseBarCode(raw);
                if(barCodeParser.Gtin != "")
                {
                    artikelnummerRaw = barCodeParser.Gtin;
                }
                else if(barCodeParser.Content != "")
                {
                    artikelnummerRaw = barCodeParser.Content;
                }             
            }

		    //Artikel lesen nach Matchcode oder nach Klartext Artikelnummer
		    if (_konfigurator.Settings.Online )
		    {
                System.Windows.Forms.Application.DoEvents();
			    artikel.Reset();
                System.Windows.Forms.Cursor.Current= System.Windows.Forms.Cursors.WaitCursor;
                artikel.GetKHKArtikel(_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB, artikelnummerRaw);
                System.Windows.Forms.Cursor.Current= System.Windows.Forms.Cursors.Default;
                System.Windows.Forms.Application.DoEvents();
                artikel.InitArtikelFromPublisher();

                // For purchase documents or order planning, supplier data is read as well, using
                // this document's Empfaenger as account.
                if(Sesion.aktuellerBeleg.Belegart.IstEKBeleg || Sesion.aktuellerBeleg.Belegart.IstBestelldispo)
                {
                    System.Windows.Forms.Cursor.Current= System.Windows.Forms.Cursors.WaitCursor;
                    artikel.GetKHKArtikelLieferant(_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB, artikelnummerRaw);
                    System.Windows.Forms.Cursor.Current= System.Windows.Forms.Cursors.Default;
                    string kto = this.Empfaenger;
                    artikel.InitArtikelLieferantFromPublisher(kto);
                }
		    }
		    else if (!_konfigurator.Settings.Online)
		    {
			    artikel.SuchenArtikel(artikelnummerRaw);
                if(Sesion.aktuellerBeleg.Belegart.IstEKBeleg || Sesion.aktuellerBeleg.Belegart.IstBestelldispo)
                {
                    artikel.InitArtikelLieferant();
                }
		    }
		    else if (artikel == null) return null;

		    // Message 5141 is shown with the entered text as prefix.
		    if (!artikel.IsInitialize)
		    {
                //opens the external error message form
                Messages.ZeigeMeldung(5141, "Artikel '" + artikelnummerRaw + "' ist ");
			    return null;
		    }

            // Position erstellen
		    Sesion.aktuellerBeleg.IstTemplatePosition = true;
		    BelegPosition newSollPos = Sesion.aktuellerBeleg.InitBelegPosition(artikel);
            newSollPos.MachineID = sollPos.MachineID;
            newSollPos.MdeBelID = sollPos.MdeBelID;
            newSollPos.MdeBelPosID = sollPos.MdeBelPosID;
            newSollPos.MdeBelPosStID = sollPos.MdeBelPosStID;
		    Sesion.aktuellerBeleg.IstTemplatePosition = false;
		    newSollPos.Menge = sollPos.Menge;
		    // The base quantity is recomputed with the new article's conversion, so the same Menge
		    // may give a different MengeBasis.
		    newSollPos.MengeBasis = newSollPos.GetBasisMenge(newSollPos.Menge);

            // Must run before sollPos is overwritten below, because the rows are found by
            // sollPos's old article, variant, quantity kind, unit, colour and price. Factor 0
            // keeps each row's Menge.
            this.positionenErsetzen(dtBelegePositionen, sollPos, newSollPos, 0);

            //SollPos aktualisieren 
            sollPos.Artikelnummer = newSollPos.Artikelnummer;
            sollPos.AuspraegungID = newSollPos.AuspraegungID;
            sollPos.Menge = newSollPos.Menge;
            sollPos.MengeBasis = newSollPos.MengeBasis;
            sollPos.MengeArt = newSollPos.MengeArt;
            sollPos.Mengeneinheit = newSollPos.Mengeneinheit;
            sollPos.MengeNKS = newSollPos.MengeNKS;
            sollPos.Bezeichnung1 = newSollPos.Bezeichnung1;
            sollPos.Bezeichnung2 = newSollPos.Bezeichnung2;
            sollPos.Einzelpreis = newSollPos.Einzelpreis;
            sollPos.Nachweispflicht = newSollPos.Nachweispflicht;
            sollPos.Chargenpflicht = newSollPos.Chargenpflicht;
            sollPos.EANNummer = newSollPos.EANNummer;

            // The replacement is applied to the passed object, so every holder of this
            // BelegPosition, including the position cache, sees the new article.
            sollPos.Artikel =  artikel;
            sollPos.IstErsatzartikel = true;          

		    return sollPos;
	    }

        /// <summary>
        /// Same replacement as the interactive overload but with an article the caller already
        /// loaded. A factor other than 0 or 1 recomputes each row's Menge from its MengeBasis; this
        /// overload also copies MengeBasisNKS.
        /// </summary>
        public BelegPosition PositionErsetzen(BelegPosition sollPos, Artikel artikel, decimal UmrechnungsfaktorBME)
        {
            // Position erstellen
		    Sesion.aktuellerBeleg.IstTemplatePosition = true;
		    BelegPosition newSollPos = Sesion.aktuellerBeleg.InitBelegPosition(artikel);
            newSollPos.MachineID = sollPos.MachineID;
            newSollPos.MdeBelID = sollPos.MdeBelID;
            newSollPos.MdeBelPosID = sollPos.MdeBelPosID;
            newSollPos.MdeBelPosStID = sollPos.MdeBelPosStID;
		    Sesion.aktuellerBeleg.IstTemplatePosition = false;
		    newSollPos.Menge = sollPos.Menge;
		    newSollPos.MengeBasis = newSollPos.GetBasisMenge(newSollPos.Menge);

            this.positionenErsetzen(dtBelegePositionen, sollPos, newSollPos, UmrechnungsfaktorBME);

            //SollPos aktualisieren 
            sollPos.Artikelnummer = newSollPos.Artikelnummer;
            sollPos.AuspraegungID = newSollPos.AuspraegungID;
            sollPos.Menge = newSollPos.Menge;
            sollPos.MengeBasis = newSollPos.MengeBasis;
            sollPos.MengeArt = newSollPos.MengeArt;
            sollPos.Mengeneinheit = newSollPos.Mengeneinheit;
            sollPos.MengeNKS = newSollPos.MengeNKS;
            sollPos.MengeBasisNKS = newSollPos.MengeBasisNKS;
            sollPos.Bezeichnung1 = newSollPos.Bezeichnung1;
            sollPos.Bezeichnung2 = newSollPos.Bezeichnung2;
            sollPos.Einzelpreis = newSollPos.Einzelpreis;
            sollPos.Nachweispflicht = newSollPos.Nachweispflicht;
            sollPos.Chargenpflicht = newSollPos.Chargenpflicht;
            sollPos.EANNummer = newSollPos.EANNummer;

            
            sollPos.Artikel = artikel;
            sollPos.IstErsatzartikel = true;          

		    return sollPos;
        }

        /// <summary>
        /// Recomputes the Soll quantity of the rows matching sollPos with the given factor; see
        /// sollMengeUmrechnen.
        /// </summary>
        public void SollMengeUmrechnen(BelegPosition sollPos, decimal umrechnungsfaktorBME)
        {
            this.sollMengeUmrechnen(dtBelegePositionen, sollPos, umrechnungsfaktorBME);
        }

        /// <summary>
        /// Updates every row matching sollPos by article, variant, quantity kind, unit, colour,
        /// factor and price. A factor other than 0 or 1 recomputes Menge from MengeBasis:
        /// MengeBasis 24 with factor 0.5 gives GetMenge(12, MengeArt). MengeBasis is then rewritten
        /// from the new Menge. There is no MdeBelPosID filter, so several rows can change.
        /// </summary>
        private void sollMengeUmrechnen(DataTable dtPositionen, BelegPosition sollPos, decimal umrechnungsfaktorBME)
        {
            DataRow row = null;
            decimal posMenge = 0;
            decimal posMengeBasis = 0;
            for (int i = 0 ; i < dtPositionen.Rows.Count; i++)
		    {
			    row = dtPositionen.Rows[i];
                int farbeId = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
			    if((string)row["Artikelnummer"] ==  sollPos.Artikelnummer &&
                    (int)row["AuspraegungID"] == sollPos.AuspraegungID && 
                    (Int16)row["Mengeart"] == sollPos.MengeArt && 
                    (string)row["Mengeneinheit"] == sollPos.Mengeneinheit && 
                    farbeId == sollPos.FarbeID)
			    {
                    if(row["Menge"] != DBNull.Value) 
                    {
                        posMenge = (decimal)row["Menge"];
                    }
                    else
                    {
                        posMenge = 0;
                    }

                    if(row["MengeBasis"] != DBNull.Value) 
                    {
                        posMengeBasis = (decimal)row["MengeBasis"];
                    }
                    else
                    {
                        posMengeBasis = 0;
                    }
                
                    if(posMenge != 0)
                    {
                        if(sollPos.MengeUmrechnung == 0 || ((posMengeBasis / posMenge) == sollPos.MengeUmrechnung))
                        {
                            // Comparing with the nullable Einzelpreis fails when sollPos has no
                            // price, so such rows are left unchanged.
                            if((decimal)row["Einzelpreis"] == sollPos.Einzelpreis)
                            {
                                if(umrechnungsfaktorBME != 0 && umrechnungsfaktorBME != 1)
                                {
                                    posMenge = sollPos.GetMenge(posMengeBasis * umrechnungsfaktorBME, (Enumerations.MDEMengeArten)sollPos.MengeArt);
                                }
                                    
                                row["Menge"] = posMenge;
                                row["MengeBasis"] = sollPos.GetBasisMenge(posMenge);
                            }
                        }
                    }
			    }
		    }
        }
        /// <summary>
        /// Rewrites every row that matches the old sollPos keys with the article data of
        /// newSollPos. With a factor other than 0 or 1, Menge is recomputed from MengeBasis times
        /// the factor in the new article's quantity kind; otherwise the row's Menge is kept and
        /// only MengeBasis is recomputed with the new article.
        /// </summary>
        private void positionenErsetzen(DataTable dtPositionen, BelegPosition sollPos, BelegPosition newSollPos, decimal umrechnungsfaktorBME)
        {
            DataRow row = null;
            decimal posMenge = 0;
            decimal posMengeBasis = 0;
            for (int i = 0 ; i < dtPositionen.Rows.Count; i++)
		    {
			    row = dtPositionen.Rows[i];
                int farbeId = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
			    if((string)row["Artikelnummer"] ==  sollPos.Artikelnummer &&
                    (int)row["AuspraegungID"] == sollPos.AuspraegungID && 
                    (Int16)row["Mengeart"] == sollPos.MengeArt && 
                    (string)row["Mengeneinheit"] == sollPos.Mengeneinheit && 
                    farbeId == sollPos.FarbeID)
			    {
                    if(row["Menge"] != DBNull.Value) 
                    {
                        posMenge = (decimal)row["Menge"];
                    }
                    else
                    {
                        posMenge = 0;
                    }

                    if(row["MengeBasis"] != DBNull.Value) 
                    {
                        posMengeBasis = (decimal)row["MengeBasis"];
                    }
                    else
                    {
                        posMengeBasis = 0;
                    }
                
                    if(posMenge != 0)
                    {
                        if(sollPos.MengeUmrechnung == 0 || ((posMengeBasis / posMenge) == sollPos.MengeUmrechnung))
                        {
                            if((decimal)row["Einzelpreis"] == sollPos.Einzelpreis)
                            {

                                if(umrechnungsfaktorBME != 0 && umrechnungsfaktorBME != 1)
                                {
                                    posMenge = newSollPos.GetMenge(posMengeBasis * umrechnungsfaktorBME, (Enumerations.MDEMengeArten)newSollPos.MengeArt);
                                }
                                                        
                                row["Artikelnummer"] = newSollPos.Artikelnummer;
                                row["AuspraegungID"] = newSollPos.AuspraegungID;
                                row["Menge"] = posMenge;
                                row["MengeBasis"] = newSollPos.GetBasisMenge(posMenge);
                                row["Mengeart"] = newSollPos.MengeArt;
                                row["Mengeneinheit"] = newSollPos.Mengeneinheit;
                                row["Bezeichnung1"] = newSollPos.Bezeichnung1;
                                row["Bezeichnung2"] = newSollPos.Bezeichnung2;
                                row["Einzelpreis"] = newSollPos.Einzelpreis;
                                row["Nachweispflicht"] = newSollPos.Nachweispflicht;
                                row["Chargenpflicht"] = newSollPos.Chargenpflicht;
                                row["EANNummer"] = newSollPos.EANNummer;

                                
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the storage location for the next open quantity of an article. It adds up Menge
        /// over the matching rows in table order; the first row where this total exceeds IstMenge
        /// gives its LagerPlatzID. For rows of 5 and 5 and IstMenge 7, the second row is chosen. If
        /// that row has no location, the article's main location is read. Returns 0 when no row
        /// passes IstMenge or on error.
        /// </summary>
        public int GetSollLager2Position(string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal umrechnung, int farbeID, decimal IstMenge, decimal einzelpreis)
	    {
		    int Lager = 0;

		    if(dtBelegePositionen.Rows.Count == 0) return 0;

            DataRow row = null;
            decimal sollMengeGesamt = 0;
            decimal posMenge = 0;
            decimal posMengeBasis = 0;
            try
            {
		        for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		        {
			        row = dtBelegePositionen.Rows[i];
                    int posFarbeID = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];

                    if((string)row["Artikelnummer"] == artikelnummer && 
                        (int)row["AuspraegungID"] == auspraegungID && 
                        (Int16)row["Mengeart"] == mengeArt && 
                        (string)row["Mengeneinheit"] == mengeneinheit && 
	                    posFarbeID == farbeID)
			        {
				        if(row["Menge"] != DBNull.Value) 
                        {
                            posMenge = (decimal)row["Menge"];
                        }
                        else
                        {
                            posMenge = 0;
                        }

                        if(row["MengeBasis"] != DBNull.Value) 
                        {
                            posMengeBasis = (decimal)row["MengeBasis"];
                        }
                        else
                        {
                            posMengeBasis = 0;
                        }

                        if(posMenge != 0)
                        {
                            if(umrechnung == 0 || (posMengeBasis / posMenge) == umrechnung)
                            {
                                if((decimal)row["Einzelpreis"] == einzelpreis)
                                {
                                    if(row["Menge"] != DBNull.Value) 
                                        sollMengeGesamt += (decimal)row["Menge"];

                                    if(sollMengeGesamt > IstMenge)
                                    {
                                        if(row["LagerPlatzID"] == DBNull.Value)
                                        {
                                            Lager = 0;
                                        }
                                        else
                                        {
                                            Lager = (int)row["LagerPlatzID"];
                                        }

                                        // A row with its own location wins; only a missing or zero
                                        // LagerPlatzID falls through to the article's main
                                        // location.
                                        if(Lager != 0) break;
                                        //Hauptlager ermitteln
                                        Artikel artikel = new Artikel(_dbManager, _tools, MandantID, false);
                                        artikel.ReadArtikelKHKByArtikelNummer(artikelnummer);
                                        Lager = artikel.HauptlagerplatzID;
                                        artikel = null;
                                        break;
                                    }
                                }
                            }
                        }
			        }
		        }
            }
            catch(System.Exception e)
            {
                string meldung = "GetSollLager2Position\n" + e.Message + "\nposMenge = " + posMenge.ToString() + "\nposMengeBasis = " + posMengeBasis.ToString() + "\numrechnung = " + umrechnung.ToString() + "\nsollMengeErfasst = " + sollMengeGesamt.ToString();
                MessageBox.Show(meldung, "MDE Belege"); 
                Lager = 0;          
                Tools.SaveErrLog(meldung + "\n" +  e.StackTrace);       
            }

		    return Lager;
	    }

        /// <summary>
        /// Collects the batch names of the references of BelPosList entries that match all keys
        /// exactly; here a factor of 0 only matches positions whose factor is 0. Returns null when
        /// the document is not initialized, BelPosList is empty or the Belegart has no Soll batch
        /// input. Duplicate batch names are kept.
        /// </summary>
        public List<string> GetSollChargen(int mdeBelPosId, string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal umrechnung, int farbeID, decimal einzelpreis)
        {
            if(!this.IsInitialize) 
                return null;

            if(this.BelPosList.Count == 0)
                return null;

            if(this.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden) return null;

            List<string> chargen = new List<string>();
            BelegPosition pos = null;
            BelegPositionReferenz aktPositionReferenz = null;
            BelegPositionReferenzCh aktPositionReferenzCh = null;
            for (int i = 0 ; i < this.BelPosList.Count; i++)
			{
                pos = this.BelPosList[i];
			    if(pos.MdeBelPosID == mdeBelPosId && 
                    pos.Artikelnummer == artikelnummer && 
                    pos.AuspraegungID == auspraegungID && 
                    pos.MengeArt == mengeArt && 
                    pos.Mengeneinheit == mengeneinheit && 
                    pos.MengeUmrechnung == umrechnung && 
                    pos.FarbeID == farbeID)
                {
                    Decimal? istPreis = pos.Einzelpreis;
                    Decimal? sollPreis = einzelpreis;
                    if(istPreis.GetValueOrDefault() == sollPreis.GetValueOrDefault() 
                        && istPreis.HasValue == sollPreis.HasValue)
                    {
					    //für Erfassungsoptionen mit Fremdmengen-/Fremdchargenerfassung muss
					    //die MDE-Sollposition mit ihren Referenzpositionen als Vorschlag angezeigt werden!	    
					    for (int j = 0 ; j < pos.BelPosReferenzListe.Count; j++)
					     {
							aktPositionReferenz = (BelegPositionReferenz)pos.BelPosReferenzListe[j];
							for (int k = 0 ; k < aktPositionReferenz.BelPosReferenzChListe.Count; k++)
						      {
									aktPositionReferenzCh = (BelegPositionReferenzCh)aktPositionReferenz.BelPosReferenzChListe[k];
							      chargen.Add(aktPositionReferenzCh.Charge);
						      }
				          }
                    }				
			    }
            }
            return chargen;
        }

        /// <summary>
        /// Setzen Soll-Beleg entsperren
        /// </summary>	
        public int BelegEntsperren()
        {
            int erg = 0;
            if(!this.IsInitialize) 
                return erg;

            if(!_dbManager.Konfiguration.Settings.Online) return erg;
            if(this.Belegart.SollbelegSperrModus == (int)Sollbeleg.EnumSollbelegSperrmodus.keine_Sperrung) return erg;

            List<System.Data.SqlClient.SqlParameter> parameters = new List<System.Data.SqlClient.SqlParameter>();
            System.Data.SqlClient.SqlParameter ParaScanerMachineID = new System.Data.SqlClient.SqlParameter("@ScanerMachineID", System.Data.SqlDbType.VarChar);
            ParaScanerMachineID.Value = _dbManager.Konfiguration.Settings.Erfasser;
            parameters.Add(ParaScanerMachineID);

            System.Data.SqlClient.SqlParameter ParaMandant = new System.Data.SqlClient.SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
            ParaMandant.Value = _mandant.MandantID;
            parameters.Add(ParaMandant);

            System.Data.SqlClient.SqlParameter ParaMachineId = new System.Data.SqlClient.SqlParameter("@MachineID", System.Data.SqlDbType.VarChar);
            ParaMachineId.Value = MachineID;
            parameters.Add(ParaMachineId);

            System.Data.SqlClient.SqlParameter ParaSessionID = new System.Data.SqlClient.SqlParameter("@SessionID", System.Data.SqlDbType.Int);
            ParaSessionID.Value = SessionID;
            parameters.Add(ParaSessionID);

            System.Data.SqlClient.SqlParameter ParaBelID = new System.Data.SqlClient.SqlParameter("@MdeBelID", System.Data.SqlDbType.BigInt);
            ParaBelID.Value = MdeBelID;
            parameters.Add(ParaBelID);

            _dbManager.ExecuteProcedure("abaMDEsp_SollBelegEntschperren", parameters);
            return erg;
        }

        //Beleg als bearbeitet markieren
        public void SetBelegBearbeitet()
        {
            if(!this.IsInitialize) 
                return;

            string sql = "UPDATE abaMdeBelege Set "+ 
	                    " IstBearbeitet = -1" +
		                " WHERE Mandant = " + MandantID +
					    " AND MachineID = " + Tools.Str2Sql(MachineID) +
					    " AND SessionID = " + SessionID +
					    " AND MdeBelID = " + MdeBelID;	
            _dbManager.ExecuteNonQuery(sql);
            _dbManager.ExecuteNonQueryCE(sql);
        }

        //Beleg als bearbeitet markieren
        public int SetBelegBearbeitetOnPublisher()
        {
            string sql;
            int erg = 0;
            if(!this.IsInitialize) 
                return erg;

            sql = "UPDATE abaMdeBelege Set "+ 
	                    " IstBearbeitet = -1" +
		                " WHERE Mandant = " + MandantID +
					    " AND MachineID = " + Tools.Str2Sql(MachineID) +
					    " AND SessionID = " + SessionID +
					    " AND MdeBelID = " + MdeBelID;	

            erg = _dbManager.ExecuteNonQueryPublisher(sql);		
           
            return erg;
        }

        //Beleg als verarbeitet markieren
        public int SetBelegVerarbeitetOnPublisher()
        {
            string sql;
            int erg = 0;
            if(!this.IsInitialize) 
                return erg;

            sql = "UPDATE abaMdeBelege Set "+ 
	                    " IstVerarbeitet = -1" +
		                " WHERE Mandant = " + MandantID +
					    " AND MachineID = " + Tools.Str2Sql(MachineID) +
					    " AND SessionID = " + SessionID +
					    " AND MdeBelID = " + MdeBelID;	
            erg = _dbManager.ExecuteNonQueryPublisher(sql); 
            return erg;
        }

        //Beleg als verarbeitet markieren
        public void SetBelegVerarbeitet()
        {
            if(!this.IsInitialize) 
                return;

            string sql = "UPDATE abaMdeBelege Set "+ 
	                    " IstVerarbeitet = -1" +
		                " WHERE Mandant = " + MandantID +
					    " AND MachineID = " + Tools.Str2Sql(MachineID) +
					    " AND SessionID = " + SessionID +
					    " AND MdeBelID = " + MdeBelID;	
            _dbManager.ExecuteNonQuery(sql);
            _dbManager.ExecuteNonQueryCE(sql);
        }

        /// <summary>
        /// Reads the over- and underdelivery percentages for an account, article and quantity from
        /// the publisher procedure; values are taken from the first result row and stay 0 when
        /// there is no result, no row or a null column. Exceptions from the call are not caught
        /// here.
        /// </summary>
        public void GetLieferungProzent(string kto, string artikelnummer, decimal menge, out decimal ueberlieferungProzent, out decimal unterlieferungProzent)
        {
            ueberlieferungProzent = 0;
            unterlieferungProzent = 0;

            // The EXEC text is built by string.Format with the string values already quoted or
            // converted by Tools; the quantity passes through Decimal2SqlString.
            string sql = string.Format("EXEC [abaMDEsp_getArtikelUeberUnterLieferungProzent] {0},{1},{2},{3}",new string[]{this._mandant.MandantID.ToString(), Tools.Str2Sql(artikelnummer), Tools.Str2Sql(kto), Tools.Decimal2SqlString(menge.ToString())});
            DataSet ds = _dbManager.GetDataSetFromPublisher(sql, "ArtikelUeberUnterLieferungProzent");

            if(ds != null)
            {
                if(ds.Tables[0].Rows.Count > 0 )
                {
                    DataRow row = ds.Tables[0].Rows[0];
                    ueberlieferungProzent = row.IsNull("UeberlieferungProzent") ? 0 : (decimal)row["UeberlieferungProzent"];
                    unterlieferungProzent = row.IsNull("UnterlieferungProzent") ? 0 : (decimal)row["UnterlieferungProzent"];
                }
            }
            sql = null;
        }

        /// <summary>
        /// Adds MengeErfasst to the first row matching article, variant, quantity kind, unit,
        /// colour, factor (MengeBasis / Menge) and price. Unlike the read methods, umrechnung 0
        /// matches no row here. A row holding 2 with an added 3 ends at 5; a DBNull value is
        /// replaced by the added amount. Errors show message 5273.
        /// </summary>
        public void SetMengeErfasst2Artikel(string artikelnummer, int auspraegungID, decimal MengeErfasst, int mengeArt, string mengeneinheit, decimal umrechnung, int farbeID, decimal einzelpreis)
	    {
		    DataRow row = null;
		    if(dtBelegePositionen.Rows.Count == 0) return;

            decimal posMenge = 0;
            decimal posMengeBasis = 0;

            try
            {
                for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
                {
                    row = dtBelegePositionen.Rows[i];
                    int posFarbeID = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];

                    if((string)row["Artikelnummer"] ==  artikelnummer && 
                        (int)row["AuspraegungID"] == auspraegungID && 
                        (Int16)row["MengeArt"] == mengeArt && 
                        (string)row["Mengeneinheit"] == mengeneinheit && 
                        posFarbeID == farbeID)
                    {
                        posMenge = row.IsNull("Menge") ? 0 : (decimal)row["Menge"];
                        posMengeBasis = row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];
                        if(posMenge != 0)
                        {
                            if(umrechnung != 0 && (posMengeBasis / posMenge) == umrechnung) 
                            {
                                if((decimal)row["Einzelpreis"] == einzelpreis)
                                {
                                    if(row["MengeErfasst"] != DBNull.Value) 
                                    {
                                        row["MengeErfasst"] = (decimal)row["MengeErfasst"] + MengeErfasst;
                                    }
                                    else
                                    {
                                        row["MengeErfasst"] = MengeErfasst;
                                    }
                                    break;
                                }
                            }
                        }
                    }
                }    
            }
            catch(System.Exception e)
            {
                Messages.ZeigeMeldung(5273, "SetMengeErfasst2Artikel " + e.Message);
            }
	    }
	
	    //overload
        public BelegPosition GetBelegPosition( int Index)
	    {
            BelegPosition pos = null;
            if(Index >= dtBelegePositionen.Rows.Count) return pos;

		    if(_htInitialisierteSollPositionen.Contains(Index))
		    {
			    //Zugriff auf existierende SollPosition
			    pos = (BelegPosition)_htInitialisierteSollPositionen[Index];
		    }
		    else
		    {
			    //neue SollPosition neu initialisieren
			    DataRow row = dtBelegePositionen.Rows[Index];
			    // Built with zusammenFueren true, so sub positions whose MdeBelPosStID points to
			    // this row are attached now.
			    pos = this.InitBelegPosition(row, true);
                pos.Index = Index;
			    //Soll-Position für die aktuelle Erfassung zwichenspeichern
			    _htInitialisierteSollPositionen.Add(Index, pos);				
		    }
		    return pos;
	    }
        /// <summary>
        /// Reloads the pallet rows whose reference has MengeVerarbeitet 0, builds one entry per
        /// shipping unit and opens frmVersandVK. Returns true only when the form ends with OK and
        /// reports at least one recognized unit, after which the current Ist-Beleg builds its
        /// positions from them. istSollBelegBearbeitet is taken from the form on every path.
        /// </summary>
        public bool OpenSollPalettenForm(out bool  istSollBelegBearbeitet)
        {//Brauser zurücksetzen
            BrauserFields brauserFields = new BrauserFields(_dbManager);

		    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            Application.DoEvents();

            //Versandeinheiten holen
            string sql = "SELECT abaMdeBelegePositionenReferenzPal.*  " +
                    "FROM abaMdeBelegePositionenReferenzPal " +
                    "WHERE Mandant = {0} AND MachineID = {1} AND SessionID = {2} AND MdeBelID = {3} " +
                    "AND ReferenzBelPosID IN" +
                    "(select ReferenzBelPosID from abaMdeBelegePositionenReferenz WHERE Mandant = {0} AND MachineID = {1} AND SessionID = {2} AND MdeBelID = {3} AND MengeVerarbeitet = 0) " +
                    "ORDER BY GescanntMitVersandeinheit, MdeBelPosPalID";

            // The same four values fill both the outer query and the subquery; the string array is
            // passed as the format arguments.
            sql = string.Format(sql, new string[]{this.MandantID.ToString(), Tools.Str2Sql(this.MachineID), this.SessionID.ToString(), this.MdeBelID.ToString()});
            // Replaces dtBelegePositionenReferenzPal with this narrower result, which has no
            // PlatzID or Kurzbezeichnung columns even when the read query had joined them.
            this.dtBelegePositionenReferenzPal = this._dbManager.GetDataTable(sql, "abaMdeBelegePositionenReferenzPal");

            List<Structurs.VersandVKSollPaletten> sollList = new List<Structurs.VersandVKSollPaletten>();
            List<long> geskennteList = new List<long>();
            sollList = this.GetSollVEList();
            frmVersandVK frm = new frmVersandVK(_dbManager, Sesion.aktuellerBeleg, sollList, geskennteList);

            System.Windows.Forms.Cursor.Current = Cursors.Default;

            bool istVeGeskennt = false;
            System.Windows.Forms.Application.DoEvents();
		    System.Windows.Forms.DialogResult result = frm.ShowDialog();
		    istSollBelegBearbeitet = frm.IstSollBelegBearbeitet;
            if(result == System.Windows.Forms.DialogResult.OK && frm.GeskennteVEKinderUndVater.Count > 0)
            {
                istVeGeskennt = true;
                Sesion.aktuellerBeleg.InitBelegPositionenZuSollBelegMitSollPaletten(frm.GeskennteVEKinderUndVater);
            }

            frm.Dispose();
		    frm = null;

            return istVeGeskennt; 
        }    

        //Suche nach BelegPosition in der Paletten
        public BelegPosition GetBelegPosition(string ve)
        {
            if(this.dtBelegePositionenReferenzPal == null) return null;
            
            DataRow rowSuchen = null;

            BelegPosition pos = null;
            int mdeBelPosID = 0;
            int index = -1;
            //hole mdeBelPosId
            for (int i = 0 ; i < dtBelegePositionenReferenzPal.Rows.Count; i++)
            {
                rowSuchen = dtBelegePositionenReferenzPal.Rows[i];
                if((rowSuchen.IsNull("Versandeinheit") ? 0 : (long)rowSuchen["Versandeinheit"]).ToString() == ve)
                {
                    mdeBelPosID = (int)rowSuchen["MdeBelPosId"];
                    break;
                }
            }

            //hole index
            if(mdeBelPosID > 0)
            {
                for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
                {
                    rowSuchen = dtBelegePositionen.Rows[i];
                    if((int)rowSuchen["MdeBelPosId"] ==mdeBelPosID)
                    {
                        mdeBelPosID = (int)rowSuchen["MdeBelPosId"];
                        index = i;
                        break;
                    }
                }
            }

            if(index != -1)
            {
                pos = this.GetBelegPosition(index);
            }


            return pos;
        }

        /// <summary>
        /// Drops one cached position so the next GetBelegPosition(index) rebuilds it from the
        /// current row.
        /// </summary>
        public void DeleteBelegPositionAusHT(int index)
        {
            if(_htInitialisierteSollPositionen == null) return;
            if(_htInitialisierteSollPositionen.Contains(index))
            {
                _htInitialisierteSollPositionen.Remove(index);
            }
        }

        /// <summary>
        /// Calls abaspMDEGetNextPosition with the Ist document and this Soll document, using the
        /// Ist Belegart's initial location; the returned table is discarded. Production mode 0 is
        /// passed when the current Belegart runs in online production mode, otherwise -1.
        /// </summary>
        public void InitSollBelegZuVorschlagPosition(Beleg istBeleg)
        {
            int referenzKommissionierung = istBeleg.Belegart.InitialerLagerplatz;
            int produktionModus = -1;
            if(Sesion.aktuellerBeleg.Belegart.OnlineProduktionModus > 0)
            {
                produktionModus = 0;
            }
            else
            {
                produktionModus = -1;
            }

            this.mdeGetNextPosition(this.MandantID, this._dbManager.Konfiguration.MachineID, istBeleg.MdeBelID, 0, 
                        string.Empty, 0, 0, referenzKommissionierung, 
                        this.MachineID, this.MdeBelID, 0, 0, 0, "", 0, 0, produktionModus, _mandant.Erfasser, istBeleg.Belegart.Kennzeichen);
        }

        /// <summary>
        /// Asks the procedure for the next position to work on and returns the matching cached Soll
        /// position with the suggested location written into it. Location 0 is replaced by the
        /// Belegart's initial location. In production mode 1, 0 is passed without a
        /// ResourcePosition and its MdeBelPosStID with one; otherwise -1. Returns null when the
        /// procedure gives no row or no position row can be found.
        /// </summary>
        public BelegPosition GetNeztPositionVorschlag(Beleg istBeleg, int lager)
        {
            this.PositionSollVorschlag = null;
            DataTable dtIgnore = null;
            if(lager == 0)
            {
                lager = this.Belegart.InitialerLagerplatz;
            }

            int produktionModus = -1;
            if(this.Belegart.OnlineProduktionModus == 1)
            {
                if(this.ResourcePosition == null)
                {
                    produktionModus = 0;
                }
                else
                {
                    produktionModus = this.ResourcePosition.MdeBelPosStID;
                }
            }
            else
            {
                produktionModus = -1;
            }

            dtIgnore = this.mdeGetNextPosition(this.MandantID, this._dbManager.Konfiguration.MachineID, istBeleg.MdeBelID, 0, 
                        string.Empty, 0, 0, lager, 
                        this.MachineID, this.MdeBelID, 0, 0, 0, "", 0, 0, produktionModus, _mandant.Erfasser, istBeleg.Belegart.Kennzeichen);
            if(dtIgnore == null)
                return null;

            if(dtIgnore.Rows.Count == 0)
                return null;

            int mdeBelPosId = dtIgnore.Rows[0].IsNull("MdeBelPosId") ? 0 : (int)dtIgnore.Rows[0]["MdeBelPosId"];
            int lagerplatzID = dtIgnore.Rows[0].IsNull("LagerplatzID") ? 0 : (int)dtIgnore.Rows[0]["LagerplatzID"];
            int refPos = dtIgnore.Rows[0].IsNull("ReferenzBelPosID") ? 0 : (int)dtIgnore.Rows[0]["ReferenzBelPosID"];
            int mdeBelPosIndex = -1;
            // A negative location from the procedure is stored as 0.
            if(lagerplatzID < 0) lagerplatzID = 0;

            DataRow row = null;
            if(mdeBelPosIndex == -1)
            {
                for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
		        {
                    row = this.dtBelegePositionen.Rows[i];
                    if((int)row["MdeBelPosId"] == mdeBelPosId)
                    {
                        mdeBelPosIndex = i;
                        break;
                    }
                }
            }

            //Fremdartikel
            if(mdeBelPosIndex == -1)
            {
                //hole mdeBelPosId
                for (int i = 0 ; i < this.dtBelegePositionenReferenz.Rows.Count; i++)
                {
                    row = this.dtBelegePositionenReferenz.Rows[i];
                    if((int)row["ReferenzBelPosID"] == refPos)
                    {
                        mdeBelPosId = (int)row["MdeBelPosId"];
                        break;
                    }
                }

                //hole index
                if(mdeBelPosId > 0)
                {
                    for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
                    {
                        row = this.dtBelegePositionen.Rows[i];
                        if((int)row["MdeBelPosId"] == mdeBelPosId)
                        {
                            mdeBelPosIndex = i;
                            break;
                        }
                    }
                }
            }

            if(mdeBelPosIndex == -1)
                return null;


            BelegPosition pos = null;
            pos = this.GetBelegPosition(mdeBelPosIndex);
            // Writes into the cached object, so this location stays on the position for every
            // later holder of it.
            pos.LagerplatzID = lagerplatzID;
            this.PositionSollVorschlag = pos;
            return pos;           
        }
  
        /// <summary>
        /// Same lookup as the location overload, but passes the selected position's article,
        /// variant and MdeBelPosID and location 0, so the suggestion is tied to that position.
        /// </summary>
        public BelegPosition GetNeztPositionVorschlag(Beleg istBeleg, BelegPosition ausgewaehlteSollPos)
        {
            this.PositionSollVorschlag = null;
            DataTable dtIgnore = null;
     
            int produktionModus = -1;
            if(this.Belegart.OnlineProduktionModus == 1)
            {
                if(this.ResourcePosition == null)
                {
                    produktionModus = 0;
                }
                else
                {
                    produktionModus = this.ResourcePosition.MdeBelPosStID;
                }
            }
            else
            {
                produktionModus = -1;
            }

            dtIgnore = this.mdeGetNextPosition(this.MandantID, this._dbManager.Konfiguration.MachineID, istBeleg.MdeBelID, 0, 
                        ausgewaehlteSollPos.Artikelnummer, ausgewaehlteSollPos.AuspraegungID, 0, 0,
                        this.MachineID, this.MdeBelID, ausgewaehlteSollPos.MdeBelPosID, 0, 0, "", 0, 0, produktionModus, _mandant.Erfasser, istBeleg.Belegart.Kennzeichen);
            if(dtIgnore == null)
                return null;

            if(dtIgnore.Rows.Count == 0)
                return null;

            int mdeBelPosId = dtIgnore.Rows[0].IsNull("MdeBelPosId") ? 0 : (int)dtIgnore.Rows[0]["MdeBelPosId"];
            int lagerplatzID = dtIgnore.Rows[0].IsNull("LagerplatzID") ? 0 : (int)dtIgnore.Rows[0]["LagerplatzID"];
            int refPos = dtIgnore.Rows[0].IsNull("ReferenzBelPosID") ? 0 : (int)dtIgnore.Rows[0]["ReferenzBelPosID"];
            int mdeBelPosIndex = -1;
            if(lagerplatzID < 0) lagerplatzID = 0;
            DataRow row = null;
            if(mdeBelPosIndex == -1)
            {
                for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
		        {
                    row = this.dtBelegePositionen.Rows[i];
                    if((int)row["MdeBelPosId"] == mdeBelPosId)
                    {
                        mdeBelPosIndex = i;
                        break;
                    }
                }
            }

            //Fremdartikel
            if(mdeBelPosIndex == -1)
            {
                //hole mdeBelPosId
                for (int i = 0 ; i < this.dtBelegePositionenReferenz.Rows.Count; i++)
                {
                    row = this.dtBelegePositionenReferenz.Rows[i];
                    if((int)row["ReferenzBelPosID"] == refPos)
                    {
                        mdeBelPosId = (int)row["MdeBelPosId"];
                        break;
                    }
                }

                //hole index
                if(mdeBelPosId > 0)
                {
                    for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
                    {
                        row = this.dtBelegePositionen.Rows[i];
                        if((int)row["MdeBelPosId"] == mdeBelPosId)
                        {
                            mdeBelPosIndex = i;
                            break;
                        }
                    }
                }
            }

            if(mdeBelPosIndex == -1)
                return null;


            BelegPosition pos = null;
            pos = this.GetBelegPosition(mdeBelPosIndex);
            pos.LagerplatzID = lagerplatzID;
            this.PositionSollVorschlag = pos;
            return pos;           
        }

        /// <summary>
        /// Calls the procedure with ignorePos -1 and the current location so it can move past the
        /// given Soll position, and returns its raw result table, or null. In production mode 1 the
        /// position's MdeBelPosStID is passed, otherwise -1.
        /// </summary>
        public DataTable IgnoreSollPositionZuVorschlagPosition(Beleg istBeleg, BelegPosition sollPos, int aktuelleLagerPlatzID)
        {
            DataTable dtIgnore = null;
            int produktionModus = -1;
            if(this.Belegart.OnlineProduktionModus == 1)
            {
                produktionModus = sollPos.MdeBelPosStID;
            }
            else
            {
                produktionModus = -1;
            }

            dtIgnore = this.mdeGetNextPosition(this.MandantID, this._dbManager.Konfiguration.MachineID, istBeleg.MdeBelID, 0, 
                        sollPos.Artikelnummer, sollPos.AuspraegungID, 0, aktuelleLagerPlatzID,
                        this.MachineID, this.MdeBelID, sollPos.MdeBelPosID, 0, 0, "", -1, 0, produktionModus, _mandant.Erfasser, istBeleg.Belegart.Kennzeichen);
            return dtIgnore;
        }

        /// <summary>
        /// In lock mode 2 and online only, releases every position of this document that is locked
        /// by the configured Erfasser by clearing InBearbeitung and SperrStatus on the publisher.
        /// Returns the result of ExecuteNonQueryPublisher, or 0 when skipped.
        /// </summary>
        public int PositionenEntschperren()
        {
            if(!_dbManager.Konfiguration.Settings.Online) return 0;

            if(this.Belegart.SollbelegSperrModus != 2) return 0;
		    
            string sql;
            sql = "update abaMdeBelegePositionen set InBearbeitung = null, SperrStatus = 0 ";
		    sql += "where Mandant = " + this.MandantID + " and MachineID = " + Tools.Str2Sql(this.MachineID) + 
				    " and SessionID = " + this.SessionID + " and MdeBelID = " + this.MdeBelID +
				    " and InBearbeitung = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + " and SperrStatus > 0";
		    int erg = _dbManager.ExecuteNonQueryPublisher(sql);
            return erg;
        }

        /// <summary>
        /// Asks abaMDEsp_SollBelegPositionEntschperren to release one position and returns true
        /// only when the first returned row reports SperrStatus 0 (a null counts as 0); no table or
        /// no row gives false.
        /// </summary>
        public bool PositionEntschperren( string scannerMachineID, short mandant, string machineID, int sessionID, 
                                         long mdeBelID, int mdeBelPosID, int meBelPosStID)
        {
            List<System.Data.SqlClient.SqlParameter> parameters = new List<System.Data.SqlClient.SqlParameter>();
            System.Data.SqlClient.SqlParameter ParaScannerMachineID = new System.Data.SqlClient.SqlParameter("@ScannerMachineID", System.Data.SqlDbType.VarChar);
            ParaScannerMachineID.Value = scannerMachineID;
            parameters.Add(ParaScannerMachineID);

            System.Data.SqlClient.SqlParameter ParaMandant = new System.Data.SqlClient.SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
            ParaMandant.Value = mandant;
            parameters.Add(ParaMandant);

            System.Data.SqlClient.SqlParameter ParaMacineID = new System.Data.SqlClient.SqlParameter("@MachineID", System.Data.SqlDbType.VarChar);
            ParaMacineID.Value = machineID;
            parameters.Add(ParaMacineID);

            System.Data.SqlClient.SqlParameter ParaSessionID = new System.Data.SqlClient.SqlParameter("@SessionID", System.Data.SqlDbType.Int);
            ParaSessionID.Value = sessionID;
            parameters.Add(ParaSessionID);

            System.Data.SqlClient.SqlParameter ParaBelID = new System.Data.SqlClient.SqlParameter("@MdeBelID", System.Data.SqlDbType.BigInt);
            ParaBelID.Value = mdeBelID;
            parameters.Add(ParaBelID);

            System.Data.SqlClient.SqlParameter ParaMdeBelPosID = new System.Data.SqlClient.SqlParameter("@MdeBelPosID", System.Data.SqlDbType.Int);
            ParaMdeBelPosID.Value = mdeBelPosID;
            parameters.Add(ParaMdeBelPosID);

            System.Data.SqlClient.SqlParameter ParaMdeBelPosStID = new System.Data.SqlClient.SqlParameter("@MdeBelPosStID", System.Data.SqlDbType.Int);
            ParaMdeBelPosStID.Value = meBelPosStID;
            parameters.Add(ParaMdeBelPosStID);
		    
            DataSet dsBelegePosition = this._dbManager.ExecuteProcedure("abaMDEsp_SollBelegPositionEntschperren",parameters);
	        DataTable dtBelegePosition = null;
            if(dsBelegePosition != null)
            {
                if(dsBelegePosition.Tables.Count > 0)
                {
                    dtBelegePosition = dsBelegePosition.Tables[0];
                }
            }

            bool ok = false;
            short sperrStatus = 0;
            if(dtBelegePosition != null)
            {
                if(dtBelegePosition.Rows.Count > 0)
                {
                     sperrStatus = dtBelegePosition.Rows[0].IsNull("SperrStatus") ? (short)0 : (short)dtBelegePosition.Rows[0]["SperrStatus"];
                     if(sperrStatus == 0) 
                         ok = true;
                }
            }
            return ok;
        }

        /// <summary>
        /// Asks the server procedure whether the position is available and, when it returns a row,
        /// returns the cached local position with that MdeBelPosID. The returned columns are not
        /// read; only the presence of a row decides. In lock mode 2 the next-position search uses
        /// this as its availability check.
        /// </summary>
        public BelegPosition GetBelegPosition(string machineID, int sessionID, long mdeBelID, int mdeBelPosID, int meBelPosStID)
        {
            BelegPosition pos = null;
            DataTable dtIgnore = this.getBelegPosition(this._konfigurator.MachineID, this._mandant.MandantID, machineID, sessionID, mdeBelID, mdeBelPosID, meBelPosStID);
            if(dtIgnore == null)
                return null;

            if(dtIgnore.Rows.Count == 0)
                return null;

            int mdeBelPosIndex = -1;
            for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                DataRow dr = this.dtBelegePositionen.Rows[i];
                if((int)dr["MdeBelPosId"] == mdeBelPosID)
                {
                    mdeBelPosIndex = i;
                    break;
                }
            }

            if(mdeBelPosIndex == -1) return null;

            pos = this.GetBelegPosition(mdeBelPosIndex);
            return pos;
        }
	
        /// <summary>
        /// Wraps abaMDEsp_GetSollBelegPosition and returns its first result table, or null. The
        /// configured MachineID is sent as scanner id.
        /// </summary>
        private DataTable getBelegPosition(string scannerMachineID, Int16 mandant, string machineID, int sessionID, long mdeBelID, int mdeBelPosID, int meBelPosStID)
        {
            List<System.Data.SqlClient.SqlParameter> parameters = new List<System.Data.SqlClient.SqlParameter>();
            System.Data.SqlClient.SqlParameter ParaScannerMachineID = new System.Data.SqlClient.SqlParameter("@ScannerMachineID", System.Data.SqlDbType.VarChar);
            ParaScannerMachineID.Value = scannerMachineID;
            parameters.Add(ParaScannerMachineID);

            System.Data.SqlClient.SqlParameter ParaMandant = new System.Data.SqlClient.SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
            ParaMandant.Value = mandant;
            parameters.Add(ParaMandant);

            System.Data.SqlClient.SqlParameter ParaMacineID = new System.Data.SqlClient.SqlParameter("@MachineID", System.Data.SqlDbType.VarChar);
            ParaMacineID.Value = machineID;
            parameters.Add(ParaMacineID);

            System.Data.SqlClient.SqlParameter ParaSessionID = new System.Data.SqlClient.SqlParameter("@SessionID", System.Data.SqlDbType.Int);
            ParaSessionID.Value = sessionID;
            parameters.Add(ParaSessionID);

            System.Data.SqlClient.SqlParameter ParaBelID = new System.Data.SqlClient.SqlParameter("@MdeBelID", System.Data.SqlDbType.BigInt);
            ParaBelID.Value = mdeBelID;
            parameters.Add(ParaBelID);

            System.Data.SqlClient.SqlParameter ParaMdeBelPosID = new System.Data.SqlClient.SqlParameter("@MdeBelPosID", System.Data.SqlDbType.Int);
            ParaMdeBelPosID.Value = mdeBelPosID;
            parameters.Add(ParaMdeBelPosID);

            System.Data.SqlClient.SqlParameter ParaMdeBelPosStID = new System.Data.SqlClient.SqlParameter("@MdeBelPosStID", System.Data.SqlDbType.Int);
            ParaMdeBelPosStID.Value = meBelPosStID;
            parameters.Add(ParaMdeBelPosStID);
		    
            DataSet dsBelegePosition = this._dbManager.ExecuteProcedure("abaMDEsp_GetSollBelegPosition",parameters);
	        DataTable dtBelegePosition = null;
            if(dsBelegePosition != null)
            {
                if(dsBelegePosition.Tables.Count > 0)
                {
                    dtBelegePosition = dsBelegePosition.Tables[0];
                }
            }
				
            return dtBelegePosition;
        } 
	
	
        /// <summary>
        /// Chooses the search over ResourcePosition sub positions when one is set, otherwise the
        /// search over the position rows.
        /// </summary>
        public BelegPosition GetNechsteNichtErfasstePosition(Beleg istBeleg)
        {
            if(ResourcePosition == null)
                return getNechsteNichtErfasstePosition(istBeleg);
            else
                return getNechsteNichtErfasstePosition(istBeleg, istBeleg.ResourcePosition, ResourcePosition);
        }

        /// <summary>
        /// Walks the Soll sub positions from the Ist-Beleg's BlatternIndex on. A fully covered
        /// position is skipped and an untouched one is returned. For a partly covered one,
        /// positions with the same key are summed in list order and the first to push the total
        /// above the Ist amount is returned, which can be an earlier entry: Soll 5 and Ist 3 return
        /// the first same-key entry with Menge above 3.
        /// </summary>
        private BelegPosition getNechsteNichtErfasstePosition(Beleg istBeleg, BelegPosition resourcePositionIst, BelegPosition resourcePositionSoll)
        {
            decimal restMenge = 0;
            decimal verarbeitet = 0;
            decimal sollMenge = 0;
            BelegPosition sollPos = null;
            BelegPosition posFertigemenge = null;

            bool offeneMengeVorhanden = false;
            int istBelegPosition = 0;
            // BlatternIndex is used as the start index into the sub-position list, so it must
            // refer to that list and not to table rows.
            if(istBeleg.BlatternIndex != -1) 
            {
                istBelegPosition = istBeleg.BlatternIndex;
            }
            for (int i = istBelegPosition ; i < resourcePositionSoll.BelPosSubPosListe.Count; i++)
            {
                sollPos = resourcePositionSoll.BelPosSubPosListe[i];
                sollMenge = GetMenge2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(), sollPos.MdeBelPosStID);
                verarbeitet = istBeleg.GetMenge2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(), sollPos.MdeBelPosStID);
                if(sollMenge <= verarbeitet)
                {
                    sollPos = null;
                    continue;
                }
                else if(sollMenge > 0 && verarbeitet == 0)
                {
                    break;
                }
                else
                {
                    decimal gesamt = 0;
                    for (int j = 0; j < resourcePositionSoll.BelPosSubPosListe.Count; j++)
                    {
                        BelegPosition record = resourcePositionSoll.BelPosSubPosListe[j];
                        if((sollPos.Artikelnummer == record.Artikelnummer) && (sollPos.AuspraegungID == record.AuspraegungID )
                                && (sollPos.MengeArt == record.MengeArt)
                                && (sollPos.Mengeneinheit == record.Mengeneinheit)
                                && (sollPos.FarbeID == record.FarbeID))
                        {
                            Decimal? sollPreis = sollPos.Einzelpreis;
                            Decimal? recordPreis = record.Einzelpreis;
                            if(sollPreis.GetValueOrDefault() == recordPreis.GetValueOrDefault() 
                                && sollPreis.HasValue == recordPreis.HasValue)
                            {
                                if((record.Menge != 0) && (sollPos.MengeUmrechnung == record.MengeUmrechnung)) 
                                {
                                    gesamt = gesamt  + record.Menge;
                                    if(gesamt > verarbeitet)                 
                                    {
                                        sollPos = record;
                                        offeneMengeVorhanden = true;                
                                        break;
                                    }
                                }
                            }
                        }
                     }

                    if(offeneMengeVorhanden)
                    {
                        break;
                    }
                }
            }

            return sollPos;

        }
        /// <summary>
        /// Same search as the resource variant of getNechsteNichtErfasstePosition, but only for the
        /// given article and variant, always from the first sub position, and, when
        /// referenzBelPosStID is given, only for positions with a reference carrying that
        /// ReferenzBelPosStID.
        /// </summary>
        public BelegPosition GetOffneneBelegposition(Beleg istBeleg, BelegPosition resourcePositionIst, BelegPosition resourcePositionSoll, string artikelnummer, int auspraegungID, int? referenzBelPosStID)
        {
            decimal restMenge = 0;
            decimal verarbeitet = 0;
            decimal sollMenge = 0;
            BelegPosition sollPos = null;
            BelegPosition posFertigemenge = null;

            bool offeneMengeVorhanden = false;
            int istBelegPosition = 0;
            for (int i = 0 ; i < resourcePositionSoll.BelPosSubPosListe.Count; i++)
            {
                sollPos = resourcePositionSoll.BelPosSubPosListe[i];
                if(sollPos.Artikelnummer != artikelnummer || sollPos.AuspraegungID != auspraegungID)
                {
                    sollPos = null;
                    continue;
                }
                if(referenzBelPosStID != null)
                {
                    bool posStOk = false;
                    for (int j = 0 ; j < sollPos.BelPosReferenzListe.Count; j++)
                    {
                        if(sollPos.BelPosReferenzListe[j].ReferenzBelPosStID == referenzBelPosStID)
                        {
                            posStOk = true;
                            break;
                        }
                    }
                    if(posStOk == false)
                    {
                        sollPos = null;
                        continue;
                    }
                }
                sollMenge = GetMenge2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(), sollPos.MdeBelPosStID);
                verarbeitet = istBeleg.GetMenge2Artikel(sollPos.MdeBelPosID, sollPos.Artikelnummer, sollPos.AuspraegungID, sollPos.MengeArt, sollPos.Mengeneinheit, sollPos.MengeUmrechnung, sollPos.FarbeID, sollPos.Einzelpreis.GetValueOrDefault(), sollPos.MdeBelPosStID);
                if(sollMenge <= verarbeitet)
                {
                    sollPos = null;
                    continue;
                }
                else if(sollMenge > 0 && verarbeitet == 0)
                {
                    break;
                }
                else
                {
                    decimal gesamt = 0;
                    for (int j = 0; j < resourcePositionSoll.BelPosSubPosListe.Count; j++)
                    {
                        BelegPosition record = resourcePositionSoll.BelPosSubPosListe[j];
                        if((sollPos.Artikelnummer == record.Artikelnummer) && (sollPos.AuspraegungID == record.AuspraegungID )
                                && (sollPos.MengeArt == record.MengeArt)
                                && (sollPos.Mengeneinheit == record.Mengeneinheit)
                                && (sollPos.FarbeID == record.FarbeID))
                        {
                            Decimal? sollPreis = sollPos.Einzelpreis;
                            Decimal? recordPreis = record.Einzelpreis;
                            if(sollPreis.GetValueOrDefault() == recordPreis.GetValueOrDefault() 
                                && sollPreis.HasValue == recordPreis.HasValue)
                            {
                                if((record.Menge != 0) && (sollPos.MengeUmrechnung == record.MengeUmrechnung)) 
                                {
                                    gesamt = gesamt  + record.Menge;
                                    if(gesamt > verarbeitet)                 
                                    {
                                        sollPos = record;
                                        offeneMengeVorhanden = true;                
                                        break;
                                    }
                                }
                            }
                        }
                     }

                    if(offeneMengeVorhanden)
                    {
                        break;
                    }
                }
            }

            return sollPos;
	
        }

        /// <summary>
        /// Searches the position rows from the Ist-Beleg's BlatternIndex for the first row with an
        /// open quantity, skipping rows already known to be finished. The open row is then resolved
        /// through GetPositionIndex to the row that absorbs the next unit. In lock mode 2 the table
        /// is reloaded from the publisher first, rows locked by another Erfasser are skipped, and a
        /// candidate must also be confirmed by the server. Rows without rest are remembered as
        /// finished.
        /// </summary>
        private BelegPosition getNechsteNichtErfasstePosition(Beleg istBeleg)
        {
	        BelegPosition pos = null;
            decimal restMenge = 0;
            int istBelegPosition = 0;

            if(this.dtBelegePositionen.Rows.Count == 0) 
                return null;

            if(istBeleg == null) return null;
            if(!istBeleg.IsInitialize) return null;

            if(istBeleg.BlatternIndex != -1) 
            {
                istBelegPosition = istBeleg.BlatternIndex;
            }

            decimal istMenge = 0;
            //Belegpositionen prüfen
            if(this.Belegart.SollbelegSperrModus == 2)
            {
                //syncronize werte
                if(!_dbManager.IstOnline())
                {
                    Messages.ZeigeMeldung(5208);
                    return null;
                }
                this.dtBelegePositionenCopy = null;
                this.LoadBelegPositionenCopy(this.MachineID, this.SessionID, this.MdeBelID);

                if(this.dtBelegePositionenCopy == null) return null;
                if(this.dtBelegePositionenCopy != null)
                {
                    // The reloaded table replaces the positions in place; the cache keys stay the
                    // same, so they must still match the new row order.
                    this.dtBelegePositionen = this.dtBelegePositionenCopy;
                    this.dtBelegePositionenCopy = null;
                }
            }
	
		
            for (int i = istBelegPosition ; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                if(!_htFertigeSollPositionen.Contains(i))	
			    {
                    bool istErfasstByMe = false;
                    //Belegpositionen prüfen
                    if(this.Belegart.SollbelegSperrModus == 2)
                    {

                        DataRow row = this.dtBelegePositionen.Rows[i];
                        string inBearbeitung = row.IsNull("InBearbeitung") ? string.Empty : (string)row["InBearbeitung"];
                        short sperrStatus = row.IsNull("SperrStatus") ? (short)0 : (short)row["SperrStatus"];
                        if((inBearbeitung != string.Empty) && (inBearbeitung != _dbManager.Konfiguration.Settings.Erfasser))
                        {
                            pos = null;
                            continue;
                        }
                        else if((inBearbeitung != string.Empty) && (inBearbeitung == _dbManager.Konfiguration.Settings.Erfasser))
                        {
                            istErfasstByMe = true;
                        }
                    }

				    pos = GetBelegPosition(i);
                    if(istBeleg.ResourcePosition == null)
                    {
                        // Without a ResourcePosition only top-level rows are offered.
                        if(pos.MdeBelPosStID > 0)
                        {
                            pos = null;
                            continue;
                        }
                    }
                    restMenge = this.GetRestMenge2Artikel(istBeleg, pos);
                    istMenge = istBeleg.GetMenge2Artikel(pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
				    if(restMenge > 0)
				    {
                        // Turns the chosen row into the row where the cumulative Soll amount first
                        // exceeds the Ist amount; -1 ends the search with the current position as
                        // result.
                        int index = this.GetPositionIndex(pos, istBelegPosition, istMenge);
                        if(index == -1) 
                            break;
                        
                        pos = this.GetBelegPosition(index);
                        
                        if(this.Belegart.SollbelegSperrModus != 2)  break;
                        // A position this Erfasser already holds is accepted without asking the
                        // server.
                        if(istErfasstByMe)  break;
                        BelegPosition serchPos = this.GetBelegPosition(MachineID, SessionID, MdeBelID, pos.MdeBelPosID, pos.MdeBelPosStID);
                        // In lock mode 2 a position is only returned when the server still gives
                        // it to this device; otherwise the search continues with the next row.
                        if(serchPos != null) break;
                        pos = null;
				    }
				    else
				    {
					    // Remembered so later searches skip this row until
					    // ResetFertigeSollPositionen or RessetCash.
					    _htFertigeSollPositionen.Add(i, pos);
					    pos = null;
				    }
			    }
            }

            return pos;
        }

        /// <summary>
        /// Finds an open row for one article and variant, optionally limited to positions with a
        /// reference carrying referenzBelPosStID. It starts at BlatternIndex, or at 0 in production
        /// mode 1. If the first pass finds nothing, it runs once more from row 0 so rows before the
        /// start are also checked. Sub positions are skipped only when there is no ResourcePosition
        /// and no referenzBelPosStID.
        /// </summary>
        public BelegPosition GetOffneneBelegposition(Beleg istBeleg, string artikelnummer, int auspraegungID, int? referenzBelPosStID)
        {
	        BelegPosition pos = null;
            decimal restMenge = 0;
            decimal istMenge = 0;
            if(this.dtBelegePositionen.Rows.Count == 0) 
                return null;

            if(istBeleg == null) return null;
            if(!istBeleg.IsInitialize) return null;

            int istBelegPosition = 0;
            if(istBeleg.BlatternIndex != -1) 
            {
                istBelegPosition = istBeleg.BlatternIndex;
            }
            if(this.Belegart.OnlineProduktionModus == 1)
            {
                istBelegPosition = 0;
            }
            // two turns
            bool shouldRepeat = false;
            int turns = 0;
            do 
            {
                for (int i = istBelegPosition ; i < this.dtBelegePositionen.Rows.Count; i++)
                {
                    if(!_htFertigeSollPositionen.Contains(i))	
			        {
                        pos = GetBelegPosition(i);
                        if(pos.Artikelnummer != artikelnummer || pos.AuspraegungID != auspraegungID)
                        {
                            pos = null;
                            continue;
                        }
                        if(referenzBelPosStID != null)
                        {
                            bool posStOk = false;
                            for (int j = 0 ; j < pos.BelPosReferenzListe.Count; j++)
                            {
                                if(pos.BelPosReferenzListe[j].ReferenzBelPosStID == referenzBelPosStID)
                                {
                                    posStOk = true;
                                    break;
                                }
                            }
                            if(posStOk == false)
                            {
                                pos = null;
                                continue;
                            }
                        }
                        if(istBeleg.ResourcePosition == null)
                        {
                            if((pos.MdeBelPosStID > 0) && (referenzBelPosStID == null))
                            {
                                pos = null;
                                continue;
                            }
                        }
                        restMenge = this.GetRestMenge2Artikel(istBeleg, pos);
                        istMenge = istBeleg.GetMenge2Artikel(pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
				        if(restMenge > 0)
				        {
                            int index = this.GetPositionIndex(pos, 0, istMenge);
                            if(index == -1) 
                                break;
                        
                            pos = this.GetBelegPosition(index);
                            break;
				        }
				        else
				        {
					        _htFertigeSollPositionen.Add(i, pos);
					        pos = null;
				        }
			        }
                }
                // Only one extra pass is made; a null after the second pass is the final result.
                if(pos == null && turns == 0)
                {
                    turns++;
                    istBelegPosition = 0;
                    shouldRepeat = true;
                }
                else
                {
                    shouldRepeat = false;
                }
            }while(shouldRepeat);
            return pos;
        }

        /// <summary>
        /// Same calculation as GetRestMenge2Position; a null position gives 0.
        /// </summary>
        public decimal GetRestMenge2Artikel(Beleg istBeleg, BelegPosition pos)
        {
            decimal restMenge = 0;
            decimal sollMenge = 0;
            decimal istMenge = 0;
            decimal verarbeitet = 0;
	        decimal erfasst = 0;
            if(pos == null)
                return restMenge;

            sollMenge = GetMenge2Artikel(pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
            istMenge = istBeleg.GetMenge2Artikel(pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
            verarbeitet = GetMengeVerarbeitet2Artikel(pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
	        erfasst = GetMengeErfasst2Artikel(pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
	        restMenge = sollMenge - istMenge - verarbeitet - erfasst;

            return restMenge;
        }
	
	
        /// <summary>
        /// Returns the row index whose MdeBelPosID equals the position's, or -1 for a null position
        /// or no match.
        /// </summary>
        public int  GetPositionIndex(BelegPosition pos)
        {
            int posIndex = -1;
            if(pos == null)
                return posIndex;

            DataRow row = null;
            for (int i = 0; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                row = dtBelegePositionen.Rows[i];
                int posMdeBelPosID = (int)row["MdeBelPosID"];
                if(posMdeBelPosID == pos.MdeBelPosID)
                {
                    posIndex = i;
                    break;
                }
            }
            return posIndex;
        }

        /// <summary>
        /// Returns the first row at or after indexStart where the running Soll total of the rows
        /// matching pos (all keys and price) exceeds istMenge. Matching rows before indexStart
        /// still add to the total. For matches at rows 2 and 6 with Menge 4 each, indexStart 3 and
        /// istMenge 5: row 2 brings the total to 4, row 6 to 8, so 6 is returned. No such row gives
        /// -1.
        /// </summary>
        public int  GetPositionIndex(BelegPosition pos, int indexStart, decimal istMenge)
        {
            int posIndex = -1;
            DataRow row = null;
            decimal sollMengeGesamt = 0;
            for (int i = 0; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                row = dtBelegePositionen.Rows[i];
                int posMdeBelPosID = (int)row["MdeBelPosID"];
                int posFarbeID = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
                int posMdeBelPosStID = row.IsNull("MdeBelPosStID") ? 0 : (int)row["MdeBelPosStID"];
                decimal posMengeUmrechnung = row.IsNull("MengeUmrechnung") ? 0 : (decimal)row["MengeUmrechnung"];
                if(pos.MdeBelPosID == posMdeBelPosID &&
                        (string)row["Artikelnummer"] ==  pos.Artikelnummer && 
				        (int)row["AuspraegungID"] == pos.AuspraegungID && 
				        (Int16)row["Mengeart"] == pos.MengeArt && 
				        (string)row["Mengeneinheit"] == pos.Mengeneinheit && 
				        posFarbeID == pos.FarbeID &&
				        posMdeBelPosStID == pos.MdeBelPosStID)
                {
                    // The row price is cast to decimal and so always has a value; a position
                    // without a price never matches.
                    Decimal? sollPreis = (decimal)row["Einzelpreis"];
                    Decimal? recordPreis = pos.Einzelpreis;
                    if(sollPreis.GetValueOrDefault() == recordPreis.GetValueOrDefault() 
                        && sollPreis.HasValue == recordPreis.HasValue)
                    {
                        decimal posMenge = 0;
                        if(row["Menge"] != DBNull.Value) 
                            posMenge = (decimal)row["Menge"];
                        else
                            posMenge = 0;

                        decimal posMengeBasis;
                        if(row["MengeBasis"] != DBNull.Value) 
                            posMengeBasis = (decimal)row["MengeBasis"];

						
                        if(posMenge != 0)
                        {
                            // A row factor of 0 matches any factor of the position.
                            if(posMengeUmrechnung == 0 || posMengeUmrechnung == pos.MengeUmrechnung)
                            {
                                if(row["Menge"] != DBNull.Value) 
                                    sollMengeGesamt = sollMengeGesamt + (decimal)row["Menge"];

                                if(i >= indexStart)
                                {
                                    if(istMenge < sollMengeGesamt)
                                    {
                                        posIndex = i;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return posIndex;
        }

        /// <summary>
        /// Sums the processed quantity of rows matching all keys, price and factor (MengeBasis /
        /// Menge, 0 as wildcard). When any reference rows are loaded, a row's processed amount is
        /// the sum of MengeVerarbeitet over its reference rows; otherwise the row's own
        /// MengeVerarbeitet column is used. For example references of 2 and 3 give 5 for that row.
        /// </summary>
        public override decimal GetMengeVerarbeitet2Artikel(int mdeBelPosID, string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal umrechnung, int farbeID, decimal einzelpreis, int mdeBelPosStID)
	    {
		    DataRow row;
		    decimal posMenge = 0;
            decimal posMengeBasis = 0;

            decimal posMengeVerarbeitet = 0;
            decimal gesamtMenge = 0;

		    if(dtBelegePositionen.Rows.Count == 0) return gesamtMenge;

		    for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
		    {
			    row = dtBelegePositionen.Rows[i];
			    int posMdeBelPosID = row.IsNull("MdeBelPosID") ? 0 : (int)row["MdeBelPosID"];
			    int posFarbeID = row.IsNull("FarbeID") ? 0 : (int)row["FarbeID"];
			    int posMdeBelPosStID = row.IsNull("MdeBelPosStID") ? 0 : (int)row["MdeBelPosStID"];

			    if(posMdeBelPosID == mdeBelPosID &&
				    (string)row["Artikelnummer"] ==  artikelnummer && 
				    (int)row["AuspraegungID"] == auspraegungID &&
				    (Int16)row["MengeArt"] == mengeArt && 
				    (string)row["Mengeneinheit"] == mengeneinheit && 
				    posFarbeID == farbeID &&
				    posMdeBelPosStID == mdeBelPosStID &&
				    (decimal)row["Einzelpreis"] == einzelpreis)
				    {
					    posMenge = row.IsNull("Menge") ? 0 : (decimal)row["Menge"];
					    posMengeBasis = row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];
					    if(posMenge!=0)
					    {
						    if(umrechnung == 0 || (posMengeBasis / posMenge) == umrechnung) 
						    {
							    if(dtBelegePositionenReferenz.Rows.Count > 0)
							    {
								    int sessionID = (int)row["SessionID"];
								    long mdeBelID = (long)row["MdeBelID"];
								    int mdeBelPosID2 =  (int)row["MdeBelPosID"];
								    posMengeVerarbeitet = GetBelegPositionenReferenzMengeVerarbeitet(sessionID, mdeBelID, mdeBelPosID2);
						
							    }
							    else
							    {
								    posMengeVerarbeitet = row.IsNull("MengeVerarbeitet") ? 0 : (decimal)row["MengeVerarbeitet"];
							    }
							    gesamtMenge += posMengeVerarbeitet;
						    }
					    }
				    }
		    }
		    return gesamtMenge;
	    }

        /// <summary>
        /// Sums Menge over all reference rows with the given ReferenzBelPosID, treating null as 0;
        /// 0 when nothing matches.
        /// </summary>
        public decimal GetMenge2ReferenzBelPosID(int referenzBelPosID)
	    {
		    decimal menge = 0;
		    for (int i = 0 ; i < dtBelegePositionenReferenz.Rows.Count; i++)
		    {
                int refBelegPosID = (int)dtBelegePositionenReferenz.Rows[i]["ReferenzBelPosID"];
			    if(refBelegPosID == referenzBelPosID)
			    {
				    menge = menge + (dtBelegePositionenReferenz.Rows[i].IsNull("Menge") ? 0 : (decimal)dtBelegePositionenReferenz.Rows[i]["Menge"]);
			    }
		    }

		    return menge;
	    }

        /// <summary>
        /// Adds the quantities of every Ist position, including sub positions, into
        /// MengeVerarbeitet of the referenced Soll rows and their reference rows. Only the
        /// in-memory tables change; running it twice for the same positions adds twice.
        /// </summary>
        public void SetMengeVerarbeitet2SollPositionen(Beleg aktuellerBeleg)
        {
            if(this.dtBelegePositionen.Rows.Count == 0)
                return;

            if(aktuellerBeleg == null)
                return;

            if(aktuellerBeleg.BelPosList.Count == 0)
                return;

            for (int i = 0; i < aktuellerBeleg.BelPosList.Count; i++ )
            {
                BelegPosition istPosition = aktuellerBeleg.BelPosList[i];
                this.setMengeVerarbeitet2SollPositionen(istPosition);
            }
        }

        /// <summary>
        /// Adds one Ist position's Menge to MengeVerarbeitet of the row with its Soll position's
        /// MdeBelPosID, then to the matching reference rows, and then recurses into its sub
        /// positions. A position without Soll reference, with Menge 0 or not savable returns early,
        /// and its sub positions are then skipped too.
        /// </summary>
        private void setMengeVerarbeitet2SollPositionen(BelegPosition istPosition)
        {
            if(istPosition.ReferenzBelegPositionSoll == null)
                return;

            //Positionen mit der Menge 0 auslassen.
            if(istPosition.Menge == 0)
                return;

            if(!istPosition.SaveZulassig)
            {
                return;
            }  

            //MdeBelPosID
		    DataRow row;
            for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                row = this.dtBelegePositionen.Rows[i];
                int mdeBelPosID = row.IsNull("MdeBelPosID") ? 0 : (int)row["MdeBelPosID"];
                if(mdeBelPosID == istPosition.ReferenzBelegPositionSoll.MdeBelPosID)
                {
                    decimal mengeVerarbeitet = row.IsNull("MengeVerarbeitet") ? 0 : (decimal)row["MengeVerarbeitet"];
                    row["MengeVerarbeitet"] = mengeVerarbeitet + istPosition.Menge;
                    setBelegPositionenReferenzMengeVerarbeitet(istPosition);
                    break;
                }
            }

            if(istPosition.BelPosSubPosListe.Count > 0)
            {
                for (int i = 0; i < istPosition.BelPosSubPosListe.Count; i++ )
                {
                    BelegPosition subIstPosition = istPosition.BelPosSubPosListe[i];
                    this.setMengeVerarbeitet2SollPositionen(subIstPosition);
                }
            }
        }


        //Hashtable unspeichern, die Positionen, deren Menge komplett bearbeitet sind und sich im dtBelegePositionen befinden
	    public void FillSollMenge()
	    {
            if(this.PositionVectorList != null)
            {
                if (this.PositionVectorList.Count > 0) return;
            }

            int sessionID ;
            int mdeBelPosID;
            long mdeBelID;
            int ID = 0;
		    for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                DataRow row = this.dtBelegePositionen.Rows[i];
                sessionID = (int)row["SessionID"];
                mdeBelID = (long)row["MdeBelID"];
                mdeBelPosID = (int)row["MdeBelPosID"];

                for (int j = 0 ; j < this.dtBelegePositionenReferenz.Rows.Count; j++)
				{
                    DataRow rowRef = this.dtBelegePositionenReferenz.Rows[j];
                    if((int)rowRef["SessionID"] == sessionID &&
                        (long)rowRef["MdeBelID"] == mdeBelID &&
                        (int)rowRef["MdeBelPosID"] == mdeBelPosID)
                    {
                        ID = ID + 1;
                        
                        PositionVector vector = new PositionVector();
                        vector.ID = ID;
                        vector.MdeBelPosID = row.IsNull("MdeBelPosID")? 0 : (int)row["MdeBelPosID"];
                        vector.Artikelnummer = row.IsNull("Artikelnummer")? string.Empty : (string)row["Artikelnummer"];
                        vector.AuspraegungID = row.IsNull("AuspraegungID")? 0 : (int)row["AuspraegungID"];
                        vector.ReferenzBelPosID = rowRef.IsNull("ReferenzBelPosID")? 0 : (int)rowRef["ReferenzBelPosID"];
                        vector.SollMenge = rowRef.IsNull("Menge")? 0 : (decimal)rowRef["Menge"];
                        vector.SollMengeBasis = rowRef.IsNull("MengeBasis")? 0 : (decimal)rowRef["MengeBasis"];
                        vector.IstMenge = 0;
                        vector.IstMengeBasis = 0;
                        vector.Mengeart = row.IsNull("Mengeart")? (short)0 : (short)row["Mengeart"];
                        vector.Mengeneinheit = row.IsNull("Mengeneinheit")? string.Empty : (string)row["Mengeneinheit"];
                        vector.Einzelpreis = row.IsNull("Einzelpreis")? 0 : (decimal)row["Einzelpreis"];
                        if(!rowRef.IsNull("Menge") && (decimal)rowRef["Menge"] != 0)
                        {
                            // The factor is MengeBasis / Menge of the reference row: 12 and 3 give
                            // 4. A null or zero Menge gives 0.
                            vector.Umrechnung = (decimal)rowRef["MengeBasis"] / (decimal)rowRef["Menge"];
                        }
                        else
                        {
                            vector.Umrechnung = 0;
                        }
                        vector.FarbeID = row.IsNull("FarbeID")? 0 : (int)row["FarbeID"];
                        vector.StuecklistenTyp = row.IsNull("StuecklistenTyp")? (short)0 : (short)row["StuecklistenTyp"];
                        vector.MdeBelPosStID = row.IsNull("MdeBelPosStID")? 0 : (int)row["MdeBelPosStID"];
                        vector.ReferenzBelID = rowRef.IsNull("ReferenzBelID")? 0 : (int)rowRef["ReferenzBelID"];
                        vector.Referenznummer = rowRef.IsNull("Referenznummer")? string.Empty : (string)rowRef["Referenznummer"];
                        vector.ReferenzTyp = rowRef.IsNull("ReferenzTyp")? string.Empty : (string)rowRef["ReferenzTyp"];
                        vector.MengeVerarbeitet = rowRef.IsNull("MengeVerarbeitet")? 0 : (decimal)rowRef["MengeVerarbeitet"];
                        this.PositionVectorList.Add(vector);
                    }              
                }
            }  
	    }

        /// <summary>
        /// Walks an Ist position list and its sub positions and feeds every savable, not yet
        /// counted position with non-zero Menge and matching keys, price and MdeBelPosStID into
        /// FillIstMenge(BelegPosition). The stuecklistenTyp argument is passed on but not compared.
        /// Nothing happens when not initialized or the list is null or empty.
        /// </summary>
        public void FillIstMenge(List<BelegPosition>  istBelPosList, string artikelnummer, int auspraegungID, 
                                 int mengeArt, string mengeneinheit, decimal mengeUmrechnung, int farbeID, 
                                 decimal einzelpreis, int stuecklistenTyp, int mdeBelPosStID)
        {
            if(!this.IsInitialize)
                return;
            if(istBelPosList == null)
                return;

            if(istBelPosList.Count == 0)
                return;

            for (int i = 0 ; i < istBelPosList.Count; i++)
			{
                BelegPosition record = istBelPosList[i];
		
                if(record.SaveZulassig && !_htBerechnenePositionen.Contains(record.Counter) && record.Artikelnummer == artikelnummer && record.AuspraegungID == auspraegungID && record.Menge != 0)
                {  
                    if((record.MengeArt == mengeArt) && (record.Mengeneinheit == mengeneinheit) && (record.MengeUmrechnung == mengeUmrechnung) && (record.FarbeID == farbeID))
                    {
                        Decimal? istPreis = record.Einzelpreis;
                        Decimal? sollPreis = einzelpreis;
                        if(istPreis.GetValueOrDefault() == sollPreis.GetValueOrDefault() 
                            && istPreis.HasValue == sollPreis.HasValue && record.MdeBelPosStID == mdeBelPosStID)
                        {
                            FillIstMenge(record);
                        }
				    }				
			    }

                // Sub positions are always searched, even when the parent itself did not match.
                if(record.BelPosSubPosListe.Count > 0)
                {
                    FillIstMenge(record.BelPosSubPosListe, 
                                    artikelnummer, auspraegungID,
                                    mengeArt, mengeneinheit, mengeUmrechnung, farbeID, 
                                    einzelpreis,  stuecklistenTyp,  mdeBelPosStID);
                }
            }

        }

        /// <summary>
        /// Adds each not yet counted reference of an Ist position (ReferenzBelPosID not 0) to a
        /// matching vector. The first matching vector with room (IstMenge below SollMenge minus
        /// MengeVerarbeitet) takes it; if all are full, the last matching vector takes the
        /// overflow. With A full at 5/5 and B at 0/3, a reference of 2 goes to B. Counted
        /// references are recorded by Counter.
        /// </summary>
        public void FillIstMenge(BelegPosition belPos)
        {
            BelegPositionReferenz posRef = null; 
            int? vectorPosIndex = null;
            bool vectorOk = false;
            for (int i = 0 ; i < belPos.BelPosReferenzListe.Count; i++)
            {
                posRef = (BelegPositionReferenz)belPos.BelPosReferenzListe[i];
                vectorPosIndex = null;
                vectorOk = false;
                if(!_htBerechneneRefPositionen.Contains(posRef.Counter) && posRef.ReferenzBelPosID != 0)
                {
                    for (int j = 0 ; j < this.PositionVectorList.Count; j++)
                    {
                        PositionVector vector = this.PositionVectorList[j];
                        if(vector.Artikelnummer == belPos.Artikelnummer && vector.AuspraegungID == belPos.AuspraegungID 
                            && vector.ReferenzBelPosID == posRef.ReferenzBelPosID 
                            && vector.Mengeart == belPos.MengeArt
                            && vector.Mengeneinheit == belPos.Mengeneinheit
                            && vector.Umrechnung == belPos.MengeUmrechnung
                            && vector.FarbeID == belPos.FarbeID
                            && vector.MdeBelPosStID == belPos.MdeBelPosStID)
                        {
                            Decimal? sollPreis = vector.Einzelpreis;
                            Decimal? belPreis = belPos.Einzelpreis;
                            if(sollPreis.GetValueOrDefault() == belPreis.GetValueOrDefault() 
                                && sollPreis.HasValue == belPreis.HasValue)
                            {
                                vectorPosIndex = j;
                                if(vector.IstMenge >= (vector.SollMenge - vector.MengeVerarbeitet))
                                {
                                    continue;
                                }
                                else
                                {
                                    vector.IstMenge = vector.IstMenge + posRef.Menge;
                                    vector.IstMengeBasis = vector.IstMengeBasis + posRef.MengeBasis;
                                    vectorOk = true;
                                    _htBerechneneRefPositionen.Add(posRef.Counter, posRef);
                                    break;
                                }
                            }
                        }
                    }
                    // No vector with room was found, so the overflow goes to the last matching
                    // vector instead of being dropped.
                    if(!vectorOk && vectorPosIndex.HasValue)
                    {
                        PositionVector vector = (PositionVector)PositionVectorList[vectorPosIndex.Value];
                        vector.IstMenge = vector.IstMenge + posRef.Menge;
                        vector.IstMengeBasis = vector.IstMengeBasis + posRef.MengeBasis;
                        _htBerechneneRefPositionen.Add(posRef.Counter, posRef);
                    }
                }
            }
        }



        /// <summary>
        /// Forgets the finished rows so the next searches check every row again; does nothing when
        /// not initialized.
        /// </summary>
        public void ResetFertigeSollPositionen()
        {
            if(!this.IsInitialize)
                return;

            _htFertigeSollPositionen.Clear();
        }
        //Setzen MengeErfasst Werten alle Positionen (im DataTable) mit 0
        public void ResetMengeErfast()
        {
            for (int i = 0 ; i < dtBelegePositionen.Rows.Count; i++)
            {
                (dtBelegePositionen.Rows[i])["MengeErfasst"] = 0;
		    }
        }

        //Vormerken Ist-Positionen, deren Menge in Soll-Positionen(im DataTable) berücksichtigt sind
        public void MerkenBerechnenePosition(BelegPosition belPos)
        {
             _htBerechnenePositionen.Add(belPos.Counter, belPos); 
        }

        //Prüft,ob alle wichtigen Felder bei Beleg-Positionen bzw. Beleg-Positionen nichtleer sind
        public void ValidateSollPositionen(out string message, ref bool cancel)
	    {
		    message = string.Empty;
		    if(dtBelegePositionen == null)
		    {			
			    message = Messages.MeldungString(5041);
			    message = message.Replace("{0}", this.MdeBelID.ToString());
			    cancel = true;
		    }
		    // Also returns when the caller passed cancel already true, leaving message empty.
		    if(cancel) return;

		    for (int i = 0; i < dtBelegePositionen.Rows.Count; i++)
		    {
                int posnr = i + 1;
			    if(dtBelegePositionen.Rows[i].IsNull("Artikelnummer") || ((string)dtBelegePositionen.Rows[i]["Artikelnummer"]) == string.Empty)
			     {
				    cancel = true;
				    string messageTemp = Messages.MeldungString(5182);
				    messageTemp = messageTemp.Replace("{0}", posnr.ToString());
				    if(dtBelegePositionen.Rows[i].IsNull("Artikelnummer")) messageTemp = messageTemp.Replace("{1}", "NULL");
				    else if(((string)dtBelegePositionen.Rows[i]["Artikelnummer"]) == string.Empty) messageTemp = messageTemp.Replace("{1}", "string.Empty");
                    messageTemp = messageTemp.Replace("{2}", "Artikelnummer");
				    if(message == string.Empty)
				    {
					    message = messageTemp;
				    }
				    else
				    {
					    message = message + "\n" + messageTemp;
				    }
			    }
			    if(dtBelegePositionen.Rows[i].IsNull("AuspraegungID"))
			    {
				    cancel = true;
				    string messageTemp = Messages.MeldungString(5182);
				    messageTemp = messageTemp.Replace("{0}", posnr.ToString());
					messageTemp = messageTemp.Replace("{1}", "NULL");
                    messageTemp = messageTemp.Replace("{2}", "AuspraegungID");
				    if(message == string.Empty)
				    {
					    message = messageTemp;
				    }
				    else
				    {
					    message = message + "\n" + messageTemp;
				    }
			    }
			    if(dtBelegePositionen.Rows[i].IsNull("Mengeart"))
			    {
				    cancel = true;
				    string messageTemp = Messages.MeldungString(5182);
				    messageTemp = messageTemp.Replace("{0}", posnr.ToString());
					messageTemp = messageTemp.Replace("{1}", "NULL");
                    messageTemp = messageTemp.Replace("{2}", "Mengeart");
				    if(message == string.Empty)
				    {
					    message = messageTemp;
				    }
				    else
				    {
					    message = message + "\n" + messageTemp;
				    }
			    }
			    if(dtBelegePositionen.Rows[i].IsNull("Mengeneinheit") || ((string)dtBelegePositionen.Rows[i]["Mengeneinheit"]) == string.Empty)
			    {
				    cancel = true;
				    string messageTemp = Messages.MeldungString(5182);
				    messageTemp = messageTemp.Replace("{0}", posnr.ToString());
				    if(dtBelegePositionen.Rows[i].IsNull("Mengeneinheit")) messageTemp = messageTemp.Replace("{1}", "NULL");
				    else if(((string)dtBelegePositionen.Rows[i]["Mengeneinheit"]) == string.Empty) messageTemp = messageTemp.Replace("{1}", "string.Empty");
                    messageTemp = messageTemp.Replace("{2}", "Mengeneinheit");
				    if(message == string.Empty)
				    {
					    message = messageTemp;
				    }
				    else
				    {
					    message = message + "\n" + messageTemp;
				    }
			    }
		    }
	    }
        /// <summary>
        /// Lists each shipping unit once, keeping the first pallet row for it together with its
        /// parent unit. Rows are taken in table order, which the loaders sort by
        /// GescanntMitVersandeinheit. A null unit counts as 0, so all such rows become one entry.
        /// Returns null when the pallet table is null.
        /// </summary>
        public List<Structurs.VersandVKSollPaletten>  GetSollVEList()
        {
            DataTable dt = dtBelegePositionenReferenzPal;
            if(dt == null) return null;
		    List<string> veList = new List<string>();
            List<Structurs.VersandVKSollPaletten> sollPaletten = new List<Structurs.VersandVKSollPaletten>();
		    for (int i = 0 ; i < dt.Rows.Count; i++)
		    {
                DataRow row = dt.Rows[i];
                long ve = dt.Rows[i].IsNull("Versandeinheit") ? 0 :  (long)dt.Rows[i]["Versandeinheit"];
                long vater = dt.Rows[i].IsNull("GescanntMitVersandeinheit") ? 0 : (long)dt.Rows[i]["GescanntMitVersandeinheit"];
			    if(!veList.Contains(ve.ToString()))
			    {
				    Structurs.VersandVKSollPaletten soll = new Structurs.VersandVKSollPaletten();
                    soll.Ve = ve;
                    soll.VeVater = vater;
                    soll.DataRow = row;
                    sollPaletten.Add(soll);

				    veList.Add(ve.ToString());
			    }
		    }
            return sollPaletten;
        }
        #region private
        //Setzen Hashtable2 mit neuer(leeren) Hashtable
        private void ResetHashtable2BerechnenePositionen()
        {
            _htBerechnenePositionen.Clear();
        }
        /// <summary>
        /// Sums MengeVerarbeitet over the reference rows of one position, skipping nulls; 0 when
        /// there are no reference rows.
        /// </summary>
        private decimal GetBelegPositionenReferenzMengeVerarbeitet(int SessionID, long MdeBelID, int MdeBelPosID)
	    {
		    DataRow row = null;
            decimal posMengeVerarbeitet = 0;
		    if(dtBelegePositionenReferenz.Rows.Count == 0) return posMengeVerarbeitet;

		    for (int i = 0 ; i < dtBelegePositionenReferenz.Rows.Count; i++)
		    {
			    row = dtBelegePositionenReferenz.Rows[i];

			    if((int)row["SessionID"] == SessionID &&
				    (long)row["MdeBelID"] == MdeBelID &&
				    (int)row["MdeBelPosID"] == MdeBelPosID &&
				    row["MengeVerarbeitet"] != DBNull.Value)
			    {
				    posMengeVerarbeitet = posMengeVerarbeitet + (decimal)row["MengeVerarbeitet"];			
                
			    }			
		    }

		    return posMengeVerarbeitet;
        }

        /// <summary>
        /// For each savable reference of the Ist position, adds its Menge to MengeVerarbeitet of
        /// the first reference row with the same Soll MdeBelPosID, ReferenzBelPosID and
        /// ReferenzBelPosStID. A row holding 2 and a reference of 3 ends at 5. The casts need these
        /// three columns to be non-null.
        /// </summary>
        private void setBelegPositionenReferenzMengeVerarbeitet( BelegPosition istPosition)
	    {
		    DataRow row = null;
            decimal posMengeVerarbeitet = 0;
		    if(dtBelegePositionenReferenz.Rows.Count == 0) return;

            for (int i = 0 ; i < istPosition.BelPosReferenzListe.Count; i++)
			{
                BelegPositionReferenz posRef = istPosition.BelPosReferenzListe[i];
                posMengeVerarbeitet = 0;
                if(posRef.SaveZulassig)
                {
		            for (int j = 0 ; j < dtBelegePositionenReferenz.Rows.Count; j++)
		            {
			            row = dtBelegePositionenReferenz.Rows[j];
                        int mdeBelPosID = (int)row["MdeBelPosID"];
                        int refBelPosID = (int)row["ReferenzBelPosID"];
                        int refBelPosStID = (int)row["ReferenzBelPosStID"];

			            if(mdeBelPosID == istPosition.ReferenzBelegPositionSoll.MdeBelPosID &&
				            refBelPosID == posRef.ReferenzBelPosID &&
				            refBelPosStID == posRef.ReferenzBelPosStID)
			            {
				            if(row["MengeVerarbeitet"] != DBNull.Value)
				            {
					            posMengeVerarbeitet = posMengeVerarbeitet + (decimal)row["MengeVerarbeitet"];		
				            }

                            row["MengeVerarbeitet"] = posMengeVerarbeitet + posRef.Menge;           
                            break;
			            }			
		            }
                 }
            }
	    }

        /// <summary>
        /// Builds a BelegPosition from one position row, then attaches the row's reference
        /// positions and, under each reference, its pallet, batch and serial-number rows, and with
        /// zusammenFueren its sub positions. An error while building the references shows message
        /// 5036 but still returns the position; an error before that shows 5081 and returns null.
        /// </summary>
        private BelegPosition InitBelegPosition(DataRow drBelPos, bool zusammenFueren)
        {
            BelegPosition pos = null;
            string posBelegListe = string.Empty;
            Structurs.BelegPositionStructur bodyPos = new Structurs.BelegPositionStructur();

            try
            {
		        //Parameter aus der Belegposition initialisieren
		        int sessID = drBelPos.IsNull("SessionID") ? 0 : (int)drBelPos["SessionID"];
                long mdeBelID = drBelPos.IsNull("MdeBelID") ? 0 : (long)drBelPos["MdeBelID"];
                int mdeBelPosID = drBelPos.IsNull("MdeBelPosID") ? 0 : (int)drBelPos["MdeBelPosID"];
     
                // The structure gets zeroed session and document keys; the row's own keys are kept
                // in locals and used only to find its reference rows.
                bodyPos.SessionId = 0;
                bodyPos.MachineID = "";
                bodyPos.MdeBelID = 0;
                bodyPos.MdeBelPosID = drBelPos.IsNull("MdeBelPosID") ? 0 : (int)drBelPos["MdeBelPosID"];
                bodyPos.BelegJahr = 0;
                bodyPos.PosIndex = drBelPos.IsNull("PosIndex") ? 0 : (int)drBelPos["PosIndex"];
                bodyPos.Artikelnummer = drBelPos.IsNull("Artikelnummer") ? "" : (string)drBelPos["Artikelnummer"];
                bodyPos.AuspraegungID = drBelPos.IsNull("AuspraegungID") ? 0 : (int)drBelPos["AuspraegungID"];
                bodyPos.EanNummer = drBelPos.IsNull("EANNummer") ? "" : (string)drBelPos["EANNummer"];
                bodyPos.Matchcode = "";
                bodyPos.Bezeichnung1 = drBelPos.IsNull("Bezeichnung1") ? "" : (string)drBelPos["Bezeichnung1"];
                bodyPos.Bezeichnung2 = drBelPos.IsNull("Bezeichnung2") ? "" : (string)drBelPos["Bezeichnung2"];
                bodyPos.Mengeneinheit = drBelPos.IsNull("Mengeneinheit") ? "" : (string)drBelPos["Mengeneinheit"];
                bodyPos.MengeArt = drBelPos.IsNull("MengeArt") ? (Int16)0 : (Int16)drBelPos["MengeArt"];
                bodyPos.Dezimalstellen = 0;
                bodyPos.LagerplatzID = drBelPos.IsNull("LagerPlatzID") ? 0 : (int)drBelPos["LagerPlatzID"];
                bodyPos.HerkunftsLPKennung = drBelPos.IsNull("HerkunftsLPKennung") ? 0 : (int)drBelPos["HerkunftsLPKennung"];
                bodyPos.ZielLPKennung = drBelPos.IsNull("ZielLPKennung") ? 0 : (int)drBelPos["ZielLPKennung"];
                bodyPos.Einzelpreis = drBelPos.IsNull("Einzelpreis") ? 0 : (decimal)drBelPos["Einzelpreis"];
                bodyPos.Rabatt = drBelPos.IsNull("Rabatt") ? 0 : (decimal)drBelPos["Rabatt"];
                bodyPos.RabattBetrag = drBelPos.IsNull("RabattBetrag") ? 0 : (decimal)drBelPos["RabattBetrag"];
                bodyPos.Gesamtpreis = drBelPos.IsNull("Gesamtpreis") ? 0 : (decimal)drBelPos["Gesamtpreis"];
                bodyPos.Nachweispflicht = drBelPos.IsNull("Nachweispflicht") ? (Int16)0 : (Int16)drBelPos["Nachweispflicht"];
                bodyPos.Chargenpflicht = drBelPos.IsNull("Chargenpflicht") ? (Int16)0 : (Int16)drBelPos["Chargenpflicht"];
                bodyPos.Nve = 0;
                bodyPos.MengeVerarbeitet = drBelPos.IsNull("MengeVerarbeitet") ? 0 : (decimal)drBelPos["MengeVerarbeitet"];
                bodyPos.SollbelegBelPosId = drBelPos.IsNull("SollbelegBelPosId") ? 0 : (int)drBelPos["SollbelegBelPosId"];
                bodyPos.FarbeID = drBelPos.IsNull("FarbeID") ? 0 : (int)drBelPos["FarbeID"];
                bodyPos.StuecklistenTyp = drBelPos.IsNull("StuecklistenTyp") ? (Int16)0 : (Int16)drBelPos["StuecklistenTyp"];
                bodyPos.MdeBelPosStID = drBelPos.IsNull("MdeBelPosStID") ? 0 : (int)drBelPos["MdeBelPosStID"];
                bodyPos.MengeFaktor = drBelPos.IsNull("MengeFaktor") ? 0 : (decimal)drBelPos["MengeFaktor"];
                bodyPos.MengeBasisMin = drBelPos.IsNull("MengeBasisMin") ? 0 : (decimal)drBelPos["MengeBasisMin"];
                bodyPos.MengeBasisMax = drBelPos.IsNull("MengeBasisMax") ? 0 : (decimal)drBelPos["MengeBasisMax"];
                bodyPos.MengeUmrechnung = drBelPos.IsNull("MengeUmrechnung") ? 0 : (decimal)drBelPos["MengeUmrechnung"];
                bodyPos.MengeNKS = drBelPos.IsNull("MengeNKS") ? (Int16)0 : (Int16)drBelPos["MengeNKS"];
                bodyPos.MengeBasiseinheit = drBelPos.IsNull("MengeBasiseinheit") ? "" : (string)drBelPos["MengeBasiseinheit"];
                bodyPos.MengeBasisNKS = drBelPos.IsNull("MengeBasisNKS") ? (Int16)0 : (Int16)drBelPos["MengeBasisNKS"];
                
                // Positions built from Soll rows start as not savable.
                bodyPos.SaveZulassig = false;
    
                //-------------------
                this.BelPosList.Clear();
                pos = this.InitBelegPosition(bodyPos);
                // Menge and MengeBasis are set after InitBelegPosition, so they override whatever
                // that method derived.
                pos.Menge = drBelPos.IsNull("Menge") ? 0 : (decimal)drBelPos["Menge"];
                pos.MengeBasis = drBelPos.IsNull("MengeBasis") ? 0 : (decimal)drBelPos["MengeBasis"];
                //Artikel initialisieren
                pos.Artikel = new Artikel(_dbManager, _tools, MandantID, true);

                //Anzeigefelder
                SetPositionUserFeldes(drBelPos, pos);

		        //Belegpositionsreferenzen initialisieren
                try
                {
			        //Referenzpositionen löschen
			        pos.BelPosReferenzListe.Clear();
			        for (int i = 0 ; i < this.dtBelegePositionenReferenz.Rows.Count; i++)
			        {
                        DataRow row = this.dtBelegePositionenReferenz.Rows[i];
				        if((int)row["SessionID"] == sessID &&
					        (long)row["MdeBelID"] == mdeBelID &&
					        (int)row["MdeBelPosID"] == mdeBelPosID )
				        {
                            BelegPositionReferenz posRef = null;
                            posRef = pos.InitBelegPositionReferenz( row.IsNull("ReferenzBelPosID") ? 0 : (int)row["ReferenzBelPosID"],
                                                                    row.IsNull("Menge") ? 0 : (decimal)row["Menge"],
														            row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"],
														            row.IsNull("MengeVerarbeitet") ? 0 : (decimal)row["MengeVerarbeitet"],
														            row.IsNull("VorPosID") ? 0 : (int)row["VorPosID"],
														            row.IsNull("Kostenstelle") ? "" : (string)row["Kostenstelle"],
														            row.IsNull("Kostentraeger") ? "" : (string)row["Kostentraeger"],
                                                                    row.IsNull("ReferenzBelID") ? 0 : (int)row["ReferenzBelID"],
														            row.IsNull("Referenznummer") ? "" : (string)row["Referenznummer"],
														            row.IsNull("ReferenzTyp") ? "" : (string)row["ReferenzTyp"],
                                                                    row.IsNull("ReferenzBelPosStID") ? 0 : (int)row["ReferenzBelPosStID"],
														            false);
					                                                    
                           int refPosID = (int)row["ReferenzBelPosID"];

                           // Sets the shared DefaultView filter of the pallet table; the filter
                           // stays in place after this method, so any other user of that view sees
                           // it.
                           dtBelegePositionenReferenzPal.DefaultView.RowFilter = "SessionID=" + sessID + " AND MdeBelID=" + mdeBelID + " AND MdeBelPosID=" + mdeBelPosID  + " AND ReferenzBelPosID=" + refPosID;     
                           
                           //pal
                           for (int j = 0 ; j < this.dtBelegePositionenReferenzPal.DefaultView.Count; j++)
				            {
						            DataRow rowPal = this.dtBelegePositionenReferenzPal.DefaultView[j].Row;
						            decimal posRefMenge = rowPal.IsNull("Menge") ? 0 : (decimal)rowPal["Menge"];
						            int posRefReferenzBelPosStID = rowPal.IsNull("ReferenzBelPosStID") ? 0 : (int)rowPal["ReferenzBelPosStID"];
						            int mdeBelPosPalID = rowPal.IsNull("MdeBelPosPalID") ? 0 : (int)rowPal["MdeBelPosPalID"];
						            long versandeinheit = rowPal.IsNull("Versandeinheit") ? 0 : (long)rowPal["Versandeinheit"];
						            int stID = rowPal.IsNull("StID") ? 0 : (int)rowPal["StID"];
						            int referenzStID = rowPal.IsNull("ReferenzStID") ? 0 : (int)rowPal["ReferenzStID"];
						            decimal posRefMengeBasis = rowPal.IsNull("MengeBasis") ? 0 : (decimal)rowPal["MengeBasis"];
                                    short belegJahr = rowPal.IsNull("Belegjahr") ? (short)0 : (short)rowPal["Belegjahr"];
                                    int veLagerPlatzID = 0;
                                    string veLagerPlatzIDKurz = string.Empty;
                                    // PlatzID and Kurzbezeichnung only exist when the pallet rows
                                    // were loaded with the location join.
                                    if(dtBelegePositionenReferenzPal.Columns.Contains("PlatzID"))
                                    {
                                        veLagerPlatzID = rowPal.IsNull("PlatzID") ? 0 : (int)rowPal["PlatzID"];
                                    }
                                    if(dtBelegePositionenReferenzPal.Columns.Contains("Kurzbezeichnung"))
                                    {
                                        veLagerPlatzIDKurz = rowPal.IsNull("Kurzbezeichnung") ? string.Empty : (string)rowPal["Kurzbezeichnung"];
                                    }

                                    BelegPositionReferenzPal aktPositionReferenzPal = posRef.NewPaletteRefPos(mdeBelPosPalID, 
                                                                                                              versandeinheit, 
                                                                                                              stID, 
                                                                                                              referenzStID, 
                                                                                                              posRefMenge, 
                                                                                                              posRefMengeBasis, 
                                                                                                              posRefReferenzBelPosStID, 
                                                                                                              true);
                                    aktPositionReferenzPal.BelegJahr =  belegJahr;
                                    aktPositionReferenzPal.VeLagerPlatzID = veLagerPlatzID;
                                    aktPositionReferenzPal.VeLagerPlatzIDKurzbezeichnung = veLagerPlatzIDKurz; 
				            }

                           // Batches are attached only when the batch table was loaded; each is
                           // added as released and without a date.
                           if(dtBelegePositionenReferenzCh != null)
                           {
                                //Chargen
                                dtBelegePositionenReferenzCh.DefaultView.RowFilter = "SessionID=" + sessID + " AND MdeBelID=" + mdeBelID + " AND MdeBelPosID=" + mdeBelPosID  + " AND ReferenzBelPosID=" + refPosID;     
                                for (int j = 0 ; j < this.dtBelegePositionenReferenzCh.DefaultView.Count; j++)
				                {
						                DataRow rowCh = this.dtBelegePositionenReferenzCh.DefaultView[j].Row;
						                int chMdeBelPosChID = rowCh.IsNull("MdeBelPosChID") ? 0 : (int)rowCh["MdeBelPosChID"];
						                string chCharge = rowCh.IsNull("Charge") ? "" : (string)rowCh["Charge"];
						                decimal chMenge = rowCh.IsNull("Menge") ? 0 : (decimal)rowCh["Menge"];
						                int chReferenzBelPosStID = rowCh.IsNull("ReferenzBelPosStID") ? 0 : (int)rowCh["ReferenzBelPosStID"];
                                        posRef.AddBelPosRefCh(refPosID, chMdeBelPosChID, chCharge, chMenge, new DateTime(), Enumerations.FreigabeStatus.Freigegeben, chReferenzBelPosStID, false); 
				                }
                            }

                           if(dtBelegePositionenReferenzSn != null)
                           {
                                //Seriennummern
                                dtBelegePositionenReferenzSn.DefaultView.RowFilter = "SessionID=" + sessID + " AND MdeBelID=" + mdeBelID + " AND MdeBelPosID=" + mdeBelPosID  + " AND ReferenzBelPosID=" + refPosID;     
                                for (int j = 0 ; j < this.dtBelegePositionenReferenzSn.DefaultView.Count; j++)
				                {
						                DataRow rowSn = this.dtBelegePositionenReferenzSn.DefaultView[j].Row;
						                int sniMdeBelPosSnID = rowSn.IsNull("MdeBelPosSnID") ? 0 : (int)rowSn["MdeBelPosSnID"];
						                int sniReferenzBelPosStID = rowSn.IsNull("ReferenzBelPosStID") ? 0 : (int)rowSn["ReferenzBelPosStID"];
						                string sniSeriennummer = rowSn.IsNull("Seriennummer") ? "" : (string)rowSn["Seriennummer"];
						                DateTime sniVerfallsdatum = rowSn.IsNull("Verfallsdatum") ? new DateTime() : (DateTime)rowSn["Verfallsdatum"];
                                        string sniTag = rowSn.IsNull("Tag") ? "" : (string)rowSn["Tag"];
                                        posRef.NewBelPosRefSN(sniMdeBelPosSnID, sniSeriennummer, sniTag, sniVerfallsdatum, sniReferenzBelPosStID); 
				                }
                            }
			            }
			        }
                   
                    // Sub positions are built recursively with the same flag, so nested levels are
                    // attached as well.
                    if(zusammenFueren) positionenSubZusammenFueren(pos);

                }
                catch
                {
                    Messages.ZeigeMeldung( 5036, "abaMdeBelegePositionenReferenz");
                }
            }
            catch
            {
                Messages.ZeigeMeldung( 5081, "abaMdeBelegePositionen");
                pos = null; 
            }
            return pos;    
        }

        /// <summary>
        /// Copies header columns whose names match user fields, except USER_MdeErfassungBeginn and
        /// USER_MdeErfassungEnde; DBNull becomes null. Does nothing without user fields.
        /// </summary>
        private void SetBelegUserFeldes(DataRow dr)
        {
            if(this.UserFeldes ==  null) return;
            if(this.UserFeldes.FieldsList.Count == 0) return;
            for (int i = 0; i < this.UserFeldes.FieldsList.Count; i++)
            {
                UserFeldes.UserField field = (UserFeldes.UserField)this.UserFeldes.FieldsList[i];
                if( field.Name != "USER_MdeErfassungBeginn" && field.Name != "USER_MdeErfassungEnde")
                {
                    if(dr.Table.Columns.Contains(field.Name))
                    {
                        field.Value = (dr[field.Name] == DBNull.Value) ? null : dr[field.Name];
                    }
                }
            }
        }
        /// <summary>
        /// Puts the value of the configured extra column into
        /// BelegPositionFeldAnzeigeUnterBezeichnung2, or an empty string when it is null or cannot
        /// be read. User fields are then copied from matching columns only when the row's table has
        /// neither USER_MdeErfassungBeginn nor USER_MdeErfassungEnde; DBNull values are copied
        /// unchanged.
        /// </summary>
        private void SetPositionUserFeldes(DataRow drPosition, BelegPosition pos)
        {
            //Fremdattribute für Anzeige unter Bezeichnung2
            string attrib = this.Belegart.BelegPositionFeldAnzeigeUnterBezeichnung2;
            if(attrib != string.Empty)
            {
                if(drPosition.Table.Columns.Contains(attrib))
                {
                    try
                    {
                        string val = drPosition.IsNull(attrib) ? string.Empty : (drPosition[attrib]).ToString();
                        pos.BelegPositionFeldAnzeigeUnterBezeichnung2 = val;
                    }
                    catch
                    {
                        pos.BelegPositionFeldAnzeigeUnterBezeichnung2 = string.Empty;
                    }
                }
                
            }

            if(pos.UserFeldes == null) 
                return;
            
            if(pos.UserFeldes.FieldsList.Count == 0) return;
            
            for (int i = 0 ; i < pos.UserFeldes.FieldsList.Count; i++)
            {
                UserFeldes.UserField field = (UserFeldes.UserField)pos.UserFeldes.FieldsList[i];
                if(!drPosition.Table.Columns.Contains("USER_MdeErfassungBeginn") && !drPosition.Table.Columns.Contains("USER_MdeErfassungEnde"))
                {
                    if(drPosition.Table.Columns.Contains(field.Name))
                    {
                        field.Value = drPosition[field.Name];
                    }
                }
            }      
        }
	
	    /// <summary>
	    /// Fills and shows the detail form and copies its info fields back when it ends with OK. It
	    /// returns Cancel without a form only when the document is uninitialized and has no
	    /// position table.
	    /// </summary>
	    public override DialogResult OpenBelegdetailsForm()
	    {	
            DialogResult result;
		    frmBelegdetails Belegdetails = new frmBelegdetails();	
                
            if(!this.IsInitialize && dtBelegePositionen == null) return DialogResult.Cancel;
            Cursor.Current = Cursors.WaitCursor;
            //-------------------
            // InitializelstView
            BelegdetailsInitializelstView(Belegdetails);
            BelegdetailsInitLabels(Belegdetails);
            BelegdetailsFillBeleginfo(Belegdetails);
            BelegdetailsLoadBelegInList(Belegdetails);
            InitBelegdeteilsInfoFilds(Belegdetails);
   
            Cursor.Current = Cursors.Default;

            //DetailsForm Farbe
            loadFormFarbe(Belegdetails);

            loadFormMandantKuerzel(Belegdetails);

            Belegdetails.ShowDialog();
            result = Belegdetails.DialogResult;
		    if(result == System.Windows.Forms.DialogResult.OK)
			    SetBelegdeteilsInfoFilds(Belegdetails);

			CopyValues(Belegdetails);	


            return result;
	    }

        /// <summary>
        /// Colour code 0 means white; any other value is split into red, green and blue by
        /// Tools.ParseRgb.
        /// </summary>
        private void loadFormFarbe(frmBelegdetails frm)
        {
            int colorCode = _dbManager.Konfiguration.Settings.Form_Farbe;
            if(colorCode == 0) 
            {
                frm.BackColor = System.Drawing.Color.White;
            }
            else
            {
                int aR, aG, aB;
                Tools.ParseRgb(colorCode, out aR, out aG, out aB);
                frm.BackColor = System.Drawing.Color.FromArgb(aR, aG, aB);
            }
        }

        /// <summary>
        /// Without a configured short name the form title set by BelegdetailsFillBeleginfo is kept.
        /// </summary>
        private void loadFormMandantKuerzel(frmBelegdetails frm)
        {
            string kuerzel = _dbManager.Konfiguration.Settings.Form_Kuerzel;
            if(kuerzel == string.Empty) 
                return;
            
            frm.Text = this._dbManager.Konfiguration.Settings.Form_Kuerzel + ": " + this.Belegart.Bezeichnung; 
        }
	    private void CopyValues(frmBelegdetails Belegdetails)
		{
			this.DinamischFelder = this.DinamischFelder;
		}

	    /// <summary>
	    /// Adds three columns titled from Strings entries; width -2 lets the ListView size each
	    /// column to its header.
	    /// </summary>
	    public void BelegdetailsInitializelstView(frmBelegdetails Belegdetails)
        {
            string pos = Strings.String("*",8).String;
            string bez = Strings.String("*",77).String;
            string menge = Strings.String("*",60).String;

            Belegdetails.lstView.View = System.Windows.Forms.View.Details;
            Belegdetails.lstView.CheckBoxes = false;
            Belegdetails.lstView.FullRowSelect = true;
		    Belegdetails.lstView.Columns.Add( pos , -2, HorizontalAlignment.Left);
		    Belegdetails.lstView.Columns.Add(  menge , -2, HorizontalAlignment.Right);
		    Belegdetails.lstView.Columns.Add(  bez , -2, HorizontalAlignment.Left);
        }
	
        /// <summary>
        /// For the PPS loading variant the two info text boxes are read-only and get other labels.
        /// </summary>
        private void BelegdetailsInitLabels(frmBelegdetails Belegdetails)
        {
            Belegdetails.lblBelNum.Text = Strings.String("*",38).String;
            Belegdetails.txt1.Enabled = true;
            Belegdetails.txt2.Enabled = true;
            if(this.Belegart.IstPpsVerladungVK)
            {
                Belegdetails.txt1.Enabled = false;
                Belegdetails.txt2.Enabled = false;
                Belegdetails.lbl1.Text = Strings.String("SollBeleg",35).String;
                Belegdetails.lbl2.Text = Strings.String("SollBeleg",37).String;
            }
        }

	    /// <summary>
	    /// For PPS documents shows project number and FaBelID, and the end date only when one was
	    /// read, since a missing date equals new DateTime(0).
	    /// </summary>
	    private void BelegdetailsFillBeleginfo(frmBelegdetails frm)
	    {
            frm.Text = this.Belegart.Bezeichnung;
		    frm.lblBelNum.Text = this.Referenznummer;
		    frm.lblBelMatchcode.Text = this.Matchcode;

            if(this.Belegart.IstPPS)
            {
                frm.txt1.Text = this.Projektnummer + " / " + this.FaBelID.ToString();
                if(this.Endtermin != new DateTime(0))
                {
                   frm.txt2.Text = this.Endtermin.ToString();
                }
            }
	    }

	    /// <summary>
	    /// Lists only top-level rows; sub positions (MdeBelPosStID not 0) are not shown.
	    /// </summary>
	    private void BelegdetailsLoadBelegInList(frmBelegdetails Belegdetails)
        {
            for (int i = 0; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                DataRow row = this.dtBelegePositionen.Rows[i]; 

                short stuecklistenTyp = row.IsNull("StuecklistenTyp") ? (short)0 : (short)row["StuecklistenTyp"];
                int mdeBelPosStId = row.IsNull("MdeBelPosStID") ? 0 : (int)row["MdeBelPosStID"];
                if(mdeBelPosStId == 0)
                {
                    this.BelegdetailsAddPositionInListView(Belegdetails, row);
                }
            }
        }

	
	    /// <summary>
	    /// Shows the row's open amount, Menge minus MengeVerarbeitet, formatted with "G0", and
	    /// colours the line by FarbeID when set.
	    /// </summary>
	    private void BelegdetailsAddPositionInListView(frmBelegdetails Belegdetails, DataRow drow)
        {
		    string artnummer = string.Empty;
		    string artBezeichung1 = string.Empty;
		    decimal menge = 0;
            decimal mengeVerarbeitet = 0;
            int farbe = 0;

		    artnummer = drow.IsNull("Artikelnummer") ? "" : (string)drow["Artikelnummer"];
		    artBezeichung1 = drow.IsNull("Bezeichnung1") ? "" : (string)drow["Bezeichnung1"];
		    menge = drow.IsNull("Menge") ? 0 : (decimal)drow["Menge"];
		    mengeVerarbeitet = drow.IsNull("MengeVerarbeitet") ? 0 : (decimal)drow["MengeVerarbeitet"];
            farbe = drow.IsNull("FarbeID") ? 0 : (int)drow["FarbeID"];
     	
            menge = menge - mengeVerarbeitet;

	        System.Windows.Forms.ListViewItem lstItem = new System.Windows.Forms.ListViewItem();
            lstItem.Text = artnummer;
            lstItem.SubItems.Add(menge.ToString("G0"));
            lstItem.SubItems.Add(artBezeichung1);
            if(farbe != 0)
            {
                int aR, aG, aB;
                Tools.ParseRgb(farbe, out aR, out aG,out aB);
                lstItem.BackColor = System.Drawing.Color.FromArgb(aR, aG, aB);
            }

		    Belegdetails.lstView.Items.Add(lstItem);
        }

	    /// <summary>
	    /// Shows the open positions and returns the chosen index through ItemIndex and
	    /// beleg.BlatternIndex. The hidden first column holds the row or sub-list index, which the
	    /// next-position searches use as start. A cancelled form keeps the previous BlatternIndex,
	    /// or -1. A given selectedPositionIndex preselects the line whose index text matches.
	    /// </summary>
	    public virtual DialogResult OpenBelegPositionFormBlattern(Beleg beleg, System.Drawing.Point formLocation, out int ItemIndex, int? selectedPositionIndex)
        {
		    frmAuswahl frmPositionenenBlattern = new frmAuswahl();
            ItemIndex = -1;
            if(this.Belegart.IstPpsVerladungVK)
            {
                frmPositionenenBlattern.Text = Strings.String("SollBeleg",33).String;
            }
            else
            {
                frmPositionenenBlattern.Text = Strings.String("SollBeleg",36).String;
            }

            if(this.FarbeID != 0)
            {
                int r, g, b;
                Tools.ParseRgb(this.FarbeID, out r, out g, out b);
                frmPositionenenBlattern.BackColor = System.Drawing.Color.FromArgb(r, g, b);
            }

            frmPositionenenBlattern.lstView.View = View.Details;
		    frmPositionenenBlattern.lstView.CheckBoxes = false;
            frmPositionenenBlattern.lstView.FullRowSelect = true;
            // Width 0 hides this column; its text is the position index read back after the
            // dialog.
            frmPositionenenBlattern.lstView.Columns.Add("PosIndex", 0, HorizontalAlignment.Left);
            frmPositionenenBlattern.lstView.Columns.Add("Artikelnummer", -2, HorizontalAlignment.Left);
            frmPositionenenBlattern.lstView.Columns.Add("Rest  ", -2, HorizontalAlignment.Left);
            frmPositionenenBlattern.lstView.Columns.Add("Bezeichnung", -2, HorizontalAlignment.Left);
            if(this.Belegart.SollbelegSperrModus == 2)
            {
                frmPositionenenBlattern.lstView.Columns.Add("Gesperrt von", -2, HorizontalAlignment.Left);
            }
		   
            Cursor.Current = Cursors.WaitCursor;   
            if(ResourcePosition == null)
            {
                LoadAuswahlForm2PositionBlattern(frmPositionenenBlattern, beleg);
            }
            else
            {
                LoadAuswahlForm2ResourcePositionBlattern(frmPositionenenBlattern, beleg);
            }

            Cursor.Current = Cursors.Default;

            if(selectedPositionIndex != null)
            {
                for (int i = 0 ; i < frmPositionenenBlattern.lstView.Items.Count; i++)
                {
                    ListViewItem item = frmPositionenenBlattern.lstView.Items[i];
                    if(item.Text == selectedPositionIndex.ToString())
                    {
                        frmPositionenenBlattern.lstView.Items[i].Selected = true;
                        break;
                    }
                }
            }

		    frmPositionenenBlattern.ShowDialog();
		    if (frmPositionenenBlattern.DialogResult == System.Windows.Forms.DialogResult.OK && frmPositionenenBlattern.lstView.SelectedIndices.Count != 0)
		    {
                ItemIndex = frmPositionenenBlattern.lstView.SelectedIndices[0];
                ListViewItem item = frmPositionenenBlattern.lstView.Items[ItemIndex];
                // The visible order can differ from the index order because lines with no rest are
                // left out, so the index is read from the item text, not from its list position.
                ItemIndex = int.Parse(item.Text);
                this._positionenenListBlatternIndex = ItemIndex;
		    }
		    else
		    {
		        if(beleg.BlatternIndex > -1)
		        {
                    //wenn Formular abgebrochen wird
                    ItemIndex = beleg.BlatternIndex;
		        }
		        else
		        {
		            ItemIndex = -1;
		        }
		    }
            beleg.BlatternIndex = ItemIndex;

            return frmPositionenenBlattern.DialogResult;
        }

        /// <summary>
        /// Order matters: Soll amounts first, then Ist amounts, then overflow moved to later rows,
        /// then lock status, and only then the list.
        /// </summary>
        private void LoadAuswahlForm2PositionBlattern(frmAuswahl frmPositionenenBlattern, Beleg beleg)
        {
            this.fillSollMenge2RestPosition();
            this.fillIstMenge2RestPosition(beleg);
            this.recalcRestPositionen();
            //ermittle sperrsatus:
            this.fillSperrStatus();
            
            this.fillListView(frmPositionenenBlattern);
        }
        private void LoadAuswahlForm2ResourcePositionBlattern(frmAuswahl frmPositionenenBlattern, Beleg beleg)
        {
            this.fillSollMenge2ResourceRestPositionen();
            this.fillIstMenge2ResourceRestPosition(beleg);
            this.recalcRestPositionen();
            //ermittle sperrsatus:
            this.fillSperrStatus();
            
            this.fillListView(frmPositionenenBlattern);
        }

        /// <summary>
        /// Starts a fresh list with one entry per position row, keeping the row index.
        /// </summary>
        private void fillSollMenge2RestPosition()
        {
            this._RestPositionen.Clear();

            for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i ++)
            {
                this.fillSollMenge2RestPosition(i, this.dtBelegePositionen.Rows[i]);
            }
        }

        /// <summary>
        /// Builds the list from the ResourcePosition's sub positions, with SollMenge as Menge minus
        /// MengeVerarbeitet and the position's stored factor.
        /// </summary>
        private void fillSollMenge2ResourceRestPositionen()
        {
            this._RestPositionen.Clear();
            BelegPosition pos = null;
            for (int i = 0 ; i < this.ResourcePosition.BelPosSubPosListe.Count; i ++)
            {
                pos = this.ResourcePosition.BelPosSubPosListe[i]; 

                RestPosition newRestPos = new RestPosition();
                newRestPos.Index = i;
                newRestPos.Artikelnummer = pos.Artikelnummer;
                newRestPos.AuspraegungID = pos.AuspraegungID;
                newRestPos.Bezeichnung1 = pos.Bezeichnung1;
                newRestPos.MengeArt = pos.MengeArt;
                newRestPos.Mengeneinheit = pos.Mengeneinheit;
                newRestPos.Umrechnung = pos.MengeUmrechnung;
                newRestPos.FarbeID = pos.FarbeID;
                newRestPos.Einzelpreis = pos.Einzelpreis.GetValueOrDefault();
                newRestPos.SollMenge = pos.Menge - pos.MengeVerarbeitet;
                newRestPos.IstMenge = 0;
                newRestPos.StuecklistenTyp = (short)pos.StuecklistenTyp;
                newRestPos.MdeBelPosID = pos.MdeBelPosID;
                newRestPos.MdeBelPosStID = pos.MdeBelPosStID;
                newRestPos.MengeFaktor = pos.MengeFaktor;

                this._RestPositionen.Add(newRestPos);
            }

        }

        /// <summary>
        /// The factor is derived as MengeBasis / Menge, so Menge 2 and MengeBasis 24 give 12; Menge
        /// 0 uses factor 1. SollMenge is Menge minus MengeVerarbeitet.
        /// </summary>
        private void fillSollMenge2RestPosition(int PositionIndex, DataRow dRow)
        {
            if (dRow == null) return;

            decimal Umrechnung = 0;
            decimal Menge = dRow.IsNull("Menge") ? 0 : (decimal)dRow["Menge"];
            decimal MengeBasis = dRow.IsNull("MengeBasis") ? 0 : (decimal)dRow["MengeBasis"];
            decimal MengeVerarbeitet = dRow.IsNull("MengeVerarbeitet") ? 0 : (decimal)dRow["MengeVerarbeitet"];

            if(Menge != 0)
            {
                Umrechnung = MengeBasis / Menge;
            }
            else
            {
                Umrechnung = 1;
            }
            Menge -= MengeVerarbeitet;

            RestPosition newRestPos = new RestPosition();
            newRestPos.Index = PositionIndex;
            newRestPos.MdeBelPosID = dRow.IsNull("MdeBelPosID") ? 0 : (int)dRow["MdeBelPosID"];
            newRestPos.Artikelnummer = dRow.IsNull("Artikelnummer") ? "" : (string)dRow["Artikelnummer"];
            newRestPos.AuspraegungID = dRow.IsNull("AuspraegungID") ? 0 : (int)dRow["AuspraegungID"];
            newRestPos.Bezeichnung1 = dRow.IsNull("Bezeichnung1") ? "" : (string)dRow["Bezeichnung1"];
            newRestPos.MengeArt = dRow.IsNull("MengeArt") ? (Int16)0 : (Int16)dRow["MengeArt"];
            newRestPos.Mengeneinheit = dRow.IsNull("Mengeneinheit") ? "" : (string)dRow["Mengeneinheit"];
            newRestPos.Umrechnung = Umrechnung;
            newRestPos.FarbeID = dRow.IsNull("FarbeID") ? 0 : (int)dRow["FarbeID"];
            newRestPos.Einzelpreis = dRow.IsNull("Einzelpreis") ? 0 : (decimal)dRow["Einzelpreis"];
            newRestPos.SollMenge = Menge;
            newRestPos.IstMenge = 0;
            newRestPos.StuecklistenTyp = dRow.IsNull("StuecklistenTyp") ? (short)0 : (short)dRow["StuecklistenTyp"];
            newRestPos.MdeBelPosStID = dRow.IsNull("MdeBelPosStID") ? 0 : (int)dRow["MdeBelPosStID"];
            newRestPos.MengeFaktor = dRow.IsNull("MengeFaktor") ? 0 : (decimal)dRow["MengeFaktor"];

            this._RestPositionen.Add(newRestPos);
        }

        /// <summary>
        /// Spreads the Ist-Beleg's top-level positions over the list; sub positions are not
        /// visited.
        /// </summary>
        private void fillIstMenge2RestPosition(Beleg istBeleg)
        {
            for (int i = 0 ; i < istBeleg.BelPosList.Count; i ++)
            {
                BelegPosition pos = (BelegPosition)istBeleg.BelPosList[i];
                this.fillIstMenge2RestPosition(pos);
            }

        }

        /// <summary>
        /// Spreads the sub positions of the Ist-Beleg's ResourcePosition over the list; without one
        /// nothing is added.
        /// </summary>
        private void fillIstMenge2ResourceRestPosition(Beleg istBeleg)
        {
            if(istBeleg.ResourcePosition == null)
                return;

            BelegPosition pos = null;
            for (int i = 0 ; i < istBeleg.ResourcePosition.BelPosSubPosListe.Count; i ++)
            {
                pos = istBeleg.ResourcePosition.BelPosSubPosListe[i];
                this.fillIstMenge2ResourceRestPosition(pos);
            }

        }

        /// <summary>
        /// Adds one savable Ist position to the list. First, the first entry with the same article,
        /// variant, kind, factor, colour and price that still has an open amount takes the whole
        /// Menge; it must also belong to the position's Soll reference when one exists. Otherwise
        /// the Menge goes to the already covered entries with that key, walking from the end. An
        /// entry can go negative; recalcRestPositionen moves the excess on.
        /// </summary>
        private void fillIstMenge2RestPosition(BelegPosition pos)
        {
            bool istVerarbeitet = false;
            if(pos == null)
                return;

            if(!pos.SaveZulassig)
                return;

            for (int i = 0 ; i < this._RestPositionen.Count; i ++)
            {
                RestPosition restPos = (RestPosition)this._RestPositionen[i];
                if(restPos.Artikelnummer == pos.Artikelnummer &&
                    restPos.AuspraegungID   == pos.AuspraegungID &&
                    restPos.MengeArt == pos.MengeArt &&
                    restPos.Umrechnung == pos.MengeUmrechnung &&
                    restPos.FarbeID == pos.FarbeID &&
                    (restPos.SollMenge - restPos.IstMenge) > 0)
                {
                    Decimal? restPosPreis = restPos.Einzelpreis;
                    Decimal? sollPosPreis = pos.Einzelpreis;
                    if(restPosPreis.GetValueOrDefault() == sollPosPreis.GetValueOrDefault() 
                        && restPosPreis.HasValue == sollPosPreis.HasValue)
                    {
                        if(pos.ReferenzBelegPositionSoll == null || pos.ReferenzBelegPositionSoll.MdeBelPosID == restPos.MdeBelPosID)
                        {
                            restPos.IstMenge = restPos.IstMenge + pos.Menge;
                            istVerarbeitet = true;
                            break;
                        }
                    }
                }
            }
            if(istVerarbeitet)
                return;

            for (int i = this._RestPositionen.Count - 1 ; i > -1; i -= 1)
            {
                RestPosition restPos = (RestPosition)this._RestPositionen[i];
                if(restPos.Artikelnummer == pos.Artikelnummer &&
                    restPos.AuspraegungID   == pos.AuspraegungID &&
                    restPos.MengeArt == pos.MengeArt &&
                    restPos.Umrechnung == pos.MengeUmrechnung &&
                    restPos.FarbeID == pos.FarbeID &&
                    (restPos.SollMenge - restPos.IstMenge) <= 0)
                {
                    Decimal? restPosPreis = restPos.Einzelpreis;
                    Decimal? sollPosPreis = pos.Einzelpreis;
                    if(restPosPreis.GetValueOrDefault() == sollPosPreis.GetValueOrDefault() 
                        && restPosPreis.HasValue == sollPosPreis.HasValue)
                    {
                        restPos.IstMenge = restPos.IstMenge + pos.Menge;
                        istVerarbeitet = true;
                    }
                }
            }

        }

        /// <summary>
        /// Same distribution rules as fillIstMenge2RestPosition, used for sub positions of a
        /// ResourcePosition.
        /// </summary>
        private void fillIstMenge2ResourceRestPosition(BelegPosition pos)
        {
            bool istVerarbeitet = false;
            if(pos == null)
                return;

            if(!pos.SaveZulassig)
                return;

            for (int i = 0 ; i < this._RestPositionen.Count; i ++)
            {
                RestPosition restPos = (RestPosition)this._RestPositionen[i];
                if(restPos.Artikelnummer == pos.Artikelnummer &&
                    restPos.AuspraegungID   == pos.AuspraegungID &&
                    restPos.MengeArt == pos.MengeArt &&
                    restPos.Umrechnung == pos.MengeUmrechnung &&
                    restPos.FarbeID == pos.FarbeID &&
                    (restPos.SollMenge - restPos.IstMenge) > 0)
                {
                    Decimal? restPosPreis = restPos.Einzelpreis;
                    Decimal? sollPosPreis = pos.Einzelpreis;
                    if(restPosPreis.GetValueOrDefault() == sollPosPreis.GetValueOrDefault() 
                        && restPosPreis.HasValue == sollPosPreis.HasValue)
                    {
                        if(pos.ReferenzBelegPositionSoll == null || pos.ReferenzBelegPositionSoll.MdeBelPosID == restPos.MdeBelPosID)
                        {
                            restPos.IstMenge = restPos.IstMenge + pos.Menge;
                            istVerarbeitet = true;
                            break;
                        }
                    }
                }
            }
            if(istVerarbeitet)
                return;

            for (int i = this._RestPositionen.Count - 1 ; i > -1; i -= 1)
            {
                RestPosition restPos = (RestPosition)this._RestPositionen[i];
                if(restPos.Artikelnummer == pos.Artikelnummer &&
                    restPos.AuspraegungID   == pos.AuspraegungID &&
                    restPos.MengeArt == pos.MengeArt &&
                    restPos.Umrechnung == pos.MengeUmrechnung &&
                    restPos.FarbeID == pos.FarbeID &&
                    (restPos.SollMenge - restPos.IstMenge) <= 0)
                {
                    Decimal? restPosPreis = restPos.Einzelpreis;
                    Decimal? sollPosPreis = pos.Einzelpreis;
                    if(restPosPreis.GetValueOrDefault() == sollPosPreis.GetValueOrDefault() 
                        && restPosPreis.HasValue == sollPosPreis.HasValue)
                    {
                        restPos.IstMenge = restPos.IstMenge + pos.Menge;
                        istVerarbeitet = true;
                    }
                }
            }

        }

        /// <summary>
        /// Adds every entry with a non-zero rest, negative ones included. In production mode 1
        /// without a ResourcePosition, sub positions are left out. Entries in work by another
        /// Erfasser are drawn gray, which overrides their colour.
        /// </summary>
        private void fillListView(frmAuswahl frmPositionenenBlattern)
        {
            frmPositionenenBlattern.lstView.Items.Clear();
            for (int i = 0 ; i < this._RestPositionen.Count; i ++)
            {
                RestPosition restPos = (RestPosition)this._RestPositionen[i];
                decimal rest = restPos.SollMenge - restPos.IstMenge;
                if(rest != 0)
                {
                    if(this.Belegart.OnlineProduktionModus == 1 && restPos.MdeBelPosStID != 0 && ResourcePosition == null) continue;
                    System.Windows.Forms.ListViewItem lstItem = new System.Windows.Forms.ListViewItem();
                    lstItem.Text = restPos.Index.ToString();
                    lstItem.SubItems.Add(restPos.Artikelnummer);
                    lstItem.SubItems.Add(rest.ToString("G0"));
                    lstItem.SubItems.Add(restPos.Bezeichnung1);
                    if(this.Belegart.SollbelegSperrModus == 2)
                    {
                        lstItem.SubItems.Add(restPos.Gespert_von);
                    }
                    
                    if(restPos.FarbeID != 0)
                    {
                        int r, g, b;
                        Tools.ParseRgb(restPos.FarbeID, out r, out g,out b);
                        lstItem.BackColor = System.Drawing.Color.FromArgb(r, g, b);
                    }
                    //markiere Positionen, die von andere Benutzer geöffnet sind 
                    if(!string.IsNullOrEmpty(restPos.InBearbeitung) && restPos.InBearbeitung != this._konfigurator.Settings.Erfasser)
                    {
                        lstItem.BackColor = System.Drawing.Color.Gray;
                        lstItem.ForeColor = System.Drawing.Color.LightGray;
                    }

                    frmPositionenenBlattern.lstView.Items.Add(lstItem);
                }
            }
        }

        /// <summary>
        /// Moves negative rests (more Ist than Soll) to later entries with the same key that are
        /// still open.
        /// </summary>
        private void recalcRestPositionen()
        {
            for (int i = 0 ; i < this._RestPositionen.Count; i ++)
            {
                RestPosition restPos = (RestPosition)this._RestPositionen[i];
                if(restPos.SollMenge - restPos.IstMenge < 0)
                {
                    this.recalcRestPosition(restPos, i);
                }
            }
        }

        /// <summary>
        /// Moves the excess of one entry to the next later open entry with the same key and price.
        /// With A at Soll 5, Ist 7 and a later B at Soll 4, Ist 0, A ends at Ist 5 and B at Ist 2.
        /// If B now has excess, it is passed on the same way; excess with no later open entry stays
        /// negative.
        /// </summary>
        private void recalcRestPosition(RestPosition restPos, int restPosIndex)
        {
            for (int i = restPosIndex + 1; i < this._RestPositionen.Count; i ++)
            {
                RestPosition aRestPos = (RestPosition)this._RestPositionen[i];
                if(restPos.Artikelnummer == aRestPos.Artikelnummer 
                        && restPos.AuspraegungID   == aRestPos.AuspraegungID 
                        && restPos.MengeArt == aRestPos.MengeArt 
                        && restPos.Umrechnung == aRestPos.Umrechnung 
                        && restPos.FarbeID == aRestPos.FarbeID
                        && (restPos.SollMenge - restPos.IstMenge) < 0
                        && (aRestPos.SollMenge - aRestPos.IstMenge) > 0
                        && restPos.Einzelpreis == aRestPos.Einzelpreis)
                {
                    decimal rest = restPos.SollMenge - restPos.IstMenge;
                    restPos.IstMenge += rest;
                    rest = rest * -1;
                    aRestPos.IstMenge += rest;
                    if((aRestPos.SollMenge - aRestPos.IstMenge) < 0)
                    {
                        this.recalcRestPosition(aRestPos, i);
                    }
                }
            }

        }

        /// <summary>
        /// In lock mode 2 and online, reads each position's lock holder and status from the
        /// publisher and writes them into the matching list entries. Gespert_von is the device's
        /// Bearbeiter and Abonnement text, or the raw InBearbeitung value when no device row gives
        /// a Bearbeiter. The query filters on the configured MachineID.
        /// </summary>
        private void fillSperrStatus()
        {
            if(!_dbManager.Konfiguration.Settings.Online) return;
            if(this.Belegart.SollbelegSperrModus != 2) return;
            
            string sql = "select abaMdeBelegePositionen.MdeBelPosID, abaMdeBelegePositionen.InBearbeitung, abaMdeBelegePositionen.SperrStatus, abaMdeGeraete.Bearbeiter, "
                                + "(abaMdeGeraete.Bearbeiter + ' ' + abaMdeGeraete.Abonnement) as Gespert_von from abaMdeBelegePositionen left join abaMdeGeraete on"
                                + "(abaMdeBelegePositionen.InBearbeitung = abaMdeGeraete.MachineID and abaMdeGeraete.AppName = 'MDE Belege') where "
                                + "abaMdeBelegePositionen.Mandant = " + this.MandantID + " and abaMdeBelegePositionen.MachineID = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID) + " and abaMdeBelegePositionen.SessionID = " + this.SessionID
                                + " and abaMdeBelegePositionen.MdeBelID = " + this.MdeBelID + " order by abaMdeBelegePositionen.MdeBelPosID";
            DataTable dt = _dbManager.GetDataTableFromPublisher(sql, "abaMdeBelegePositionen");
            if(dt == null) return;
            if(dt.Rows.Count == 0) return;
            for (int i = 0 ; i < dt.Rows.Count; i ++)
            {
                DataRow row = dt.Rows[i];
                int mdeBelPosID = (int)row["MdeBelPosID"];
                string inBearbeitung = row.IsNull("InBearbeitung") ? "" : (string)row["InBearbeitung"];
                short sperrStatus = row.IsNull("SperrStatus") ? (short)0 : (short)row["SperrStatus"];
                string bearbeiter = row.IsNull("Bearbeiter") ? "" : (string)row["Bearbeiter"];
                string gespeert_von = row.IsNull("Gespert_von") ? "" : (string)row["Gespert_von"];
                if(string.IsNullOrEmpty(bearbeiter)) gespeert_von = inBearbeitung;
                for(int j = 0; j < this._RestPositionen.Count; j++)
                {
                    if(mdeBelPosID == ((RestPosition)this._RestPositionen[j]).MdeBelPosID)
                    {
                        ((RestPosition)this._RestPositionen[j]).InBearbeitung = inBearbeitung;
                        ((RestPosition)this._RestPositionen[j]).SperrStatus = sperrStatus;
                        ((RestPosition)this._RestPositionen[j]).Gespert_von = gespeert_von;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Attaches as sub positions all rows whose MdeBelPosStID equals the master's MdeBelPosID,
        /// numbering their PosIndex from 1 in table order. The sub positions are built directly and
        /// are not put into the position cache.
        /// </summary>
        private void positionenSubZusammenFueren(BelegPosition masterPosition)
        {
            for (int i = 0 ; i < this.dtBelegePositionen.Rows.Count; i++)
            {
                int posMdeBelPosStId = this.dtBelegePositionen.Rows[i].IsNull("MdeBelPosStID") ? 0 : (int)this.dtBelegePositionen.Rows[i]["MdeBelPosStID"];
                if(posMdeBelPosStId != 0)
                {
                    if(masterPosition.MdeBelPosID == posMdeBelPosStId)
                    {
                        BelegPosition subPos = InitBelegPosition(this.dtBelegePositionen.Rows[i], true);
                        masterPosition.BelPosSubPosListe.Add(subPos);
                        subPos.ParentPosition = masterPosition;
                        subPos.PosIndex = masterPosition.BelPosSubPosListe.Count;
                    }
                }
            }
        }

        /// <summary>
        /// Sets the position whose sub positions the searches and list use, and resets
        /// BlatternIndex because an index from the row table means nothing in the sub-position
        /// list.
        /// </summary>
        public override void SetResourcePosition(BelegPosition pos)
        {
            this.BlatternIndex = -1;
            this.ResourcePosition = pos;
        }

        /// <summary>
        /// Passes all arguments to abaspMDEGetNextPosition, MengeBasis as a money parameter, and
        /// returns its first result table, or null when there is no result or no table.
        /// </summary>
        private DataTable mdeGetNextPosition(Int16 mandant, 
                                           string machineID,
                                           long mdeBelID,
                                           int mdeBelPosID,
                                           string artikelnummer,
                                           int auspraegungID,
                                           decimal mengeBasis,
                                           int lagerPlatzId,
                                           string sollBelegMachineId,
                                           long sollBelegMdeBelId,
                                           int sollBelegMdeBelPosId,
                                           long versandeinheit,
                                           Int16 belegjahr,
                                           string charge,
                                           Int16 ignorePos,
                                           Int16 ignoreArtikelLager,
                                           int mdeBelPosStId,
                                           string mdeErfasser,
                                           string mdeKennzeichen)
        {
            List<System.Data.SqlClient.SqlParameter> parameters = new List<System.Data.SqlClient.SqlParameter>();
            System.Data.SqlClient.SqlParameter ParaMandant = new System.Data.SqlClient.SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
            ParaMandant.Value = mandant;
            parameters.Add(ParaMandant);

            System.Data.SqlClient.SqlParameter ParaMachineId = new System.Data.SqlClient.SqlParameter("@MachineID", System.Data.SqlDbType.VarChar);
            ParaMachineId.Value = machineID;
            parameters.Add(ParaMachineId);

            System.Data.SqlClient.SqlParameter ParaMdeBelID = new System.Data.SqlClient.SqlParameter("@MdeBelID", System.Data.SqlDbType.BigInt);
            ParaMdeBelID.Value = mdeBelID;
            parameters.Add(ParaMdeBelID);

            System.Data.SqlClient.SqlParameter ParaMdeBelPosID = new System.Data.SqlClient.SqlParameter("@MdeBelPosID", System.Data.SqlDbType.Int);
            ParaMdeBelPosID.Value = mdeBelPosID;
            parameters.Add(ParaMdeBelPosID);

            System.Data.SqlClient.SqlParameter ParaArtikelnummer = new System.Data.SqlClient.SqlParameter("@Artikelnummer", System.Data.SqlDbType.VarChar);
            ParaArtikelnummer.Value = artikelnummer;
            parameters.Add(ParaArtikelnummer);

            System.Data.SqlClient.SqlParameter ParaAuspraegungID = new System.Data.SqlClient.SqlParameter("@AuspraegungID", System.Data.SqlDbType.Int);
            ParaAuspraegungID.Value = auspraegungID;
            parameters.Add(ParaAuspraegungID);

            System.Data.SqlClient.SqlParameter ParaMengeBasis = new System.Data.SqlClient.SqlParameter("@MengeBasis", System.Data.SqlDbType.Money);
            ParaMengeBasis.Value = mengeBasis;
            parameters.Add(ParaMengeBasis);

            System.Data.SqlClient.SqlParameter ParaLagerPlatzId = new System.Data.SqlClient.SqlParameter("@LagerPlatzId", System.Data.SqlDbType.Int);
            ParaLagerPlatzId.Value = lagerPlatzId;
            parameters.Add(ParaLagerPlatzId);

            System.Data.SqlClient.SqlParameter ParaSollBelegMachineId = new System.Data.SqlClient.SqlParameter("@SollBelegMachineId", System.Data.SqlDbType.VarChar);
            ParaSollBelegMachineId.Value = sollBelegMachineId;
            parameters.Add(ParaSollBelegMachineId);

            System.Data.SqlClient.SqlParameter ParaSollBelegMdeBelId = new System.Data.SqlClient.SqlParameter("@SollBelegMdeBelId", System.Data.SqlDbType.BigInt);
            ParaSollBelegMdeBelId.Value = sollBelegMdeBelId;
            parameters.Add(ParaSollBelegMdeBelId);

            System.Data.SqlClient.SqlParameter ParaSollBelegMdeBelPosId = new System.Data.SqlClient.SqlParameter("@SollBelegMdeBelPosId", System.Data.SqlDbType.Int);
            ParaSollBelegMdeBelPosId.Value = sollBelegMdeBelPosId;
            parameters.Add(ParaSollBelegMdeBelPosId);

            System.Data.SqlClient.SqlParameter ParaVersandeinheit = new System.Data.SqlClient.SqlParameter("@Versandeinheit", System.Data.SqlDbType.BigInt);
            ParaVersandeinheit.Value = versandeinheit;
            parameters.Add(ParaVersandeinheit);

            System.Data.SqlClient.SqlParameter ParaBelegjahr = new System.Data.SqlClient.SqlParameter("@Belegjahr", System.Data.SqlDbType.SmallInt);
            ParaBelegjahr.Value = belegjahr;
            parameters.Add(ParaBelegjahr);

            System.Data.SqlClient.SqlParameter ParaCharge = new System.Data.SqlClient.SqlParameter("@Charge", System.Data.SqlDbType.VarChar);
            ParaCharge.Value = charge;
            parameters.Add(ParaCharge);

            System.Data.SqlClient.SqlParameter ParaIgnorePos = new System.Data.SqlClient.SqlParameter("@IgnorePos", System.Data.SqlDbType.SmallInt);
            ParaIgnorePos.Value = ignorePos;
            parameters.Add(ParaIgnorePos);

            System.Data.SqlClient.SqlParameter ParaIgnoreArtikelLager = new System.Data.SqlClient.SqlParameter("@IgnoreArtikelLager", System.Data.SqlDbType.SmallInt);
            ParaIgnoreArtikelLager.Value = ignoreArtikelLager;
            parameters.Add(ParaIgnoreArtikelLager);

            System.Data.SqlClient.SqlParameter ParaMdeBelPosStId = new System.Data.SqlClient.SqlParameter("@MdeBelPosStId", System.Data.SqlDbType.Int);
            ParaMdeBelPosStId.Value = mdeBelPosStId;
            parameters.Add(ParaMdeBelPosStId);

            System.Data.SqlClient.SqlParameter ParaMdeErfasser = new System.Data.SqlClient.SqlParameter("@MdeErfasser", System.Data.SqlDbType.VarChar);
            ParaMdeErfasser.Value = mdeErfasser;
            parameters.Add(ParaMdeErfasser);

            System.Data.SqlClient.SqlParameter ParaMdeKennzeichen = new System.Data.SqlClient.SqlParameter("@MdeKennzeichen", System.Data.SqlDbType.VarChar);
            ParaMdeKennzeichen.Value = mdeKennzeichen;
            parameters.Add(ParaMdeKennzeichen);

            DataSet dsBelegePosition = this._dbManager.ExecuteProcedure("abaspMDEGetNextPosition",parameters);
	        DataTable dtBelegePosition = null;
            if(dsBelegePosition != null)
            {
                if(dsBelegePosition.Tables.Count > 0)
                {
                    dtBelegePosition = dsBelegePosition.Tables[0];
                }
            }
            return dtBelegePosition;
        }  
        #endregion private
    }
}
