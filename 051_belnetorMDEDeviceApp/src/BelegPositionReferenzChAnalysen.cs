/*
 * Represents one analysis value measured for a batch reference of a device document position. It
 * writes that value as a row of abaMdeBelegePositionenReferenzChAnalysen inside an SQL Server
 * Compact transaction. initBelegPositionReferenzChAnalysen takes the key values from the parent
 * BelegPositionReferenzCh together with the target and measured values, and Save then inserts the
 * row. Save does nothing without a prior init. A failed insert reported as -1 is logged and
 * collected in Beleg.BelegErrors.
 */
using System;
using System.Data.SqlServerCe;
using System.Text;

namespace belnetor.MDE.Device.App
{
    class BelegPositionReferenzChAnalysen
    {
        #region Variablen

        public short Mandant = 0;

        public int SessionID = 0;

        public Int64 MdeBelID = 0;

        public int MdeBelPosID = 0;

        public int MdeBelPosChID = 0;            // ID veix_BelegPositionReferenzCh im Device

        public int ReferenzBelPosID = 0;         // Selektionsaufruf f. Referenzbelege wg. Forward-/Rückwärtsbeziehung

        public int ReferenzBelPosStID = 0;       // Selektionsaufruf f. Referenzbelege wg. Forward-/Rückwärtsbeziehung         

        public int AnalyseID = 0;

        public int MerkmalID = 0;

        public string MachineID = String.Empty;  // auf Interface eintragen
        public string Bezeichnung = String.Empty;

        /// <summary>
        /// The target value and the two tolerance limits are object so that null can mark a missing
        /// value, which Save writes as SQL NULL; the measured value is a plain decimal and is
        /// always written.
        /// </summary>
        public object SollwertNum = 0;

        public object ToleranzAbsolutMinNum = 0;

        public object ToleranzAbsolutMaxNum = 0;

        public decimal IstwertNum = 0;

        public Int16 Nks = 0;

        public string Bemerkungen = String.Empty;

        public string Bearbeiter = String.Empty;

        public DateTime Datum = DateTime.MinValue;


        public bool IsInitialize = false;
        /// <summary>
        /// Set this to false to make Save skip the row without touching IsInitialize.
        /// </summary>
        public bool SaveZulassig = true;
        
        public BelegPositionReferenzCh ParentPositionCH;


        //-- Interne Variablen
        private DBManager _dbManager;
        /// <summary>
        /// The en-US culture handed to Tools.DateTime2SQl together with the G format when Datum is
        /// written.
        /// </summary>
        private IFormatProvider _dateFormat = new System.Globalization.CultureInfo("en-US", true);
        #endregion

        #region Methoden
        public BelegPositionReferenzChAnalysen(DBManager dbManager)
        {
            _dbManager = dbManager;
        }

        /// <summary>
        /// positionCH must not be null. Its key fields are copied so the row is saved under the
        /// same Mandant, session, document and position as its parent, and it is kept for
        /// getFehlerMeldung. MdeBelPosChID is not set here and keeps its current value.
        /// </summary>
        public void initBelegPositionReferenzChAnalysen(BelegPositionReferenzCh positionCH,
                                                        int analyseID,
                                                        int merkmalID,
                                                        string bezeichnung,
                                                        object sollwert,
                                                        object toleranzAbsolutMin,
                                                        object toleranzAbsolutMax,
                                                        Int16 nks,
                                                        decimal istwert,
                                                        string bemerkungen,
                                                        string bearbeiter,
                                                        DateTime datum)
        {
            this.ParentPositionCH = positionCH;

            // Parent-Werte 
            this.Mandant = positionCH.Mandant;
            this.MachineID = positionCH.MachineID;
            this.SessionID = positionCH.SessionID;
            this.MdeBelID = positionCH.MdeBelID;
            this.MdeBelPosID = positionCH.MdeBelPosID;
            this.ReferenzBelPosID = positionCH.ReferenzBelPosID;
            this.ReferenzBelPosStID = positionCH.ReferenzBelPosStID;

            // Analyse KFZ-Werte 
            this.AnalyseID = analyseID;
            this.Bezeichnung = bezeichnung;
            this.MerkmalID = merkmalID;
            this.SollwertNum = sollwert;
            this.ToleranzAbsolutMinNum = toleranzAbsolutMin;
            this.ToleranzAbsolutMaxNum = toleranzAbsolutMax;
            this.Nks = nks;
            this.IstwertNum = istwert;
            this.Bemerkungen = bemerkungen;
            this.Bearbeiter = bearbeiter;
            this.Datum = datum;


            this.IsInitialize = true;
        }

        /// <summary>
        /// Inserts the row within transaction t, and returns without action when the object was not
        /// initialised or SaveZulassig is false. A zero AnalyseID takes the pre-incremented
        /// Session.AnalyseIDIndex: an index of 7 becomes 8 and this row gets 8. The new ID stays in
        /// the field, so a repeated Save reuses it.
        /// </summary>
        public void Save(SqlCeTransaction t)
        {
            Int32 result = 0;

            if (!this.IsInitialize)
                return;

            if (!this.SaveZulassig)
                return;

            
            // Wenn AnalyseID = 0 Es handelt sich hier um einen neuen Charge-Merkmal bzw. um eine
            // neue Analyse -> AnalyseID wird fortlaufend erzeugt
            if (this.AnalyseID == 0)
                this.AnalyseID = ++Session.AnalyseIDIndex;


            // The MachineID copied from the parent is overwritten with this device's configured
            // one before the insert.
            this.MachineID = _dbManager.Konfiguration.MachineID;

            StringBuilder sb = new StringBuilder("INSERT INTO abaMdeBelegePositionenReferenzChAnalysen ");
            sb.Append("(Mandant,MachineID,SessionID,MdeBelID,MdeBelPosID,MdeBelPosChID,ReferenzBelPosID");
            sb.Append(",AnalyseID,MerkmalID,SollwertNum,ToleranzAbsolutMinNum,ToleranzAbsolutMaxNum,IstwertNum,Bemerkungen,Bearbeiter");
            sb.Append(",Datum,ReferenzBelPosStID,RowGuid");
            sb.Append(") VALUES (");
            sb.Append(this.Mandant.ToString());
            sb.Append("," + Tools.Str2Sql(MachineID));
            sb.Append("," + this.SessionID.ToString());
            sb.Append("," + this.MdeBelID.ToString());
            sb.Append("," + this.MdeBelPosID.ToString());
            sb.Append("," + this.MdeBelPosChID.ToString());
            sb.Append("," + this.ReferenzBelPosID.ToString());
            sb.Append("," + this.AnalyseID.ToString());
            sb.Append("," + this.MerkmalID.ToString());
            // A null value becomes the literal NULL; any other value is turned into text and
            // formatted by Tools.Decimal2SqlString.
            sb.Append("," + ((this.SollwertNum != null) ? Tools.Decimal2SqlString(this.SollwertNum.ToString()) : "NULL"));
            sb.Append("," + ((this.ToleranzAbsolutMinNum != null) ? Tools.Decimal2SqlString(this.ToleranzAbsolutMinNum.ToString()) : "NULL"));
            sb.Append("," + ((this.ToleranzAbsolutMaxNum != null) ? Tools.Decimal2SqlString(this.ToleranzAbsolutMaxNum.ToString()) : "NULL"));
            sb.Append("," + Tools.Decimal2SqlString(this.IstwertNum.ToString()));
            // Empty remarks or editor names are stored as NULL instead of an empty string.
            sb.Append("," + ((this.Bemerkungen != "") ? Tools.Str2Sql(this.Bemerkungen) : "NULL"));
            sb.Append("," + ((this.Bearbeiter != "") ? Tools.Str2Sql(this.Bearbeiter) : "NULL"));
            sb.Append("," + Tools.DateTime2SQl(this.Datum, "G", _dateFormat, true));
            sb.Append("," + this.ReferenzBelPosStID.ToString());
            // The database generates RowGuid through NEWID().
            sb.Append(",NEWID()");
            sb.Append(")");

            // Bei vorhandenem Transaction-DB-Error, Query nicht durchfueren sondern nur
            // SQL-Code in Log-Datei ausgeben.
            if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
            {
                result = _dbManager.ExecuteNonQuery(sb.ToString(), t);

                // A result of -1 counts as failure: the built message is written to the log and
                // added to Beleg.BelegErrors.
                if (result == -1)
                {
                    Log.AddLine("--BelegPositionReferenzChAnalysen.Save - Error");
                    string meldung = getFehlerMeldung();
                    Log.AddLine(meldung);
                    Beleg.BelegErrors.Add(meldung);
                }
            }
            else
                Log.AddLine(sb.ToString());

            sb = null;
        }

        /// <summary>
        /// Builds the error text from message 5077, with every {0} replaced by the one-based
        /// position number (Index 2 gives 3), followed by message 5078, whose {0} is filled with
        /// Chargeanalyse position. The second Replace runs on the combined text, so it reaches only
        /// placeholders left after the first. ParentPositionCH, its ParentPositionRef and that
        /// one's ParentPosition must all be set.
        /// </summary>
        private string getFehlerMeldung()
        {
            string meldung = Messages.MeldungString(5077);
            meldung = meldung.Replace("{0}", (this.ParentPositionCH.ParentPositionRef.ParentPosition.Index + 1).ToString());
            meldung += Messages.MeldungString(5078);
            meldung = meldung.Replace("{0}", "Chargeanalyse position");

            return meldung;
        }

        #endregion

    }
}
