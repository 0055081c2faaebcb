/*
 * Builds and runs one INSERT for each package row of a pallet reference. The constructor fixes the
 * client, the machine and the database. InitBelegPositionPalColli copies the session, document,
 * position and pallet keys from the parent pallet. Save then writes the row inside a transaction
 * the caller owns. A failed write goes into the shared Beleg.BelegErrors list and is not thrown
 * from here.
 */
using System;
using System.Data.SqlServerCe;
using System.Text;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// A package (Colli, identified by its GRAI) on a pallet reference of a document position;
    /// saved into abaMdeBelegePositionenReferenzPalCollis.
    /// </summary>
    public class BelegPositionReferenzPalColli
    {
        internal short Mandant;
        internal string MachineID;
        internal int SessionID;
        internal long MdeBelID;
        internal int MdeBelPosID;
        internal int MdeBelPosPalID;
        /// <summary>
        /// Zero means the package has no number yet, and Save then takes the next id from
        /// Session.MdeBelPosPalColliIDIndex.
        /// </summary>
        internal int MdeBelPosPalColliID;
        internal int ReferenzBelPosID;
        internal decimal Menge;
        internal string GRAI;
        internal bool SaveZulassig;
        internal BelegPositionReferenzPal ParentPal;

        private DBManager DBManager;

        /// <summary>
        /// Only the client, the machine and the database are set here. All key fields stay zero
        /// until InitBelegPositionPalColli runs.
        /// </summary>
        public BelegPositionReferenzPalColli(DBManager dbManager, short mandant, string machineID)
        {
            this.DBManager = dbManager;
            this.Mandant = mandant;
            this.MachineID = machineID;
        }

        /// <summary>
        /// Must run before Save, because the first four keys come from pal. The row is then written
        /// under the parent pallet's session, document, position and pallet ids.
        /// </summary>
        internal void InitBelegPositionPalColli(BelegPositionReferenzPal pal, int mdeBelPosPalColliID, int referenzBelPosID, decimal menge, string grai, bool saveZulassig)
        {
            this.ParentPal = pal;
            this.SessionID = pal.SessionID;
            this.MdeBelID = pal.MdeBelID;
            this.MdeBelPosID = pal.MdeBelPosID;
            this.MdeBelPosPalID = pal.MdeBelPosPalID;
            this.MdeBelPosPalColliID = mdeBelPosPalColliID;
            this.ReferenzBelPosID = referenzBelPosID;
            this.Menge = menge;
            this.GRAI = grai;
            this.SaveZulassig = saveZulassig;
        }

        internal void Save(SqlCeTransaction t)
        {
            // The chained assignment raises the shared counter and stores the new value in both
            // places. A counter of 4 gives this package the id 5 and leaves the counter at 5. A
            // nonzero id is written unchanged.
            if (this.MdeBelPosPalColliID == 0)
            {
                this.MdeBelPosPalColliID = Session.MdeBelPosPalColliIDIndex = Session.MdeBelPosPalColliIDIndex + 1;
            }
            StringBuilder sSQl = new StringBuilder("INSERT INTO abaMdeBelegePositionenReferenzPalCollis ");
            sSQl.Append(" (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID, MdeBelPosPalColliID,");
            sSQl.Append(" ReferenzBelPosID, Menge, GRAI, RowGuid) VALUES (");
            sSQl.Append(Mandant.ToString());
            sSQl.Append("," + Tools.Str2Sql(MachineID));
            sSQl.Append("," + SessionID.ToString());
            sSQl.Append("," + MdeBelID.ToString());
            sSQl.Append("," + MdeBelPosID.ToString());
            sSQl.Append("," + MdeBelPosPalID.ToString());
            sSQl.Append("," + MdeBelPosPalColliID.ToString());
            sSQl.Append("," + ReferenzBelPosID.ToString());
            sSQl.Append("," + Tools.Decimal2SqlString(Menge.ToString()));
            sSQl.Append("," + Tools.Str2Sql(GRAI));
            sSQl.Append(",NEWID())");

            // When the transaction's TrackingContext equals the error number from DBManager, the
            // INSERT is not run and its text is only written to the log.
            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
            {
                // A result of -1 counts as a failure. It is logged and the GRAI is added to
                // Beleg.BelegErrors, and the method still returns normally.
                if (this.DBManager.ExecuteNonQuery(sSQl.ToString(), t) == -1)
                {
                    Log.AddLine("--BelegPositionReferenzPalColli.Save - Error");
                    Beleg.BelegErrors.Add("BelegPositionReferenzPalColli.Save " + GRAI);
                }
            }
            else
            {
                Log.AddLine(sSQl.ToString());
            }
        }
    }
}
