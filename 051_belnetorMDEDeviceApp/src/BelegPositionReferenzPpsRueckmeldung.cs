/*
 * Builds and runs one INSERT into abaMdeRueckMeldungen for a production feedback that belongs to a
 * position reference. InitBelegPositionReferenzPpsRueckmeldung copies the session, document,
 * position and reference-position keys from the parent reference and stores the feedback values.
 * Save turns those values into SQL text inside the caller's transaction. The client is read from
 * the parent reference and the machine from the DBManager configuration, so Init must run before
 * Save. A failed write goes into Beleg.BelegErrors and is not thrown from here.
 */
using System;
using System.Data.SqlServerCe;
using System.Globalization;
using System.Text;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// A production feedback (time or quantity, Typ = PPS_RUECK_TYPEN) booked with a document
    /// position reference; saved into abaMdeRueckMeldungen with the position's keys.
    /// </summary>
    public class BelegPositionReferenzPpsRueckmeldung
    {
        internal int SessionID;
        internal long MdeBelID;
        internal int MdeBelPosID;
        internal int ReferenzBelPosID;

        /// <summary>
        /// Written exactly as given. Unlike the package id, Save assigns no number when this is
        /// zero.
        /// </summary>
        internal int RueckmeldungID;
        internal int ReferenzBelID;
        /// <summary>
        /// Holds a PPS_RUECK_TYPEN value as a short. The enum's values 0 to 7 fit in a short, but a
        /// cast is needed in both directions.
        /// </summary>
        internal short Typ;
        internal bool IstRuesten;
        internal string Mitarbeiternummer;
        internal DateTime DatumZeitStart;
        internal DateTime DatumZeitEnde;
        internal decimal Menge;
        internal decimal MengeGut;
        internal bool IstEnde;
        internal DateTime PauseBeginn;
        internal DateTime PauseEnde;
        internal string Stillstandnummer;
        internal bool SaveZulassig;
        internal BelegPositionReferenz ParentPositionRef;

        private DBManager DBManager;

        /// <summary>
        /// No keys are set here. Save reads ParentPositionRef, so calling Save before
        /// InitBelegPositionReferenzPpsRueckmeldung throws a NullReferenceException.
        /// </summary>
        public BelegPositionReferenzPpsRueckmeldung(DBManager dbManager)
        {
            this.DBManager = dbManager;
        }

        /// <summary>
        /// Only the four key fields come from belPosRef. ReferenzBelID is passed in separately and
        /// is not taken from the reference.
        /// </summary>
        internal void InitBelegPositionReferenzPpsRueckmeldung(BelegPositionReferenz belPosRef, int rueckmeldungID, int referenzBelID, short typ, bool istRuesten,
            string mitarbeiternummer, DateTime datumZeitStart, DateTime datumZeitEnde, decimal menge, decimal mengeGut, bool istEnde,
            DateTime pauseBeginn, DateTime pauseEnde, string stillstandnummer, bool saveZulassig)
        {
            this.ParentPositionRef = belPosRef;
            this.SessionID = belPosRef.SessionID;
            this.MdeBelID = belPosRef.MdeBelID;
            this.MdeBelPosID = belPosRef.MdeBelPosID;
            this.ReferenzBelPosID = belPosRef.ReferenzBelPosID;
            this.RueckmeldungID = rueckmeldungID;
            this.ReferenzBelID = referenzBelID;
            this.Typ = typ;
            this.IstRuesten = istRuesten;
            this.Mitarbeiternummer = mitarbeiternummer;
            this.DatumZeitStart = datumZeitStart;
            this.DatumZeitEnde = datumZeitEnde;
            this.Menge = menge;
            this.MengeGut = mengeGut;
            this.IstEnde = istEnde;
            this.PauseBeginn = pauseBeginn;
            this.PauseEnde = pauseEnde;
            this.Stillstandnummer = stillstandnummer;
            this.SaveZulassig = saveZulassig;
        }

        internal void Save(SqlCeTransaction t)
        {
            // All four date values are formatted with the device's current culture and the "G"
            // pattern. The SQL text therefore depends on the device's regional settings.
            IFormatProvider f = CultureInfo.CurrentCulture;
            StringBuilder sSQl = new StringBuilder("INSERT INTO abaMdeRueckMeldungen ");
            sSQl.Append("(Mandant,MachineID,SessionID,MdeBelID,MdeBelPosID,MdeRueckMeldungID,ReferenzBelID,ReferenzBelPosID,Typ,");
            sSQl.Append("Mitarbeiternummer,IstRuesten,DatumZeitStart,DatumZeitEnde,PauseStart,PauseEnde,Menge,MengeGut,IstEnde,Stillstandnummer");
            sSQl.Append(") VALUES (");
            // The client is read through ParentPositionRef and the machine id through
            // DBManager.Konfiguration. This class keeps neither value as a field of its own.
            sSQl.Append(ParentPositionRef.Mandant.ToString());
            sSQl.Append("," + Tools.Str2Sql(DBManager.Konfiguration.MachineID));
            sSQl.Append("," + SessionID + "," + MdeBelID + "," + MdeBelPosID + "," + RueckmeldungID + "," + ReferenzBelID + "," + ReferenzBelPosID + "," + Typ);
            sSQl.Append("," + Tools.Str2Sql(Mitarbeiternummer, true));
            sSQl.Append("," + Tools.BoolToKHKbool(IstRuesten));
            sSQl.Append("," + Tools.DateTime2SQl(DatumZeitStart, "G", f, true));
            sSQl.Append("," + Tools.DateTime2SQl(DatumZeitEnde, "G", f, true));
            // PauseBeginn goes into the column named PauseStart. The values follow the column list
            // above one for one, so any change to one list must be made in the other too.
            sSQl.Append("," + Tools.DateTime2SQl(PauseBeginn, "G", f, true));
            sSQl.Append("," + Tools.DateTime2SQl(PauseEnde, "G", f, true));
            sSQl.Append("," + Tools.Decimal2SqlString(Menge.ToString()));
            sSQl.Append("," + Tools.Decimal2SqlString(MengeGut.ToString()));
            sSQl.Append("," + Tools.BoolToKHKbool(IstEnde));
            sSQl.Append("," + Tools.Str2Sql(Stillstandnummer, true) + ")");

            // If the transaction's TrackingContext equals the error number from DBManager, nothing
            // is executed and the statement text is only written to the log.
            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
            {
                // A result of -1 is logged and the RueckmeldungID is added to Beleg.BelegErrors.
                // The method still returns normally.
                if (this.DBManager.ExecuteNonQuery(sSQl.ToString(), t) == -1)
                {
                    Log.AddLine("--BelegPositionReferenzPpsRueckmeldung.Save - Error");
                    Beleg.BelegErrors.Add("BelegPositionReferenzPpsRueckmeldung.Save " + RueckmeldungID);
                }
            }
            else
            {
                Log.AddLine(sSQl.ToString());
            }
        }
    }
}
