/*
 * Holds one reference row of an MDE document position, which links the position to a position and
 * stage of a referenced document, together with the charges, serial numbers, pallets and PPS
 * feedback entries booked against that reference. An instance is constructed with its parent
 * position and then filled by InitBelegPosition, which also creates the four child lists. The New*
 * and Add* methods append child entries or merge into existing ones, and the Get* and Ist* methods
 * aggregate over them. Save writes the row and then each child inside one SqlCeTransaction, first
 * pushing this object's session, document, position and reference IDs into every child.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlServerCe;
using System.Globalization;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Most members read the four child lists without a null check, so InitBelegPosition must run
    /// before them, because that is where the lists are created.
    /// </summary>
    public class BelegPositionReferenz
    {        
        // Felder aus der Tabelle
        internal short Mandant;
        internal String MachineID;        
        internal Int32 SessionID;        
        internal Int64 MdeBelID;    //Beleg-ID   
        internal Int32 MdeBelPosID; //Position-ID
        internal Int32 ReferenzBelPosID; //Referenz-Position-ID
        internal Int32 ReferenzBelPosStID; //Referenz-PositionStufe-ID
        internal Decimal Menge; //Menge je ME  inkl. Umrechnungsfaktor und Vorzeichenkorrektur
        internal Decimal MengeBasis; //Menge je BasisME  inkl. Vorzeichenkorrektur
        internal Decimal MengeVerarbeitet; //Menge ohne Berücksichtigung des Vorzeichens
        internal Int32 VorPosID; //Positions-ID aus der Hergehende Referenz-Position
        internal String Kostenstelle; 
        internal String Kostentraeger;
        public Int32 ReferenzBelID; //Beleg Id aus der Hergehende Referenz-Position
        public String Referenznummer; //Beleg Nr aus der Hergehende Referenz-Position
        public String ReferenzTyp;
        /// <summary>
        /// Running number taken from the static LastCounterPosition in the constructor, so it is
        /// unique only within the running process.
        /// </summary>
        public Int32 Counter;
        /// <summary>
        /// Shared by all instances and incremented before use, so the first instance created gets
        /// 1, the second 2, and so on.
        /// </summary>
        static Int32 LastCounterPosition;
        /// <summary>
        /// Set only by InitBelegPosition; Save does nothing while it is false.
        /// </summary>
        public Boolean IsInitialize;
        /// <summary>
        /// Gates both saving and merging: Save skips the row and all of its children when it is
        /// false, and AddBelPosRefCh and AddPaletteRefPos never merge into child entries whose own
        /// flag is false.
        /// </summary>
        public Boolean SaveZulassig;
        public BelegPosition ParentPosition;
        public DBManager DBManager;
        internal List<BelegPositionReferenzCh> BelPosReferenzChListe;
        internal List<BelegPositionReferenzSN> BelPosReferenzSnListe;
        internal List<BelegPositionReferenzPal> BelPosReferenzPalettenList;
        internal List<BelegPositionReferenzPpsRueckmeldung> BelPosReferenzPpsRueckmeldungenList;
        /// <summary>
        /// Culture object for en-US with user overrides enabled (the true argument).
        /// </summary>
        private IFormatProvider DateFormat = new CultureInfo("en-US", true);

        public BelegPositionReferenz(DBManager dbManager, BelegPosition parentPosition, Mandant oMandant)
        {            
            DBManager = dbManager;
            Mandant = oMandant.MandantID;
            this.ParentPosition = parentPosition;
            // The pre-increment happens before assignment, so a fresh process starts numbering at
            // 1, not 0.
            this.Counter = ++BelegPositionReferenz.LastCounterPosition;
        }

        #region ************ Init

        /// <summary>
        /// Copies every key and quantity field from the structure. It then replaces the child lists
        /// with new empty ones, so calling it again discards any charges, serial numbers, pallets
        /// and feedback entries already added.
        /// </summary>
        public void InitBelegPosition(Structurs.BelegPositionRefStructur belPosRefStr)
        {
            SessionID = belPosRefStr.SessionID;
            MachineID = belPosRefStr.MachineID;
            MdeBelID = belPosRefStr.MdeBelID;
            MdeBelPosID = belPosRefStr.MdeBelPosID;
            ReferenzBelPosID = belPosRefStr.ReferenzBelPosID;
            ReferenzBelPosStID = belPosRefStr.ReferenzBelPosStID;
            Menge = belPosRefStr.Menge;
            MengeBasis = belPosRefStr.MengeBasis;
            MengeVerarbeitet = belPosRefStr.MengeVerarbeitet;
            VorPosID = belPosRefStr.VorPosID;
            Kostenstelle = belPosRefStr.Kostenstelle;
            Kostentraeger = belPosRefStr.Kostentraeger;
            ReferenzBelID = belPosRefStr.ReferenzBelID;
            Referenznummer = belPosRefStr.Referenznummer;
            ReferenzTyp = belPosRefStr.ReferenzTyp;
            SaveZulassig = belPosRefStr.SaveZulassig;  
            // These four lists start empty here and are never null after this point. The null
            // checks in AddBelPosRefCh and Save rely on that to tell whether initialization has
            // happened.
            BelPosReferenzChListe = new List<BelegPositionReferenzCh>();
            BelPosReferenzSnListe = new List<BelegPositionReferenzSN>();
            BelPosReferenzPalettenList = new List<BelegPositionReferenzPal>();
            BelPosReferenzPpsRueckmeldungenList = new List<BelegPositionReferenzPpsRueckmeldung>();

            IsInitialize = true;
        }

        internal void NewBelPosRefSN(Int32 MdeBelPosSnID, String sn, String tag, DateTime verfallsdatum, Int32 referenzBelPosStID)
        {
            BelegPositionReferenzSN mBelPosSNObj = new BelegPositionReferenzSN(this.DBManager);
            mBelPosSNObj.InitBelegPositionReferenzSN(this, MdeBelPosSnID, sn, tag, this.ReferenzBelPosStID, verfallsdatum);
            // The display index is the list count taken before Add, so entries are numbered from 0
            // in insertion order, and the third serial number gets 2.
            mBelPosSNObj.AnzeigeIndex = this.BelPosReferenzSnListe.Count;
            this.BelPosReferenzSnListe.Add(mBelPosSNObj);
        }

        /// <summary>
        /// Always appends a new charge entry without looking for an existing one; use
        /// AddBelPosRefCh to merge quantities instead.
        /// </summary>
        internal BelegPositionReferenzCh NewBelPosRefCh(Int32 ReferenzBelPosID, Int32 MdeBelPosChID, String charge, Decimal menge, DateTime verfallsdatum, Enumerations.FreigabeStatus freigabestatus, Int32 referenzBelPosStID, Boolean saveZulassig)
        {
            BelegPositionReferenzCh mBelPosChObj = new BelegPositionReferenzCh(this.DBManager);
            mBelPosChObj.InitBelegPositionReferenzCh(this, ReferenzBelPosID, MdeBelPosChID, charge, menge, verfallsdatum, freigabestatus, referenzBelPosStID, saveZulassig);
            mBelPosChObj.AnzeigeIndex = this.BelPosReferenzChListe.Count;
            this.BelPosReferenzChListe.Add(mBelPosChObj);
            return mBelPosChObj;
        }

        /// <summary>
        /// Same as the other overload, but it also stores an external charge number on the new
        /// entry after initialization.
        /// </summary>
        internal BelegPositionReferenzCh NewBelPosRefCh(Int32 ReferenzBelPosID, Int32 MdeBelPosChID, String charge, String chargeExtern, Decimal menge, DateTime verfallsdatum, Enumerations.FreigabeStatus freigabestatus, Int32 referenzBelPosStID, Boolean saveZulassig)
        {
            BelegPositionReferenzCh mBelPosChObj = new BelegPositionReferenzCh(this.DBManager);
            mBelPosChObj.InitBelegPositionReferenzCh(this, ReferenzBelPosID, MdeBelPosChID, charge, menge, verfallsdatum, freigabestatus, referenzBelPosStID, saveZulassig);
            mBelPosChObj.ChargeExtern = chargeExtern;

            mBelPosChObj.AnzeigeIndex = this.BelPosReferenzChListe.Count;
            this.BelPosReferenzChListe.Add(mBelPosChObj);
            return mBelPosChObj;
        }

        /// <summary>
        /// Returns silently before InitBelegPosition has run. Otherwise it adds basisMenge to the
        /// first savable entry whose referenced position, MDE charge ID and charge text all match;
        /// only when none matches does it create a new entry. For example, an existing matching
        /// entry with Menge 5 plus basisMenge 3 ends at 8, and no second entry is created.
        /// </summary>
        internal void AddBelPosRefCh(Int32 ReferenzBelPosID, Int32 MdeBelPosChID, String ch, Decimal basisMenge, DateTime verfallsdatum, Enumerations.FreigabeStatus freigabestatus, Int32 referenzBelPosStID, Boolean saveZulassig)
        {
            if (BelPosReferenzChListe == null)
                return;
            Boolean neueCh = true;
            for (Int32 i = 0; i < this.BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh chObj = this.BelPosReferenzChListe[i];
                // The charge text is compared with String ==, which is exact and case-sensitive,
                // so "a1" and "A1" become separate entries.
                if (chObj.SaveZulassig && chObj.ReferenzBelPosID == ReferenzBelPosID && chObj.MdeBelPosChID == MdeBelPosChID && chObj.Charge == ch)
                {
                    chObj.Menge += basisMenge;
                    neueCh = false;
                    break;
                }
            }
            if (neueCh)
            {
                // Expiry date, release status and stage ID are used only when a new entry is
                // created; on a merge, the existing entry keeps its own values.
                NewBelPosRefCh(ReferenzBelPosID, MdeBelPosChID, ch, basisMenge, verfallsdatum, freigabestatus, referenzBelPosStID, saveZulassig);
            }
        }

        /// <summary>
        /// Always appends, and takes the referenced position ID from this object and the document
        /// year from the parent position, so ParentPosition must be set.
        /// </summary>
        internal BelegPositionReferenzPal NewPaletteRefPos(Int32 MdeBelPosPalID, Int64 NVE, Int32 StID, Int32 ReferenzStID, Decimal menge, Decimal mengeBasis, Int32 referenzBelPosStID, Boolean saveZulassig)
        {
            BelegPositionReferenzPal mBelPosPalObj = new BelegPositionReferenzPal(this.DBManager, this.Mandant, this.MachineID);
            mBelPosPalObj.InitBelegPositionReferenzPal(this, MdeBelPosPalID, this.ReferenzBelPosID, NVE, this.ParentPosition.BelegJahr, StID, ReferenzStID, menge, mengeBasis, 0, 0, referenzBelPosStID, saveZulassig);
            this.BelPosReferenzPalettenList.Add(mBelPosPalObj);
            return mBelPosPalObj;
        }

        internal BelegPositionReferenzPpsRueckmeldung NewBelegPositionReferenzPpsRueckmeldung(Int32 rueckmeldungID, Int32 referenzBelID, Int16 typ, Boolean istRuesten, String mitarbeiternummer, DateTime datumZeitStart, DateTime datumZeitEnde, decimal menge, decimal mengeGut, Boolean istEnde, DateTime pauseBeginn, DateTime pauseEnde, String stillstandnummer, Boolean saveZulassig)
        {
            BelegPositionReferenzPpsRueckmeldung mBelPosPpsRueckmeldung = new BelegPositionReferenzPpsRueckmeldung(this.DBManager);
            mBelPosPpsRueckmeldung.InitBelegPositionReferenzPpsRueckmeldung(
              this, rueckmeldungID, referenzBelID, typ, istRuesten, mitarbeiternummer, datumZeitStart, datumZeitEnde, menge, mengeGut, istEnde, pauseBeginn, pauseEnde, stillstandnummer, saveZulassig);
            this.BelPosReferenzPpsRueckmeldungenList.Add(mBelPosPpsRueckmeldung);
            return mBelPosPpsRueckmeldung;
        }

        /// <summary>
        /// Adds quantities to a pallet that may be saved and matches on the MDE pallet ID, shipping
        /// unit, stage ID and referenced stage ID. Otherwise a new pallet is created and returned.
        /// </summary>
        internal BelegPositionReferenzPal AddPaletteRefPos(Int32 MdeBelPosPalID, Int64 NVE, Int32 StID, Int32 ReferenzStID, Decimal menge, Decimal mengeBasis, Int32 referenzBelPosStID, Boolean saveZulassig)
        {            
            Boolean newPal = true;
            BelegPositionReferenzPal mBelPosPalObj = null;
            // The loop variable doubles as the result. After a break it holds the matched pallet.
            // If nothing matched it holds the last pallet examined, which is why the newPal flag
            // is needed before it is replaced by the new one.
            for (Int32 i = 0; i < BelPosReferenzPalettenList.Count; i++)
            {
                mBelPosPalObj = BelPosReferenzPalettenList[i];
                if (mBelPosPalObj.SaveZulassig && mBelPosPalObj.MdeBelPosPalID == MdeBelPosPalID && mBelPosPalObj.Versandeinheit == NVE && mBelPosPalObj.StID == StID && mBelPosPalObj.ReferenzStID == ReferenzStID)                                        
                {
                    // Both quantities are added, so a match with Menge 10 and MengeBasis 20
                    // receiving 4 and 8 ends at 14 and 28.
                    mBelPosPalObj.Menge += menge;
                    mBelPosPalObj.MengeBasis += mengeBasis;
                    newPal = false;
                    break;
                }
            }
            if (newPal)
                mBelPosPalObj = NewPaletteRefPos(MdeBelPosPalID, NVE, StID, ReferenzStID, menge, mengeBasis, referenzBelPosStID, saveZulassig);

            return mBelPosPalObj;            
        }
        #endregion
        
        #region ********** Funktionen CH/ Pal
        /// <summary>
        /// Sums Menge over every charge entry, including entries that may not be saved; an empty
        /// list gives 0.
        /// </summary>
        public Decimal GetChargenMenge()
        {
            Decimal chCount = 0;
            for (Int32 i = 0; i < BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh chObj = BelPosReferenzChListe[i];
                chCount += chObj.Menge;
            }
            return chCount;
        }

        /// <summary>
        /// Treats default(DateTime) as "no best-before date entered". It returns false at the first
        /// charge without one and true when every charge has one, which includes an empty list.
        /// </summary>
        public Boolean IstMHDfuerChargeEngegeben()
        {
            Boolean ist = true;
            for (Int32 i = 0; i < BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh chObj = BelPosReferenzChListe[i];
                if(chObj.Verfallsdatum == default(DateTime))
                {
                    ist = false;
                    break;
                }
            }
            return ist;
        }

        /// <summary>
        /// Adds up the quantities of all colli across all pallets, pallet by pallet; no pallets or
        /// no colli give 0.
        /// </summary>
        public Decimal GetColliMenge()
        {
            Decimal col = 0;
            for (Int32 i = 0; i < BelPosReferenzPalettenList.Count; i++)
            {
                BelegPositionReferenzPal mBelObj = BelPosReferenzPalettenList[i];
                for (Int32 j = 0; j < mBelObj.PalettenReferenzCollisList.Count; j++)
                {
                    col += mBelObj.PalettenReferenzCollisList[j].Menge;
                }
            }
            return col;
        }

        /// <summary>
        /// Counts colli entries rather than summing their quantities, so two colli of 5 each give 2
        /// here and 10 in GetColliMenge.
        /// </summary>
        public Int32 GetColliAnzahl()
        {
            Int32 col = 0;
            for (Int32 i = 0; i < BelPosReferenzPalettenList.Count; i++)
            {
                BelegPositionReferenzPal mBelObj = BelPosReferenzPalettenList[i];
                col += mBelObj.PalettenReferenzCollisList.Count;
            }
            return col;
        }

        /// <summary>
        /// Returns the first pallet whose shipping unit equals ve, or null when none matches.
        /// </summary>
        public BelegPositionReferenzPal GetBelegPositionReferenzPal(Int64 ve)
        {
            BelegPositionReferenzPal palObj = null;
            for (Int32 i = 0; i < BelPosReferenzPalettenList.Count; i++)
            {
                if (BelPosReferenzPalettenList[i].Versandeinheit == ve)
                {
                    palObj = BelPosReferenzPalettenList[i];
                    break;
                }
            }
            return palObj;
        }

        /// <summary>
        /// Builds a new flat list holding only the quantity and GRAI of each collo, in pallet order
        /// and then collo order within each pallet.
        /// </summary>
        public List<Structurs.Colli> GetColliList()
        {
            List<Structurs.Colli> colliList = new List<Structurs.Colli>();
            for (Int32 i = 0; i < BelPosReferenzPalettenList.Count; i++)
            {
                BelegPositionReferenzPal mBelObj = BelPosReferenzPalettenList[i];
                for (Int32 j = 0; j < mBelObj.PalettenReferenzCollisList.Count; j++)
                {
                    Structurs.Colli col = new Structurs.Colli();
                    col.Menge = mBelObj.PalettenReferenzCollisList[j].Menge;
                    col.GRAI = mBelObj.PalettenReferenzCollisList[j].GRAI;
                    colliList.Add(col);
                }
            }
            return colliList;
        }

        /// <summary>
        /// Checks every charge entry regardless of its save flag, using exact, case-sensitive
        /// comparison.
        /// </summary>
        public Boolean IsChargeExist(String charge)
        {
            Boolean rNumber = false;
            for (Int32 i = 0; i < BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh chObj = BelPosReferenzChListe[i];
                if (chObj.Charge == charge)
                {
                    rNumber = true;
                    break;
                }
            }
            return rNumber;
        }

        public Int32 GetSeriennummerAnzahl()
        {
            return BelPosReferenzSnListe.Count;
        }

        /// <summary>
        /// Collects the charge text of each entry whose release status the document type's release
        /// mode does not accept. The same charge text can appear more than once if several entries
        /// carry it. This needs ParentPosition and its ParentBeleg to be set.
        /// </summary>
        public List<String> GetNotAllowedChargen()
        {
            List<String> chargen = new List<String>();
            foreach (BelegPositionReferenzCh chObj in BelPosReferenzChListe)
            {
                if (!Tools.ValidateFreigabeStatus(chObj.Freigabestatus, ParentPosition.ParentBeleg.Belegart.FreigabeStatusZulaessigModus))
                {
                    chargen.Add(chObj.Charge);
                }
            }
            return chargen;
        }
        #endregion

        /// <summary>
        /// If either flag is false it returns before anything is written, so none of the child
        /// lists are saved either.
        /// </summary>
        internal void Save(SqlCeTransaction t)
        {
            Int32 sta = 0;
            if (!IsInitialize)
                return;
            if (!SaveZulassig)
                return;
            // The machine ID is overwritten from the device configuration here, so any value set
            // by InitBelegPosition does not reach the database.
            MachineID = DBManager.Konfiguration.MachineID;
            StringBuilder sb = new StringBuilder("INSERT INTO abaMdeBelegePositionenReferenz ");
            sb.Append("(Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID");
            sb.Append(" ,ReferenzBelPosID,Menge,MengeBasis,VorPosID,Kostenstelle,Kostentraeger,ReferenzBelID,Referenznummer,ReferenzTyp");
            sb.Append(" ,IstVerarbeitet,ReferenzBelPosStID,RowGuid");
            sb.Append(") VALUES (");
            sb.Append(Mandant);
            sb.Append("," + Tools.Str2Sql(MachineID));
            sb.Append("," + SessionID.ToString());
            sb.Append("," + MdeBelID.ToString());
            sb.Append("," + MdeBelPosID.ToString());
            sb.Append("," + ReferenzBelPosID.ToString());
            // The decimals go through their current-culture ToString and are then passed to
            // Tools.Decimal2SqlString, which produces the text used in the statement.
            sb.Append("," + Tools.Decimal2SqlString(Menge.ToString()));
            sb.Append("," + Tools.Decimal2SqlString(MengeBasis.ToString()));
            sb.Append("," + VorPosID.ToString());
            sb.Append("," + Tools.Str2Sql(Kostenstelle, true));
            sb.Append("," + Tools.Str2Sql(Kostentraeger, true));
            sb.Append("," + ReferenzBelID.ToString());
            sb.Append("," + Tools.Str2Sql(Referenznummer, true));
            sb.Append("," + Tools.Str2Sql(ReferenzTyp, true));
            // New rows are always inserted as not yet processed, with the row GUID generated by
            // the database through NEWID().
            sb.Append(",0");
            sb.Append("," + ReferenzBelPosStID.ToString());
            sb.Append(",NEWID()");
            sb.Append(")");

            // When the transaction's tracking context equals the error number from DBManager, the
            // INSERT is only written to the log and not executed.
            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
            {
                sta = DBManager.ExecuteNonQuery(sb.ToString(), t);
                // A return of -1 is treated as failure: the message is logged and added to the
                // shared Beleg.BelegErrors list. Saving does not stop, and the children below are
                // still processed.
                if (sta == -1)
                {
                    Log.AddLine("--BelegPositionReferenz.Save - Error");
                    String fehler = getFehlerMeldung();
                    Log.AddLine(fehler);
                    Beleg.BelegErrors.Add(fehler);
                }
            }
            else
            {
                Log.AddLine(sb.ToString());
            }
            sb = null;

            // Before each child is saved, it receives this object's current session, document,
            // position and referenced position IDs. A change made through SetReferenzBelPosID
            // after the children were created therefore still reaches their rows.
            if (BelPosReferenzChListe != null && BelPosReferenzChListe.Count > 0)
            {
                for (Int32 b = 0; b < BelPosReferenzChListe.Count; b++)
                {
                    BelegPositionReferenzCh referenzCh = BelPosReferenzChListe[b];
                    referenzCh.SessionID = SessionID;
                    referenzCh.MdeBelID = MdeBelID;
                    referenzCh.MdeBelPosID = MdeBelPosID;
                    referenzCh.ReferenzBelPosID = ReferenzBelPosID;
                    referenzCh.Save(t);
                }
            }
            if (BelPosReferenzSnListe != null && BelPosReferenzSnListe.Count > 0)
            {
                for (Int32 s = 0; s < BelPosReferenzSnListe.Count; s++)
                {
                    BelegPositionReferenzSN referenzSN = BelPosReferenzSnListe[s];
                    referenzSN.SessionID = SessionID;
                    referenzSN.MdeBelID = MdeBelID;
                    referenzSN.MdeBelPosID = MdeBelPosID;
                    referenzSN.ReferenzBelPosID = ReferenzBelPosID;
                    referenzSN.Save(t);
                }
            }
            // Pallets and PPS feedback entries are both handled inside this null check. Both lists
            // are created together in InitBelegPosition, so the feedback entries are reached
            // whenever the pallet list exists.
            if ((BelPosReferenzPalettenList != null))
            {
                if (BelPosReferenzPalettenList.Count > 0)
                {
                    for (Int32 p = 0; p < BelPosReferenzPalettenList.Count; p++)
                    {
                        BelegPositionReferenzPal referenzPal = BelPosReferenzPalettenList[p];
                        referenzPal.SessionID = SessionID;
                        referenzPal.MdeBelID = MdeBelID;
                        referenzPal.MdeBelPosID = MdeBelPosID;
                        referenzPal.ReferenzBelPosID = ReferenzBelPosID;
                        referenzPal.Save(t);
                    }
                }
                // Unlike the pallet branch, there is no count check here, because an empty list
                // simply skips the loop.
                if ((BelPosReferenzPpsRueckmeldungenList != null))
                {
                    for (Int32 p = 0; p < BelPosReferenzPpsRueckmeldungenList.Count; p++)
                    {
                        BelegPositionReferenzPpsRueckmeldung referenzPps = BelPosReferenzPpsRueckmeldungenList[p];
                        referenzPps.SessionID = SessionID;
                        referenzPps.MdeBelID = MdeBelID;
                        referenzPps.MdeBelPosID = MdeBelPosID;
                        referenzPps.ReferenzBelPosID = ReferenzBelPosID;
                        referenzPps.Save(t);
                    }
                }
            }
        }

        /// <summary>
        /// Only ReferenzBelPosID is passed on to the children during Save; the stage ID is stored
        /// only on this object.
        /// </summary>
        internal void SetReferenzBelPosID(Int32 referenzBelPosID, Int32 referenzBelPosStID)
        {
            this.ReferenzBelPosID = referenzBelPosID;
            this.ReferenzBelPosStID = referenzBelPosStID;
        }

        #region ********* Funktion

        /// <summary>
        /// Builds the error text for a failed insert from two message texts. The placeholder in the
        /// first is replaced by the one-based index of the grandparent position, so Index 2 is
        /// shown as 3.
        /// </summary>
        String getFehlerMeldung()
        {
            String fehlerMeldung = Messages.MeldungString(5077);
            fehlerMeldung = fehlerMeldung.Replace("{0}", (ParentPosition.ParentPosition.Index + 1).ToString()); ;
            fehlerMeldung += Messages.MeldungString(5078);            
            // This Replace runs on the joined text, but the first message's placeholder has
            // already been filled in. Only placeholders coming from the second message are
            // replaced with "Position".
            fehlerMeldung = fehlerMeldung.Replace("{0}", "Position");
            return fehlerMeldung;
        }
        #endregion
    }
}
