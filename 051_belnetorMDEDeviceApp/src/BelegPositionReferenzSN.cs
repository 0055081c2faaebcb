/*
 * Holds one serial number line that belongs to a reference document position and writes it as a
 * row into abaMdeBelegePositionenReferenzSN. InitBelegPositionReferenzSN must run first: it copies
 * the session and document keys from the parent BelegPositionReferenz and marks the object ready,
 * and until then Save does nothing. Save takes a running serial position id from Session when none
 * was given and inserts the row inside the caller's transaction. It reports failures through Log
 * and Beleg.BelegErrors, then saves an attached SeriennummernWareneinsatz in the same transaction.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlServerCe;
using System.Globalization;



namespace belnetor.MDE.Device.App
{
    #region BelegPositionReferenzSN
    /// <summary>
    /// Klasse zum Speichern der Seriennummerposition zur BelegPositionReferenspositionen
    /// </summary>
    public class BelegPositionReferenzSN : IBelegPositionDetail
    {
        #region Members
        /*** Members ***/
        // MDE-Session
        internal Int16 Mandant;
        internal Int64 SessionID;
        internal Int64 MdeBelID;
        // Lfd. Nummer  innerhalb des MDE-Beleges, wird als Referenz im Kommunikationsbereich verwendet.
        internal Int32 MdeBelPosID;

        // daten Serirennummerposition
        internal Int32 MdeBelPosSnID;
        internal Int32 ReferenzBelPosID;
        internal Int32 ReferenzBelPosStID;
        internal string Seriennummer;
        internal DateTime Verfallsdatum;
        internal string Tag;

        internal string MachineID;
        internal SeriennummernWareneinsatz SeriennummerWareneinsatz;

        internal BelegPositionReferenz ParentPositionRef;
        internal DBManager DBManager;

        internal int AnzeigeIndex;

        /// <summary>
        /// Set only by InitBelegPositionReferenzSN, it stops Save from writing a row whose keys
        /// were never filled.
        /// </summary>
        private bool IsBelPosSNInitialize = false;

        /// <summary>
        /// Format user date input to US ENGLISH (mm/dd/yyyy)
        /// </summary>
        private IFormatProvider DateFormat = new System.Globalization.CultureInfo("en-US", true);

        #endregion

        #region Constructor

        public BelegPositionReferenzSN(DBManager dbManager)
        {
            this.DBManager = dbManager;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Initialisieren des Objekts
        /// </summary>
        /// <param name="belPosRef"></param>
        /// <param name="mdeBelPosSnID"></param>
        /// <param name="seriennummer"></param>
        /// <param name="tag"></param>
        internal void InitBelegPositionReferenzSN(BelegPositionReferenz belPosRef, int mdeBelPosSnID, string seriennummer, string tag, Int32 referenzBelPosStID, DateTime verfallsdatum)
        {
            this.Mandant = belPosRef.Mandant;
            this.SessionID = belPosRef.SessionID;
            this.MdeBelID = belPosRef.MdeBelID;
            this.MachineID = belPosRef.MachineID;
            this.MdeBelPosID = belPosRef.MdeBelPosID;
            this.ReferenzBelPosID = belPosRef.ReferenzBelPosID;
            this.ReferenzBelPosStID = referenzBelPosStID;
            this.MdeBelPosSnID = mdeBelPosSnID;

            this.Seriennummer = seriennummer;
            this.Verfallsdatum = verfallsdatum;
            this.Tag = tag;
            // Kept so that Save can check the document type flag and the error text can number the
            // parent position.
            ParentPositionRef = belPosRef;

            this.IsBelPosSNInitialize = true;
        }

        internal void Save(SqlCeTransaction t)
        {

            int result = 0;

            if (!IsBelPosSNInitialize)
            {
                return;
            }
            // Zero means no id was supplied at init, so the next value comes from the shared
            // Session counter, which is incremented first: a counter at 7 gives both the counter
            // and this row the value 8.
            if (MdeBelPosSnID == 0)
            {
                MdeBelPosSnID = Session.MdeBelPosSnIDIndex = Session.MdeBelPosSnIDIndex + 1;
            }
            // The machine id from the configuration replaces the one copied from the parent
            // position during init.
            MachineID = DBManager.Konfiguration.MachineID;
            System.Text.StringBuilder sql = new StringBuilder("INSERT INTO abaMdeBelegePositionenReferenzSN ");
            sql.Append("(Mandant,MachineID,SessionID,MdeBelID,MdeBelPosID,MdeBelPosSnID,ReferenzBelPosID,Seriennummer,Verfallsdatum");
            sql.Append(",Tag,ReferenzBelPosStID,RowGuid");
            sql.Append(") VALUES (");
            sql.Append(this.Mandant.ToString());
            sql.Append("," + Tools.Str2Sql(this.MachineID));
            sql.Append("," + this.SessionID.ToString());
            sql.Append("," + this.MdeBelID.ToString());
            sql.Append("," + this.MdeBelPosID.ToString());
            sql.Append("," + this.MdeBelPosSnID.ToString());
            sql.Append("," + this.ReferenzBelPosID.ToString());
            sql.Append("," + Tools.Str2Sql(Seriennummer));
            sql.Append("," + Tools.DateTime2SQl(Verfallsdatum, "d", DateFormat, true));
            // A null or empty Tag is written as SQL NULL rather than as a quoted string.
            sql.Append("," + (string.IsNullOrEmpty(Tag)? "NULL":Tools.Str2Sql(Tag)));
            sql.Append("," + this.ReferenzBelPosStID.ToString());
            // The database generates RowGuid for each inserted row.
            sql.Append(",NEWID()");
            sql.Append(")");


            // When the transaction's TrackingContext equals the error number from DBManager, the
            // statement is not executed and only its text is written to the log.
            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
            {
                result = DBManager.ExecuteNonQuery(sql.ToString(), t);

                // A result of -1 from ExecuteNonQuery counts as a failed insert, and the error
                // text goes both to the log and to the document's error list.
                if (result == -1)
                {
                    Log.AddLine("--BelegPositionReferenzSN.Save - Error");
                    string fehlertext = getFehlerMeldung();
                    Log.AddLine(fehlertext);
                    Beleg.BelegErrors.Add(fehlertext);
                }
            }
            else
            {
                Log.AddLine(sql.ToString());
            }
            
            sql = null;
            // The dependent record is saved in the same transaction whether or not the insert
            // above succeeded. It is skipped when it is missing, not initialized, or when the
            // document type is marked as not to be saved.
            if (SeriennummerWareneinsatz != null &&  SeriennummerWareneinsatz.IsInitialize && !ParentPositionRef.ParentPosition.ParentBeleg.Belegart.IstMDEBelegNichtSpeichern)
            {
                SeriennummerWareneinsatz.Save(t);
            }
        }

        private string getFehlerMeldung()
        {

            // Message 5077 gets the one-based number of the parent position (Index 0 becomes 1).
            // Message 5078 is then appended and any remaining {0} is filled with the word
            // Seriennummerposition, because the first Replace has already consumed any placeholder
            // in 5077.
            string text = Messages.MeldungString(5077);
            text = text.Replace("{0}", (this.ParentPositionRef.ParentPosition.Index + 1).ToString());
            text = text + Messages.MeldungString(5078);
            text = text.Replace("{0}", "Seriennummerposition");

            return text;

        }

        #endregion

        #region Properties

        public override string ListenEigenschaft
        {
            get
            {
                // Replaces the base class's empty string with the serial number.
                return this.Seriennummer;
            }
        }
        #endregion

    }
    #endregion
}
