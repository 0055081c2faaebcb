/*
 * Holds one pallet reference for a document position and writes it, together with its colli
 * references, into abaMdeBelegePositionenReferenzPal. The object is built with the DB manager,
 * then filled by InitBelegPositionReferenzPal from its parent BelegPositionReferenz, and only then
 * can Save write anything. Colli references are added through NewPalettePosRefColli and can be
 * moved to another reference position with ErsetzenBelegpositionReferenzesPalColli. Save inserts
 * the pallet row and then saves each colli within the same transaction, after copying the pallet's
 * session and document keys onto it. The pallet ID can come from the shared
 * Session.MdeBelPosPalIDIndex counter.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Windows.Forms;
using System.Text;


namespace belnetor.MDE.Device.App
{
    public class BelegPositionReferenzPal
    {
        internal short Mandant;

        internal string MachineID;

        internal int SessionID;
        internal long MdeBelID;
        internal int MdeBelPosID;
        internal int MdeBelPosPalID;
        internal int ReferenzBelPosID;

        internal int ReferenzBelPosStID;

        internal long Versandeinheit;
        internal short BelegJahr;
        internal int StID;
        internal int ReferenzStID;

        internal decimal Menge;
        internal decimal MengeBasis;

        internal long GescanntMitVersandeinheit;
        internal short GescanntMitBelegjahr;

        /// <summary>
        /// Weights, dimensions and layer count are not set by InitBelegPositionReferenzPal, so they
        /// stay 0 unless assigned directly; Save writes them as they are.
        /// </summary>
        internal decimal Bruttogewicht;
        internal decimal Nettogewicht;
        internal decimal Taragewicht;

        internal decimal Laenge;
        internal decimal Breite;
        internal decimal Hoehe;
        internal int AnzahlLagen;
        internal int VeLagerPlatzID;
        internal string VeLagerPlatzIDKurzbezeichnung;

        /// <summary>
        /// When false, Save writes nothing: neither the pallet row nor its collis.
        /// </summary>
        internal bool SaveZulassig;

        internal BelegPositionReferenz ParentPositionRef;
        /// <summary>
        /// Sub-pallets added by AddSubPositionReferenzPal; Save does not write them.
        /// </summary>
        internal ArrayList BelPosPalSubListe;
        internal List<BelegPositionReferenzPalColli> PalettenReferenzCollisList;

        /// <summary>
        /// Set only by InitBelegPositionReferenzPal; until then Save returns without effect.
        /// </summary>
        private bool IsInitialize = false;

        private DBManager DBManager;

        /// <summary>
        /// Both lists are created here, so Add calls and Save's loop never meet a null list.
        /// </summary>
        public BelegPositionReferenzPal(DBManager dbManager, short mandant, string machineID)
        {
            this.DBManager = dbManager;
            this.Mandant = mandant;
            this.MachineID = machineID;
            this.BelPosPalSubListe = new ArrayList();
            this.PalettenReferenzCollisList = new List<BelegPositionReferenzPalColli>();
        }

        /// <summary>
        /// Session, document and position keys come from the parent reference belPosRef, which is
        /// also kept as ParentPositionRef; Save and getFehlerMeldung need
        /// ParentPositionRef.ParentPosition.
        /// </summary>
        internal void InitBelegPositionReferenzPal(BelegPositionReferenz belPosRef, int mdeBelPosPalID, int referenzBelPosID, long versandeinheit, short belegJahr, int StID, int referenzStID, decimal menge,
            decimal mengeBasis, long gescanntMitVersandeinheit, short gescanntMitBelegjahr, int referenzBelPosStID,
            bool saveZulassig)
        {
            this.SessionID = belPosRef.SessionID;
            this.MdeBelID = belPosRef.MdeBelID;
            this.MdeBelPosID = belPosRef.MdeBelPosID;
            this.ReferenzBelPosStID = belPosRef.ReferenzBelPosStID;
            this.MdeBelPosPalID = mdeBelPosPalID;
            this.ReferenzBelPosID = referenzBelPosID;
            this.Versandeinheit = versandeinheit;
            this.BelegJahr = belegJahr;
            this.StID = StID;
            this.ReferenzStID = referenzStID;
            this.Menge = menge;
            this.MengeBasis = mengeBasis;
            this.GescanntMitVersandeinheit = gescanntMitVersandeinheit;
            this.GescanntMitBelegjahr = gescanntMitBelegjahr;
            this.ReferenzBelPosStID = referenzBelPosStID;
            this.ParentPositionRef = belPosRef;
            this.SaveZulassig = saveZulassig;
            IsInitialize = true;
        }

        /// <summary>
        /// Fügt eine SubPosition zu dieser Pal. anhand des Paletteschlüssels, werden aus einer Pal. mehrere SubPal. 
        /// </summary>
        internal void AddSubPositionReferenzPal(BelegPositionReferenzPal BelPosPalSub)
        {
            this.BelPosPalSubListe.Add(BelPosPalSub);
        }

        /// <summary>
        /// Neuer Referenzcolli zur Referenzposition hinzunehmen
        /// </summary>
        internal void NewPalettePosRefColli(int MdeBelPosPalID, int MdeBelPosPalColliID, decimal Menge, string GRAI)
        {
            BelegPositionReferenzPalColli ReferenzCol = new BelegPositionReferenzPalColli(this.DBManager, this.Mandant, this.MachineID);
            // The colli gets this pallet as parent and this pallet's ReferenzBelPosID, not a
            // caller-supplied one.
            ReferenzCol.InitBelegPositionPalColli(this, MdeBelPosPalColliID, this.ReferenzBelPosID, Menge, GRAI, true);

            this.PalettenReferenzCollisList.Add(ReferenzCol);
        }

        /// <summary>
        /// Hier werden alle Collis, von einer ReferenzBelPosID zu einer anderen umgestellt. 
        /// </summary>
        internal void ErsetzenBelegpositionReferenzesPalColli(int ReferenzBelPosID, int ReferenzBelPosID2)
        {
            BelegPositionReferenzPalColli BelPosRefCollieneu;
            // Only collis pointing at ReferenzBelPosID2 are repointed to ReferenzBelPosID. For
            // example, with (10, 20) a colli with 20 becomes 10, and one with 30 is untouched.
            for (int i = 0; i < this.PalettenReferenzCollisList.Count; i++)
            {
                BelPosRefCollieneu = this.PalettenReferenzCollisList[i];
                if (BelPosRefCollieneu.ReferenzBelPosID == ReferenzBelPosID2)
                {
                    BelPosRefCollieneu.ReferenzBelPosID = ReferenzBelPosID;
                }
            }

        }

        /// <summary>
        /// Speichert die Referenzen von einer Paek.- Pos., anhand derer die Wawi-Pos. eingeschrenkt worden ist.
        /// Gibts aber auch Referenzen von einer geauftragten Palllettenpos zu einer ungeauftragten Palettenpos 
        /// Das Selbe gilt auch für Wareneingange
        /// </summary>
        internal void Save(SqlCeTransaction t)
        {
            int i;
            int recsAffected = 0;

            if (!IsInitialize)
            {
                return;
            }
            if (!SaveZulassig)
            {
                return;
            }
            // An unset pallet ID takes the next value of the shared session counter, which is
            // advanced at the same time. For example, an index of 41 gives the pallet ID 42 and
            // leaves the index at 42.
            if (this.MdeBelPosPalID == 0)
            {
                this.MdeBelPosPalID = Session.MdeBelPosPalIDIndex = Session.MdeBelPosPalIDIndex + 1;
            }
            // MachineID is refreshed from the current configuration, replacing the constructor
            // value before the insert.
            this.MachineID = this.DBManager.Konfiguration.MachineID;
            StringBuilder sSQl = new StringBuilder("INSERT INTO abaMdeBelegePositionenReferenzPal ");
            sSQl.Append(" (Mandant, MachineID, SessionID, MdeBelID,");
            sSQl.Append(" MdeBelPosID,MdeBelPosPalID,ReferenzBelPosID,Versandeinheit,Belegjahr,StID,ReferenzStID,");
            sSQl.Append(" Menge,MengeBasis,GescanntMitVersandeinheit,GescanntMitBelegjahr,ReferenzBelPosStID,");
            sSQl.Append(" Bruttogewicht,Nettogewicht,Taragewicht,Laenge,Breite,Hoehe,AnzahlLagen,");
            sSQl.Append(" RowGuid");
            sSQl.Append(" ) VALUES (");
            sSQl.Append(Mandant.ToString());
            sSQl.Append("," + Tools.Str2Sql(MachineID));
            sSQl.Append("," + SessionID.ToString());
            sSQl.Append("," + MdeBelID.ToString());
            sSQl.Append("," + MdeBelPosID.ToString());
            sSQl.Append("," + MdeBelPosPalID.ToString());
            sSQl.Append("," + ReferenzBelPosID.ToString());
            sSQl.Append("," + Versandeinheit.ToString());
            sSQl.Append("," + BelegJahr.ToString());
            sSQl.Append("," + StID.ToString());
            sSQl.Append("," + ReferenzStID.ToString());
            sSQl.Append("," + Tools.Decimal2SqlString(Menge.ToString()));
            sSQl.Append("," + Tools.Decimal2SqlString(MengeBasis.ToString()));
            // The scanned-with values come from the parent position's ParentPosition, not from
            // this object's own fields; a 0 there is written as NULL.
            sSQl.Append("," + (this.ParentPositionRef.ParentPosition.GescanntMitVersandeinheit == 0 ? "NULL" : this.ParentPositionRef.ParentPosition.GescanntMitVersandeinheit.ToString()));
            sSQl.Append("," + (this.ParentPositionRef.ParentPosition.GescanntMitBelegjahr == 0 ? "NULL" : this.ParentPositionRef.ParentPosition.GescanntMitBelegjahr.ToString()));
            sSQl.Append("," + this.ReferenzBelPosStID.ToString());
            sSQl.Append("," + Tools.Decimal2SqlString(this.Bruttogewicht.ToString()));
            sSQl.Append("," + Tools.Decimal2SqlString(this.Nettogewicht.ToString()));
            sSQl.Append("," + Tools.Decimal2SqlString(this.Taragewicht.ToString()));
            sSQl.Append("," + Tools.Decimal2SqlString(this.Laenge.ToString()));
            sSQl.Append("," + Tools.Decimal2SqlString(this.Breite.ToString()));
            sSQl.Append("," + Tools.Decimal2SqlString(this.Hoehe.ToString()));
            sSQl.Append("," + this.AnzahlLagen.ToString());
            sSQl.Append(",NEWID()");
            sSQl.Append(")");


            // When the transaction's TrackingContext equals the error number, the statement is
            // only logged and not executed, but the collis below are still processed.
            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
            {
                recsAffected = this.DBManager.ExecuteNonQuery(sSQl.ToString(), t);
                // A result of -1 is treated as failure: the message is logged and added to
                // Beleg.BelegErrors, and Save carries on with the collis.
                if (recsAffected == -1)
                {
                    Log.AddLine("--BelegPositionReferenzPal.Save - Error");
                    String fehlermedlung = this.getFehlerMeldung();
                    Log.AddLine(fehlermedlung);
                    Beleg.BelegErrors.Add(fehlermedlung);
                }
            }
            else
            {
                Log.AddLine(sSQl.ToString());
            }

            sSQl = null;

            // Jetzt die PalColli-Referenzpos. gespeichert..
            if (this.PalettenReferenzCollisList != null && this.PalettenReferenzCollisList.Count > 0)
            {
                // Holds the ID of the colli saved last. The first colli keeps its own ID (possibly
                // assigned inside its Save), and each later colli gets the previous ID plus one.
                // For example, if the first ends with 5, the next ones become 6 and 7.
                int NeuereMdeBelPosPalColliID = 0;
                BelegPositionReferenzPalColli belPosPalCol;
                for (i = 0; i < this.PalettenReferenzCollisList.Count; i++)
                {
                    belPosPalCol = this.PalettenReferenzCollisList[i];
                    // Each colli takes the pallet's current keys, including a pallet ID just drawn
                    // from the session counter.
                    belPosPalCol.SessionID = this.SessionID;
                    belPosPalCol.MdeBelID = this.MdeBelID;
                    belPosPalCol.MdeBelPosID = this.MdeBelPosID;
                    belPosPalCol.MdeBelPosPalID = this.MdeBelPosPalID;
                    if (NeuereMdeBelPosPalColliID != 0)
                    {
                        NeuereMdeBelPosPalColliID += 1;
                        belPosPalCol.MdeBelPosPalColliID = NeuereMdeBelPosPalColliID;
                    }

                    belPosPalCol.Save(t);
                    NeuereMdeBelPosPalColliID = belPosPalCol.MdeBelPosPalColliID;
                }


            }

        }



        /// <summary>
        /// MeldungT: Der Pal-Ref-{0}-Position konnte nicht in der Datenbank gespeichert werden.
        /// </summary>
        private string getFehlerMeldung()
        {
            // Message 5077 gets the parent position's 1-based number (Index 0 becomes "1"), then
            // 5078 is appended. The second Replace then only affects a {0} left over from 5078,
            // since the first one is already filled.
            string fehlermeldung = Messages.MeldungString(5077);
            fehlermeldung = fehlermeldung.Replace("{0}", (this.ParentPositionRef.ParentPosition.Index + 1).ToString());
            fehlermeldung += Messages.MeldungString(5078);
            fehlermeldung = fehlermeldung.Replace("{0}", "Paletteposition");
            return fehlermeldung;
        }
    }
}
