/*
 * Holds one serial-number goods-usage record and writes it as an INSERT into
 * abaSeriennummernWareneinsatz, along with any pallet child records attached to it. Calls must
 * come in order. InitSeriennummernWareneinsatz fills the fields from a structure and enables
 * saving. InitSeriennummernWareneinsatzPal queues children. Save takes a fresh WareneinsatzID,
 * inserts the parent row, then saves each child under that ID. Save uses the caller's transaction,
 * or opens and commits its own on the local connection when given null.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Globalization;

namespace belnetor.MDE.Device.App
{
    public class SeriennummernWareneinsatz
    {
        public short    Mandant;
        public string   MachineID;
        public string   Artikelnummer;
        public int      WareneinsatzID;
        public string   Seriennummer;
        public string   WEArtikelnummer;
        public string   WESeriennummer;
        public string   Bemerkungen;
        public DateTime Datum;
        public string   Arbeitsplatznummer;
        public int      FABelID;
        public string   WECharge;
        public decimal  WEChargeMenge;
        /// <summary>
        /// Only InitSeriennummernWareneinsatz sets this flag. While it is false, Save returns
        /// without writing anything.
        /// </summary>
        public bool     IsInitialize;


        public SeriennummernWareneinsatz(DBManager dbManager,short mandant)
        {
            // A fixed en-US culture keeps the date text in the SQL literals built by Save the same
            // whatever the device culture is.
            _dateFormat = new CultureInfo("en-US", true);
            _dbManager = dbManager;
            this.Mandant = mandant;
        }

        private IFormatProvider     _dateFormat;
        private DBManager           _dbManager;
        /// <summary>
        /// These children are not written on their own. Save stamps each one with the parent's
        /// WareneinsatzID and saves it after the parent row.
        /// </summary>
        public List<SeriennummernWareneinsatzPal> SeriennummernWareneinsatzPalList = new List<SeriennummernWareneinsatzPal>();
        
        public void InitSeriennummernWareneinsatz(Structurs.SeriennummernWareneinsatz seriennummernWareneinsatzStr)
        {
            MachineID           = seriennummernWareneinsatzStr.MachineID;
            Artikelnummer       = seriennummernWareneinsatzStr.Artikelnummer;           
            Seriennummer        = seriennummernWareneinsatzStr.Seriennummer;            
            WEArtikelnummer     = seriennummernWareneinsatzStr.WEArtikelnummer;         
            WESeriennummer      = seriennummernWareneinsatzStr.WESeriennummer;          
            Bemerkungen         = seriennummernWareneinsatzStr.Bemerkungen;             
            Datum               = seriennummernWareneinsatzStr.Datum;
            FABelID             = seriennummernWareneinsatzStr.FABelID;
            Arbeitsplatznummer  = seriennummernWareneinsatzStr.Arbeitsplatznummer;
            WECharge            = seriennummernWareneinsatzStr.WECharge;
            WEChargeMenge       = seriennummernWareneinsatzStr.WEChargeMenge;
            IsInitialize        = true;
        }

        /// <summary>
        /// Each call appends one child with WareneinsatzID 0 as a placeholder. The child receives
        /// MachineID as it is at the moment of the call, so InitSeriennummernWareneinsatz should
        /// run first.
        /// </summary>
        public void InitSeriennummernWareneinsatzPal(long versandeinheit,short belegjahr)
        {
            SeriennummernWareneinsatzPal seriennummernWareneinsatzPal = new SeriennummernWareneinsatzPal(this.Mandant,_dbManager);
            seriennummernWareneinsatzPal.InitSeriennummernWareneinsatzPal(
                MachineID
                ,0 //WareneinsatzID
                ,versandeinheit
                ,belegjahr);
            SeriennummernWareneinsatzPalList.Add(seriennummernWareneinsatzPal);
        }

        public void Save(SqlCeTransaction t)
        {
            int result = 0;
            bool insideTrans = false;
            SqlCeConnection objCon = this._dbManager.LokaleVerbindung;
            if (!IsInitialize)
            {
                return;
            }
            
            // If the caller passes a transaction, the caller owns it and commits it. If null is
            // passed, a transaction is opened here on LokaleVerbindung and committed and disposed
            // at the end of this method.
            if (t == null)
            {
                insideTrans = true;
                t = objCon.BeginTransaction();
            }

            // A new value is drawn on every Save call and overwrites the field. The child loop
            // below relies on this value.
            this.WareneinsatzID = this._dbManager.GetTan("abaSeriennummernWareneinsatz");
            
            System.Text.StringBuilder insertSQL = new System.Text.StringBuilder(@"INSERT INTO abaSeriennummernWareneinsatz ");
            insertSQL.Append("(Mandant,MachineID,WareneinsatzID,Artikelnummer,Seriennummer,WEArtikelnummer,WESeriennummer,Bemerkungen,Datum,StatusDatum,FABelID,Arbeitsplatznummer,WECharge,WEChargeMenge");
            insertSQL.Append(",RowGuid");
            insertSQL.Append(") VALUES (");
            insertSQL.Append(this.Mandant.ToString());
            insertSQL.Append("," + Tools.Str2Sql(MachineID));
            insertSQL.Append("," + this.WareneinsatzID.ToString());
            insertSQL.Append("," + Tools.Str2Sql(Artikelnummer));
            insertSQL.Append("," + Tools.Str2Sql(Seriennummer));
            insertSQL.Append("," + Tools.Str2Sql(WEArtikelnummer));
            insertSQL.Append("," + Tools.Str2Sql(WESeriennummer));
            insertSQL.Append("," + Tools.Str2Sql(Bemerkungen,true));
            // Datum is formatted with "G", which gives date and time. StatusDatum below uses the
            // current time with "d", which gives only the date.
            insertSQL.Append("," + Tools.DateTime2SQl(Datum, "G", this._dateFormat, false));
            insertSQL.Append("," + Tools.DateTime2SQl(System.DateTime.Now, "d", this._dateFormat, false));
            insertSQL.Append("," + FABelID.ToString());
            insertSQL.Append("," + Tools.Str2Sql(Arbeitsplatznummer,true));
            insertSQL.Append("," + Tools.Str2Sql(WECharge,true));
            insertSQL.Append("," + Tools.Decimal2SqlString(WEChargeMenge.ToString()));
            insertSQL.Append(",NEWID()");
            insertSQL.Append(")");

            // If the transaction's TrackingContext equals the error number, the INSERT is only
            // written to the log and not executed. The child loop and the commit still run
            // afterwards.
            if (t.TrackingContext != this._dbManager.GetTransactionErrorNummer())
            {
                result = this._dbManager.ExecuteNonQuery(insertSQL.ToString(), t);
                // A failure is recorded in the log and in Beleg.BelegErrors instead of being
                // thrown. The children are still saved, and a transaction opened here is still
                // committed.
                if (result == -1)
                {
                    Log.AddLine("--SeriennummernWareneinsatz.Save - Error");
                    Beleg.BelegErrors.Add("SeriennummernWareneinsatz.Save");
                }
            }
            else
            {
                Log.AddLine(insertSQL.ToString());
            }

            //SeriennummernWareneinsatzPal
            for (int i = 0;i < SeriennummernWareneinsatzPalList.Count;i++)
            {
                // Replaces the placeholder 0 from InitSeriennummernWareneinsatzPal with the ID
                // just drawn, so each child row references this parent.
                SeriennummernWareneinsatzPalList[i].WareneinsatzID = WareneinsatzID;
                SeriennummernWareneinsatzPalList[i].Save(t);
            }

            if (insideTrans)
            {
                t.Commit();
                t.Dispose();
            }
        }
    }
}
