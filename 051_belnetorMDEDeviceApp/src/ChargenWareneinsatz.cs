/*
 * Records one batch usage entry that links an article and batch to a goods-receipt article and
 * batch, together with the units it consists of. InitChargenWareneinsatz fills the header and
 * InitChargenWareneinsatzPal adds units, which copy the current MachineID, so the header should be
 * initialised first. Save inserts the header into abaChargenWareneinsatz under an ID from GetTan
 * and then saves every unit with that ID in the same transaction.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Globalization;
using System.Windows.Forms;
using System.Data.SqlServerCe;

namespace belnetor.MDE.Device.App
{
    public class ChargenWareneinsatz
    {
        public short Mandant;
        public string Artikelnummer;
        public string Charge;
        public string WEArtikelnummer;
        public string WECharge;
        public string Bemerkungen;
        public DateTime Datum;
        public string MachineID;
        public int WareneinsatzID;
        public string Arbeitsplatznummer;
        public int FABelID;
        public bool IsInitialize = false;
        public List<ChargenWareneinsatzPal> ChargenWareneinsatzPalList = new List<ChargenWareneinsatzPal>();
        /// <summary>
        /// en-US culture used to format Datum and StatusDatum for the SQL text, independent of the
        /// device culture.
        /// </summary>
        private IFormatProvider _dateFormat;
        private DBManager _dbManager;

        public ChargenWareneinsatz(DBManager dbManager, short mandant)
        {
            this._dateFormat = new CultureInfo("en-US", true);
            this._dbManager = dbManager;
            Mandant = mandant;
        }

        public void InitChargenWareneinsatz(Structurs.ChargenWareneinsatzStructur ChargenWareneinsatzStr)
        {
            Artikelnummer = ChargenWareneinsatzStr.Artikelnummer;
            Charge = ChargenWareneinsatzStr.Charge;
            WEArtikelnummer = ChargenWareneinsatzStr.WEArtikelnummer;
            WECharge = ChargenWareneinsatzStr.WECharge;
            Bemerkungen = ChargenWareneinsatzStr.Bemerkungen;
            Datum = ChargenWareneinsatzStr.Datum;
            MachineID = ChargenWareneinsatzStr.MachineID;
            FABelID = ChargenWareneinsatzStr.FABelID;
            Arbeitsplatznummer = ChargenWareneinsatzStr.Arbeitsplatznummer;
            IsInitialize = true;
        }

        /// <summary>
        /// initialisiert eine Einheit 
        /// </summary>
        public void InitChargenWareneinsatzPal(long versandeinheit, short belegjahr)
        {
            // The unit gets this entry's MachineID as it is now and 0 as the value passed before
            // the shipping unit, so it must be created after InitChargenWareneinsatz to carry the
            // right MachineID.
            ChargenWareneinsatzPal WareneinsatzPal = new ChargenWareneinsatzPal(this.Mandant, this._dbManager);
            WareneinsatzPal.InitChargenWareneinsatzPal(this.MachineID, 0, versandeinheit, belegjahr);
            this.ChargenWareneinsatzPalList.Add(WareneinsatzPal);
        }

        public void Save(SqlCeTransaction t)
        {
            int recsAffected = 0;
            bool useLocalTransaction = false;
            SqlCeConnection con = this._dbManager.LokaleVerbindung;

            // Without InitChargenWareneinsatz nothing is written and no transaction is opened.
            if (!this.IsInitialize)
            {
                return;
            }
            // With no caller transaction, a local one is opened on the local connection and
            // committed and disposed at the end; a caller's transaction is left open for the
            // caller.
            if (t == null)
            {
                useLocalTransaction = true;
                t = con.BeginTransaction();
            }
            // WareneinsatzID is replaced on every Save by the value GetTan returns, and the units
            // below receive the same value.
            this.WareneinsatzID = this._dbManager.GetTan("abaChargenWareneinsatz");
            StringBuilder sSQl = new StringBuilder("INSERT INTO abaChargenWareneinsatz ");
            sSQl.Append("(Mandant,Artikelnummer,Charge,WEArtikelnummer,WECharge,Bemerkungen,Datum,StatusDatum,MachineID,WareneinsatzID,FABelID,Arbeitsplatznummer");
            sSQl.Append(",RowGuid");
            sSQl.Append(") VALUES (");
            sSQl.Append(Mandant.ToString());
            sSQl.Append("," + Tools.Str2Sql(this.Artikelnummer));
            sSQl.Append("," + Tools.Str2Sql(this.Charge));
            sSQl.Append("," + Tools.Str2Sql(this.WEArtikelnummer));
            sSQl.Append("," + Tools.Str2Sql(this.WECharge));
            sSQl.Append("," + Tools.Str2Sql(this.Bemerkungen, true));
            // Datum is written with the "G" pattern, while StatusDatum gets today's date with the
            // short "d" pattern.
            sSQl.Append("," + Tools.DateTime2SQl(this.Datum, "G", this._dateFormat, false));
            sSQl.Append("," + Tools.DateTime2SQl(DateTime.Now, "d", this._dateFormat, false));
            sSQl.Append("," + Tools.Str2Sql(this.MachineID));
            sSQl.Append("," + this.WareneinsatzID.ToString());
            sSQl.Append("," + this.FABelID.ToString());
            sSQl.Append("," + Tools.Str2Sql(this.Arbeitsplatznummer));
            sSQl.Append(",NEWID()");
            sSQl.Append(")");

            // If the transaction carries the error number, the insert is only logged; the units
            // are still saved afterwards.
            if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
            {
                recsAffected = this._dbManager.ExecuteNonQuery(sSQl.ToString(), t);
                if (recsAffected == -1)
                {
                    Log.AddLine("--ChargenWareneinsatz.Save - Error");
                    Beleg.BelegErrors.Add("ChargenWareneinsatz.Save");
                }
            }
            else
            {
                Log.AddLine(sSQl.ToString());
            }
            // Units are saved even when the header insert failed or was only logged.
            for (int zi = 0; zi < ChargenWareneinsatzPalList.Count; zi++)
            {
                ChargenWareneinsatzPalList[zi].WareneinsatzID = this.WareneinsatzID;
                ChargenWareneinsatzPalList[zi].Save(t);
            }
            if (useLocalTransaction)
            {
                t.Commit();
                t.Dispose();
            }
        }
    }
}
