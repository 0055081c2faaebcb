using System;
using System.Collections.Generic;
using System.Globalization;
using System.Data;
using System.Windows.Forms;
using System.Text;
using System.Data.SqlServerCe;


namespace belnetor.MDE.Device.App
{
    public partial class BelegPosition
    {
        #region Felder zur Speicherung in der DB

        /// <summary>
        /// Client number copied from the Mandant object in the constructor; it is the first key
        /// column of every statement built here.
        /// </summary>
        public Int16 Mandant;
        /// <summary>
        /// Session key; Save takes it from ParentBeleg when it is still 0, and savePositionenSub
        /// overwrites it on sub-positions with the parent position's value.
        /// </summary>
        public Int32 SessionID;
        /// <summary>
        /// Document key; like SessionID it is inherited from ParentBeleg in Save when 0 and copied
        /// onto sub-positions and references before they are saved.
        /// </summary>
        public Int64 MdeBelID;
        /// <summary>
        /// Row key of this position; Save replaces it with a fresh value from DBManager.GetTan on
        /// every save, so any SQL built before Save (such as the delete statement) still uses the
        /// previous key.
        /// </summary>
        public Int32 MdeBelPosID;
        public Int16 BelegJahr;
        /// <summary>
        /// Sort position written to the PosIndex column; for sub-positions savePositionenSub
        /// assigns it from the static Beleg.PosIndex counter.
        /// </summary>
        public Int32 PosIndex;
        public String Artikelnummer;
        public Int32 AuspraegungID;
        public String EANNummer;
        public String Matchcode;
        public String Bezeichnung1;
        public String Bezeichnung2;
        public Boolean IstMengeBestaetigt = false;

        /// <summary>
        /// Null means no quantity has been entered yet; Menge then reads as 0, while Menge2Display
        /// uses the null state to decide whether to compute a suggestion instead of returning the
        /// entered value.
        /// </summary>
        private Decimal? _menge = null;
        public Decimal Menge
        {
            // A missing quantity is reported as 0, so callers of Menge cannot tell "not entered"
            // from "entered 0"; only _menge itself keeps that distinction.
            get { return _menge ?? 0; }
            set
            {
                // Every assignment clears IsValiddate, even when the same value is assigned again.
                IsValiddate = false;
                _menge = value;
            }
        }
        
        /// <summary>
        /// Quantity in the article's base unit, written to the MengeBasis column and used as the
        /// pool quantity that SetReferenzes distributes.
        /// </summary>
        private decimal _mengeBasis;
        public Decimal MengeBasis
        {
            get { return _mengeBasis; }
            set
            {
                // Same rule as Menge: every assignment clears IsValiddate.
                IsValiddate = false;
                _mengeBasis = value;
            }
        }
        

        public String Mengeneinheit;
        public Int16 MengeArt;
        /// <summary>
        /// Null unit price is written as SQL NULL by Save; SetReferenzes passes 0 in its place when
        /// looking up open references.
        /// </summary>
        public Decimal? Einzelpreis = null;
        public Decimal SageEinzelpreis;
        /// <summary>
        /// Null discount is written as SQL NULL by Save; OpenBelegpositionVKPreise sets it to null
        /// when the discount field is left empty.
        /// </summary>
        public Decimal? Rabatt = null;
        public Decimal SageRabatt;
        public Boolean IstEinzelpreisManuell = false;
        public Decimal RabattBetrag;
        public Decimal Gesamtpreis;

        public Int16 Nachweispflicht;
        public Int16 Chargenpflicht;

        public string MachineID;

        //Speicherung Palettennummer
        public Int64 NVE;
        public Decimal USER_ColliAnzahl;
        public Int32 SollbelegBelPosId;
        /// <summary>
        /// Decides whether Save inserts a row for this position at all; when false and
        /// sub-positions exist, only the sub-positions are saved.
        /// </summary>
        public Boolean SaveZulassig = false;
        public Int32 PosType;
        public string Ladungstraeger;
        /// <summary>
        /// Capture duration in seconds, recomputed by Save from MdeErfassungBeginn and
        /// MdeErfassungEnde when both are set.
        /// </summary>
        public Decimal  MdeErfassungDauer;
        /// <summary>
        /// default(DateTime) acts as "not set": Save only computes a duration when both begin and
        /// end differ from it.
        /// </summary>
        public DateTime MdeErfassungBeginn = default(DateTime);
        public DateTime MdeErfassungEnde = default(DateTime);
        /// <summary>
        /// Pause duration in seconds, computed in Save from the pause begin and end the same way as
        /// MdeErfassungDauer.
        /// </summary>
        public Decimal MdeErfassungPauseDauer;
        public DateTime MdeErfassungPauseBeginn = default(DateTime);
        public DateTime MdeErfassungPauseEnde = default(DateTime);
        /// <summary>
        /// An empty string is written as SQL NULL.
        /// </summary>
        public String ZielSeriennummer = string.Empty;
        /// <summary>
        /// A value of 0 is written as SQL NULL, as is a 0 in MengeBasisMax.
        /// </summary>
        public Decimal MengeBasisMin;
        public Decimal MengeBasisMax;
        /// <summary>
        /// Conversion factor from the entry unit to the base unit; when 0, Save writes the factor
        /// derived by MengeUmrechnung2Save instead.
        /// </summary>
        public Decimal MengeUmrechnung;
        /// <summary>
        /// Decimal places of the entry unit; used to round suggested quantities and the derived
        /// conversion factor.
        /// </summary>
        public Int16 MengeNKS;  
        public String MengeBasiseinheit = String.Empty;
        public Int16 MengeBasisNKS;
        /// <summary>
        /// Suggested quantity used by Menge2Display step 4 when the article itself has no
        /// suggestion.
        /// </summary>
        public Decimal MengeVorschlag;
        #endregion
        #region Felder ohne Speicherung

        /// <summary>
        /// Already processed quantity, taken over from the initialisation data.
        /// </summary>
        public decimal MengeVerarbeitet;
        /// <summary>
        /// Reset to 0 by both InitBelegPosition overloads.
        /// </summary>
        public decimal MengeErfasst;
        /// <summary>
        /// Backing field of LagerplatzID; writing it directly, as the propagation loops and Save
        /// do, skips the propagation in the property setter.
        /// </summary>
        private int lagerplatzID;
        /// <summary>
        /// Backing field of HerkunftsLPKennung; direct writes skip propagation.
        /// </summary>
        private int herkunftsLPKennung;
        /// <summary>
        /// Backing field of ZielLPKennung; direct writes skip propagation.
        /// </summary>
        private int zielLPKennung;
        public int FarbeID;
        public Int32 StuecklistenTyp;
        /// <summary>
        /// Row key of the parent position; Save overwrites it with ParentPosition.MdeBelPosID when
        /// that parent was saved first, and 0 is written as NULL.
        /// </summary>
        public Int32 MdeBelPosStID;
        public Decimal MengeFaktor;
        public Boolean IstErsatzartikel;
        /// <summary>
        /// Null is written as SQL NULL; the same applies to the next two nullable fields.
        /// </summary>
        public Int32? PalettenEtikettAnzahl = null;
        public Boolean? MitUebernameInArtikelstamm = null;
        public Decimal? SollmengeHandelseinheitJePalette = null;
        
        /// <summary>
        /// Supplies the extra user-defined column names and values that Save appends to the end of
        /// the INSERT, and holds the memo and price-takeover fields used by the dialogs.
        /// </summary>
        public UserFeldes UserFeldes;
        public String BelegPositionFeldAnzeigeUnterBezeichnung2;
        public Int32 Index;
        /// <summary>
        /// Pallet this position was scanned from; drives the quantity suggestion, the storage-place
        /// propagation between related pallets and the pallet updates in Save.
        /// </summary>
        public Palette Palette;
        /// <summary>
        /// Applicator pallet; when initialised and no Palette applies, its position's base quantity
        /// becomes the suggested quantity.
        /// </summary>
        public PaletteApplikator PaletteApp;
        public Artikel Artikel;
        /// <summary>
        /// Owning document; the storage-place setters, SetReferenzes and many checks read it
        /// without null checks, so it must be set before those members are used.
        /// </summary>
        public Beleg ParentBeleg;
        /// <summary>
        /// Parent position of a sub-position; Save reads its MdeBelPosID into MdeBelPosStID only
        /// when that parent is saveable and already has a key.
        /// </summary>
        public BelegPosition ParentPosition;
        /// <summary>
        /// Cleared by every assignment to Menge or MengeBasis.
        /// </summary>
        public bool IsValiddate;
        /// <summary>
        /// Creation number taken from the shared static counter in the constructor.
        /// </summary>
        public int Counter;
        public TmpMDEGescanntePositionen TmpMDEGescanntePositionen;
        public decimal RestSollMenge;
        internal Reservierung Reservirung;
        /// <summary>
        /// Target-document position this position is matched with; its MengeUmrechnung and
        /// MengeBasisNKS replace the article conversion in the suggestion and the batch check, and
        /// its keys seed the search in SetReferenzes.
        /// </summary>
        public BelegPosition ReferenzBelegPositionSoll;
        /// <summary>
        /// Pallet position types (Palette, MischPalette, MishPaletteMitEinzelnePosition) enable the
        /// propagation of storage places to related pallet positions in the setters.
        /// </summary>
        public Enumerations.PositionTyp Typ;
        public Boolean IstPositionNichtBeibehalten = false;
        /// <summary>
        /// Shipping unit and year this position was scanned with; the storage-place setters compare
        /// them with a pallet's parent unit (Vater...) to find positions scanned together with
        /// their parent pallet.
        /// </summary>
        public long GescanntMitVersandeinheit;
        public short GescanntMitBelegjahr;
        public decimal ColliGewicht;
        public string Referenzgewicht = string.Empty;
        public string ReferenzgewichtBarCode = string.Empty;
        /// <summary>
        /// Each entry is saved by Save after the references, inside the same transaction.
        /// </summary>
        public List<SeriennummernWareneinsatz> SeriennummernWareneinsatzList = new List<SeriennummernWareneinsatz>();
        /// <summary>
        /// Gives access to the local connection, configuration and ID generation; every database
        /// call here goes through it.
        /// </summary>
        private DBManager DBManager;

        /// <summary>
        /// Shared by all positions and by GetNewCounter, so numbers keep rising across documents
        /// for the lifetime of the process.
        /// </summary>
        public static int LastCounterPosition = 0;

        #endregion
        #region privater Felder

        /// <summary>
        /// Set by InitBelegPosition; Save and IstAltereChargeExist return early while it is false.
        /// </summary>
        private bool IsInitialize;
        private Mandant _Mandant;
        private Tools _Tools;
        private IFormatProvider DateFormat;
        private Belegart Belegart;
        /// <summary>
        /// Fixed en-US culture used by Save to format the capture timestamps for SQL.
        /// </summary>
        private IFormatProvider _dateFormat = new System.Globalization.CultureInfo("en-US", true);
        internal BelegPositionReferenzChAnalysenManager belegPositionReferenzChAnalysenManager;
        #endregion

        #region internal Felder
        /// <summary>
        /// Sub-positions saved and deleted together with this position; both Init overloads rely on
        /// it being created in the constructor.
        /// </summary>
        internal List<BelegPosition> BelPosSubPosListe = null;
        /// <summary>
        /// Reference records of this position. Element 0 is treated as the main reference: most
        /// checks and dialogs read BelPosReferenzListe[0] directly and fail if the list is empty.
        /// </summary>
        internal List<BelegPositionReferenz> BelPosReferenzListe = null;
        /// <summary>
        /// Result of the last batch or serial-number dialog; the ShowDetailsForm overloads read it
        /// so that a Cancel with no batches or serial numbers does not reopen the dialog.
        /// </summary>
        public DialogResult ShowDetailsFormDialogResult;
        public bool IstSollReferenzZuordnet;
        public bool IstAbweichendeColliAnzahlZulassig;
        public bool IstSollChargenInChargeFormGeprueft;
        public Structurs.PositionEventsFelder PositionEventsFelder;
        #endregion
       
        #region Konstruktoren

        /// <summary>
        /// Binds the position to its document, client, database manager and tools, creates empty
        /// sub-position and reference lists and the user-field container; the position is not
        /// usable for Save until an InitBelegPosition overload has run.
        /// </summary>
        public BelegPosition(Beleg beleg, DBManager dbManager,Mandant mandant, Tools tools)
        {
            DBManager = dbManager;
            _Mandant = mandant;
            ParentBeleg = beleg;
            // The document type is cached here and used by most validation and storage-place
            // logic; it is not refreshed if ParentBeleg changes its type later.
            Belegart = beleg.Belegart;
            Mandant = _Mandant.MandantID;
            _Tools = tools;
            DateFormat = new System.Globalization.CultureInfo("en-US", true);

            // User fields are created empty here and read from the database only during
            // InitBelegPosition.
            UserFeldes = new UserFeldes(_Mandant.MandantID, DBManager, _Tools);

            BelPosSubPosListe = new List<BelegPosition>();
            BelPosReferenzListe = new List<BelegPositionReferenz>();
            // Both Counter and the shared LastCounterPosition receive the incremented value, so
            // the first position created gets 1, the next 2.
            Counter = LastCounterPosition = LastCounterPosition + 1;
        }
        #endregion

        #region Initialisierung

        /// <summary>
        /// Fills the position from separate values. Unlike the structure overload it leaves Menge,
        /// FarbeID and the MengeBasisMin, MengeBasisMax, MengeUmrechnung, MengeBasiseinheit and
        /// MengeBasisNKS values untouched.
        /// </summary>
        public void InitBelegPosition(int sessionId, long mdeBelID, string machineID, int mdeBelPosID, short belegJahr, int posIndex, string artikelnummer, int auspraegungID, string eanNummer, string matchcode, string bezeichnung1, string bezeichnung2, string mengeneinheit, short mengeArt, short mengeNKS, int lagerplatzID, int herkunftsLPKennung, int zielLPKennung, decimal einzelpreis, decimal rabatt, decimal rabattBetrag, decimal gesamtpreis, short nachweispflicht, short chargenpflicht, long nve, decimal mengeVerarbeitet, int sollbelegBelPosId, int posType, string ladungstraeger, short stuecklistenTyp, int mdeBelPosStID, decimal mengeFaktor, bool saveZulassig)
        {
            SessionID = sessionId;
            MdeBelID = mdeBelID;
            MachineID = machineID;
            MdeBelPosID = mdeBelPosID;
            BelegJahr = belegJahr;
            PosIndex = posIndex;
            Artikelnummer = artikelnummer;
            AuspraegungID = auspraegungID;
            EANNummer = eanNummer;
            Matchcode = matchcode;
            Bezeichnung1 = bezeichnung1;
            Bezeichnung2 = bezeichnung2;
            Mengeneinheit = mengeneinheit;
            MengeArt = mengeArt;
            MengeNKS = mengeNKS;
            // The storage places are assigned through their properties, so this already runs the
            // propagation into sub-positions and sibling positions of ParentBeleg.BelPosList; that
            // list must exist at this point.
            LagerplatzID = lagerplatzID;
            HerkunftsLPKennung = herkunftsLPKennung;
            ZielLPKennung = zielLPKennung;
            Einzelpreis = einzelpreis;
            Rabatt = rabatt;
            RabattBetrag = rabattBetrag;
            Gesamtpreis = gesamtpreis;
            Nachweispflicht = nachweispflicht;
            Chargenpflicht = chargenpflicht;
            NVE = nve;
            SollbelegBelPosId = sollbelegBelPosId;
            SaveZulassig = saveZulassig;
            MengeVerarbeitet = mengeVerarbeitet;
            MengeErfasst = 0;
            PosType = posType;
            Ladungstraeger = ladungstraeger;
            StuecklistenTyp = stuecklistenTyp;
            MdeBelPosStID = mdeBelPosStID;
            MengeFaktor = mengeFaktor;
            IsInitialize = true;

            new BelegPositionReferenz(DBManager, this, _Mandant);
            // Reads the user fields defined for "MDE-Belegposition" for this document type and the
            // registrar, which later extend the INSERT in Save.
            UserFeldes.ReadUserFields("MDE-Belegposition", Belegart.Kennzeichen, _Mandant.Erfasser);
            IsInitialize = true;
        }

        /// <summary>
        /// Fills the position from a BelegPositionStructur, including the base-unit limits and
        /// conversion values the other overload does not set.
        /// </summary>
        public void InitBelegPosition(Structurs.BelegPositionStructur belPos)
        {
            SessionID = belPos.SessionId;
            MdeBelID = belPos.MdeBelID;
            MachineID = belPos.MachineID;
            MdeBelPosID = belPos.MdeBelPosID;
            BelegJahr = belPos.BelegJahr;
            PosIndex = belPos.PosIndex;
            Artikelnummer = belPos.Artikelnummer;
            AuspraegungID = belPos.AuspraegungID;
            EANNummer = belPos.EanNummer;
            Matchcode = belPos.Matchcode;
            Bezeichnung1 = belPos.Bezeichnung1;
            Bezeichnung2 = belPos.Bezeichnung2;
            Mengeneinheit = belPos.Mengeneinheit;
            MengeArt = belPos.MengeArt;
            MengeNKS = belPos.MengeNKS;
            // Property assignments again: each of the three storage places is propagated to
            // sub-positions and sibling positions at load time.
            LagerplatzID = belPos.LagerplatzID;
            HerkunftsLPKennung = belPos.HerkunftsLPKennung;
            ZielLPKennung = belPos.ZielLPKennung;
            Einzelpreis = belPos.Einzelpreis;
            Rabatt = belPos.Rabatt;
            RabattBetrag = belPos.RabattBetrag;
            Gesamtpreis = belPos.Gesamtpreis;
            Nachweispflicht = belPos.Nachweispflicht;
            Chargenpflicht = belPos.Chargenpflicht;
            NVE = belPos.Nve;
            SollbelegBelPosId = belPos.SollbelegBelPosId;
            SaveZulassig = belPos.SaveZulassig;
            // Assigning 0 gives _menge a value, so Menge2Display returns 0 instead of computing a
            // suggestion until RessetMenge is called.
            Menge = 0;
            MengeVerarbeitet = belPos.MengeVerarbeitet;
            MengeErfasst = 0;
            PosType = belPos.PosType;
            Ladungstraeger = belPos.Ladungstraeger;
            FarbeID = belPos.FarbeID;
            StuecklistenTyp = belPos.StuecklistenTyp;
            MdeBelPosStID = belPos.MdeBelPosStID;
            MengeFaktor = belPos.MengeFaktor;
            MengeBasisMin = belPos.MengeBasisMin;
            MengeBasisMax = belPos.MengeBasisMax;
            MengeUmrechnung = belPos.MengeUmrechnung;
            MengeNKS = belPos.MengeNKS;
            MengeBasiseinheit = belPos.MengeBasiseinheit;
            MengeBasisNKS = belPos.MengeBasisNKS;
            IsInitialize = true;

            new BelegPositionReferenz(DBManager, this, _Mandant);
            UserFeldes.ReadUserFields("MDE-Belegposition", Belegart.Kennzeichen, _Mandant.Erfasser);
            IsInitialize = true;
        }

        /// <summary>
        /// Creates a reference from this position's keys plus the given quantities and target data,
        /// initialises it, appends it to BelPosReferenzListe and returns it so the caller can
        /// attach batches, pallets and serial numbers (as SetReferenzes does).
        /// </summary>
        internal BelegPositionReferenz InitBelegPositionReferenz(int referenzBelPosID, decimal menge, decimal mengeBasis, decimal mengeVerarbeitet, int vorPosID, string kostenstelle, string kostentraeger, int referenzBelID, string referenznummer, string referenzTyp, int referenzBelPosStID, bool saveZulassig)
        {
            Structurs.BelegPositionRefStructur refStructur = new Structurs.BelegPositionRefStructur();
            BelegPositionReferenz bpr = new BelegPositionReferenz(DBManager, this, _Mandant);

            refStructur.SessionID = SessionID;
            refStructur.MachineID = MachineID;
            refStructur.MdeBelID = MdeBelID;
            refStructur.MdeBelPosID = MdeBelPosID;
            refStructur.ReferenzBelPosID = referenzBelPosID;
            refStructur.ReferenzBelPosStID = referenzBelPosStID;
            refStructur.Menge = menge;
            refStructur.MengeBasis = mengeBasis;
            refStructur.MengeVerarbeitet = mengeVerarbeitet;
            refStructur.VorPosID = vorPosID;
            refStructur.Kostenstelle = kostenstelle;
            refStructur.Kostentraeger = kostentraeger;
            refStructur.ReferenzBelID = referenzBelID;
            refStructur.Referenznummer = referenznummer;
            refStructur.ReferenzTyp = referenzTyp;
            refStructur.SaveZulassig = saveZulassig;

            // The reference is initialised from the filled structure before it is added, so the
            // list never contains an uninitialised entry from this method.
            bpr.InitBelegPosition(refStructur);
            BelPosReferenzListe.Add(bpr);
            return bpr;
        }

        /// <summary>
        /// Appends without checking for duplicates; sub-positions are saved and deleted in the
        /// order they were added.
        /// </summary>
        internal void AddSubPosition(BelegPosition BelPosSub)
        {
            BelPosSubPosListe.Add(BelPosSub);
        }

        /// <summary>
        /// Clears the entered quantity so Menge2Display computes a suggestion again; IsValiddate is
        /// not touched because the backing field is written directly.
        /// </summary>
        public void RessetMenge()
        {
            _menge = null;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Returns null when the class has no field of that name, otherwise the field value as a
        /// string (the Object return type always carries a string here).
        /// </summary>
        public Object GetFieldValue(String name)
        {
            if (!belnetor.MDE.Shared.ReflectionHelper.ContainsField(this.GetType(), name))
                return null;
            return belnetor.MDE.Shared.ReflectionHelper.GetFieldValue(this, name).ToString(); 
        }
        
        /// <summary>
        /// Quantity to show in the entry field: the entered value if one exists, otherwise a
        /// suggestion derived in priority order from the scanned pallet, the applicator pallet, the
        /// article's own suggestion, MengeVorschlag, or the remaining target quantity.
        /// </summary>
        public Decimal Menge2Display
        {
            get
            {
                // refVerwiegung and prozentual only receive out values from SetArtikelMengeArt;
                // only referenzMengeNKS is used, as the rounding precision.
                string refVerwiegung = string.Empty;
                short prozentual = 0;
                short referenzMengeNKS = 0;
                // Stays 0 when no rule applies, which is then the suggestion.
                decimal newMenge = new decimal(0);

                //1. Wenn erfasste Menge schon gesetzt ist, das macht nix weiter...
                if (_menge.HasValue)
                    return _menge.Value;

                //2. Wenn es eine Palettenposition ist, dann Zielmenge vorschlagen..
                if (this.Palette != null && Palette.IsInitialize)
                {
                    // Without a target reference the pallet's base quantity is converted into this
                    // position's unit via GetMenge and rounded to MengeNKS; e.g. base 120, VK
                    // factor 12, MengeArt VK gives 10.
                    if (this.ReferenzBelegPositionSoll == null)
                    {
                        newMenge = GetMenge(Palette.GetMengeBasis(), (Enumerations.MDEMengeArten)this.MengeArt);
                        newMenge = decimal.Round(newMenge, MengeNKS);
                    }
                    else
                    {
                        // With a target reference the target's conversion factor is used instead
                        // and no rounding is applied; e.g. base 100 with MengeUmrechnung 8 gives
                        // 12.5.
                        newMenge = Palette.GetMengeBasis() / ReferenzBelegPositionSoll.MengeUmrechnung;
                    }

                    // in Sollbeleg, Sollmenge berechnen
                    if (DBManager.Konfiguration.Settings.Online && !this.Palette.IstMischpalette())
                    {
                        // Already scanned quantities are subtracted only when the document type
                        // does not ignore scanned positions and it is an outgoing (Bestandswirkung
                        // -1) document or a stock transfer.
                        if (!this.ParentBeleg.Belegart.GescanntePositionenIgnorieren)
                        {
                            //Schon gescannte Mengen abziehen
                            if (ParentBeleg.Belegart.Bestandswirkung == -1 || ParentBeleg.Belegart.IstLagerUmbuchung)
                            {
                                // Base quantity of this pallet already scanned for this document;
                                // the boolean transfer flag is passed in the KHK boolean form from
                                // Tools.BoolToKHKbool.
                                decimal mengeGescannt = this.Palette.GetMengeBasisGescannt(this.ParentBeleg.MdeBelID, this.ParentBeleg.Belegart.Kennzeichen, this.ParentBeleg.Belegart.Bestandswirkung, Tools.BoolToKHKbool(this.ParentBeleg.Belegart.IstLagerUmbuchung));

                                if (this.ReferenzBelegPositionSoll == null)
                                {
                                    // The scanned base quantity is converted with the same rule as
                                    // the pallet quantity above, so both are in the same unit
                                    // before subtracting; e.g. 10 minus 4 already scanned gives 6.
                                    decimal mengeGescanntInHan = GetMenge(mengeGescannt, (Enumerations.MDEMengeArten)MengeArt);
                                    newMenge -= mengeGescanntInHan;
                                }
                                else
                                {
                                    // Target-reference case: scanned base quantity divided by the
                                    // target's conversion factor, matching the division above.
                                    decimal mengeGescanntInHan = mengeGescannt / this.ReferenzBelegPositionSoll.MengeUmrechnung;
                                    newMenge -= mengeGescanntInHan;
                                }
                            }
                        }


                        // For target documents with quantity suggestion, the pallet suggestion is
                        // capped by what is still open on the target position; e.g. suggestion 10
                        // with 6 still open gives 6, while an open quantity of 0 leaves the
                        // suggestion unchanged.
                        if (this.ParentBeleg.Belegart.IstSollBeleg && this.ParentBeleg.Belegart.MitSollmengeVorschlag && this.ReferenzBelegPositionSoll != null)
                        {
                            // Remaining quantity of the target position for this document, as
                            // computed by the session's target document.
                            decimal refMenge = this.ParentBeleg.Sesion.Sollbeleg.GetRestMenge2Position(this.ParentBeleg, this.ReferenzBelegPositionSoll);
                            if (refMenge > 0 && newMenge > refMenge)
                                newMenge = refMenge;
                        }
                    }
                }
                else if (this.PaletteApp != null && PaletteApp.IsInitialize)
                {
                    // Applicator pallet: the base quantity of its pallet position is converted
                    // into this position's unit and rounded to MengeNKS, with or without a target
                    // reference.
                    if (this.ReferenzBelegPositionSoll == null)
                    {
                        newMenge = GetMenge(PaletteApp.PalettePosition.MengeBasis, (Enumerations.MDEMengeArten)this.MengeArt);
                        newMenge = decimal.Round(newMenge, MengeNKS);
                    }
                    else
                    {
                        newMenge = GetMenge(PaletteApp.PalettePosition.MengeBasis, (Enumerations.MDEMengeArten)this.MengeArt);
                        newMenge = decimal.Round(newMenge, MengeNKS);
                    }
                }
                else if (this.Artikel != null && this.Artikel.IsInitialize)
                {
                    //3. Wenn USER_MengenvorschlagMDE am Artikel eingetragen ist, dann USER_MengenvorschlagMDE Menge vorschlagen..
                    if (this.Artikel.USER_MengenvorschlagMDE != 0 && this.Belegart.USER_MengenvorschlagMDE_deaktivieren == 0)
                    {
                        // SetArtikelMengeArt supplies the decimal places for the article's
                        // quantity unit, which are used to round the article's suggestion.
                        ParentBeleg.SetArtikelMengeArt(this.Artikel, out prozentual, out refVerwiegung, out referenzMengeNKS);
                        newMenge = decimal.Round(this.Artikel.USER_MengenvorschlagMDE, referenzMengeNKS);
                    }
                    //4. Wenn MengeVorschlag in BelegPosition eingetragen ist, dann Menge vorschlagen..
                    else if (MengeVorschlag != 0)
                    {
                        // The position's own MengeVorschlag is used only when the article
                        // suggestion does not apply, rounded the same way.
                        ParentBeleg.SetArtikelMengeArt(this.Artikel, out prozentual, out refVerwiegung, out referenzMengeNKS);
                        newMenge = decimal.Round(MengeVorschlag, referenzMengeNKS);
                    }
                    //5. Wenn es eine Verrechnungsstueckliste in Verkauf Auftrag ist, dann Menge vorschlagen..
                    else if (this.ParentBeleg.Belegart.IstSollBeleg && this.ParentBeleg.Belegart.MitSollmengeVorschlag && this.ReferenzBelegPositionSoll != null && this.StuecklistenTyp == 0)
                    {
                        // Only positions that are not bill-of-material components (StuecklistenTyp
                        // 0) get the remaining target quantity as suggestion; 0 or less leaves the
                        // suggestion at 0.
                        decimal refMenge = this.ParentBeleg.Sesion.Sollbeleg.GetRestMenge2Position(this.ParentBeleg, this.ReferenzBelegPositionSoll);
                        //Wenn Sollmenge größer 0 ist, dann Sollmenge vorschlagen.
                        if (refMenge > 0)
                        {
                            ParentBeleg.SetArtikelMengeArt(this.Artikel, out prozentual, out refVerwiegung, out referenzMengeNKS);
                            newMenge = decimal.Round(refMenge, referenzMengeNKS);
                        }
                    }

                }

                // Applies after all other rules, so it also clears suggestions computed from a
                // pallet.
                if (this.Belegart.IstInventur && !this.DBManager.Konfiguration.Settings.InventurVEMengeAnzeigen)
                {
                    // Sollmengevorschlag ausblenden, wenn Palette gescannt wird, da Position für Palette neu aufgemacht wird
                    if (NVE != 0)
                        newMenge = 0;
                }


                return newMenge;
            }
        }

        #region Lagerpläzte


        /// <summary>
        /// Setting the storage place updates this position and then spreads the value in three
        /// stages: to sub-positions of a mixed pallet, to positions of related pallets when
        /// PalInPalWirkung is 3, and to every position of the parent document that still has 0.
        /// </summary>
        internal int LagerplatzID
        {
            get { return lagerplatzID; }
            set
            {
                // The own field is written first, so the fill-empty loop below leaves this
                // position untouched.
                lagerplatzID = value;

                //lagerplatzID Subpositionen
                if(Typ == Enumerations.PositionTyp.MischPalette )
                {
                    // Sub-positions of a mixed pallet get the value through their backing field,
                    // so no further propagation starts from them.
                    for (int i = 0; i < BelPosSubPosListe.Count; i++)
                    {
                        BelegPosition belPos = BelPosSubPosListe[i];
                        if (belPos.lagerplatzID != value)
                            belPos.lagerplatzID = value;
                    }
                }
 
                // Pallet propagation needs a pallet position type, an assigned Palette and a
                // document type with PalInPalWirkung 3; ParentBeleg must not be null here.
                if (((Typ == Enumerations.PositionTyp.Palette || Typ == Enumerations.PositionTyp.MischPalette || Typ == Enumerations.PositionTyp.MishPaletteMitEinzelnePosition) && this.Palette != null && this.ParentBeleg.Belegart.PalInPalWirkung == 3))
                {
                    for (int i = 0; i < ParentBeleg.BelPosList.Count; i++)
                    {
                        BelegPosition belPos = ParentBeleg.BelPosList[i];

                        // Only positions scanned together with their parent pallet qualify: their
                        // GescanntMitVersandeinheit and year must equal their pallet's parent
                        // unit, and that unit must not be 0.
                        if (belPos.Palette != null && belPos.GescanntMitVersandeinheit != 0 && belPos.GescanntMitVersandeinheit == belPos.Palette.VaterVersandeinheit && belPos.GescanntMitBelegjahr == belPos.Palette.VaterBelegjahr)
                        {
                            // A qualifying position is related when its pallet is a child of this
                            // pallet, shares this pallet's parent, or is this pallet's parent; the
                            // first two cases require a non-zero parent unit.
                            if ((belPos.Palette.VaterBelegjahr == this.Palette.BelegJahr && belPos.Palette.VaterVersandeinheit == this.Palette.Versandeinheit && belPos.Palette.VaterVersandeinheit != 0) ||
                                (belPos.Palette.VaterBelegjahr == this.Palette.VaterBelegjahr && belPos.Palette.VaterVersandeinheit == this.Palette.VaterVersandeinheit && belPos.Palette.VaterVersandeinheit != 0) ||
                                (belPos.Palette.BelegJahr == this.Palette.VaterBelegjahr && belPos.Palette.Versandeinheit == this.Palette.VaterVersandeinheit))
                            {
                                if (belPos.lagerplatzID != value)
                                    belPos.lagerplatzID = value;
                            }
                        }
                    }
                }

                // Fill-only-empty: any position of the document that still has 0 takes the new
                // value, e.g. places 0, 0 and 17 become 5, 5 and 17 after setting 5; existing
                // non-zero places are never overwritten here.
                for (int i = 0; i < ParentBeleg.BelPosList.Count; i++)
                {
                    BelegPosition bp = ParentBeleg.BelPosList[i];
                    if (bp.lagerplatzID != value && bp.lagerplatzID == 0)
                        bp.lagerplatzID = value;
                }
            }
        }
        /// <summary>
        /// ZielLagerPlatzID schreiben / lesen
        /// </summary>
        internal int ZielLPKennung
        {
            // Reading returns the stored target place; the setter below propagates it.
            get { return zielLPKennung; }
            set
            {
                // Stored first, so the later loops see this position as already updated.
                zielLPKennung = value;

                // Sub-positions are updated through their property, so each one in turn runs the
                // full propagation; their LagerplatzID backing field is set to the same target
                // value as well.
                for (int i = 0; i < BelPosSubPosListe.Count; i++)
                {
                    BelegPosition belPos = BelPosSubPosListe[i];
                    if (belPos.ZielLPKennung != value)
                        belPos.ZielLPKennung = value;

                    if (belPos.lagerplatzID != value)
                        belPos.lagerplatzID = value;
                }


                // Same pallet propagation rule as in LagerplatzID: pallet position types, assigned
                // Palette and PalInPalWirkung 3.
                if (((Typ == Enumerations.PositionTyp.Palette || Typ == Enumerations.PositionTyp.MischPalette || Typ == Enumerations.PositionTyp.MishPaletteMitEinzelnePosition) && this.Palette != null && this.ParentBeleg.Belegart.PalInPalWirkung == 3))
                {
                    for (int i = 0; i < ParentBeleg.BelPosList.Count; i++)
                    {
                        BelegPosition belPos = ParentBeleg.BelPosList[i];


                        // Only positions scanned together with their parent pallet are considered,
                        // as in LagerplatzID.
                        if (belPos.Palette != null && belPos.GescanntMitVersandeinheit != 0 && belPos.GescanntMitVersandeinheit == belPos.Palette.VaterVersandeinheit && belPos.GescanntMitBelegjahr == belPos.Palette.VaterBelegjahr)
                        {

                            // Related pallets are children of this pallet, siblings under the same
                            // parent, or its parent; related positions are updated through the
                            // property and therefore propagate further.
                            if ((belPos.Palette.VaterBelegjahr == this.Palette.BelegJahr && belPos.Palette.VaterVersandeinheit == this.Palette.Versandeinheit && belPos.Palette.VaterVersandeinheit != 0) ||
                                (belPos.Palette.VaterBelegjahr == this.Palette.VaterBelegjahr && belPos.Palette.VaterVersandeinheit == this.Palette.VaterVersandeinheit && belPos.Palette.VaterVersandeinheit != 0) ||
                                (belPos.Palette.BelegJahr == this.Palette.VaterBelegjahr && belPos.Palette.Versandeinheit == this.Palette.VaterVersandeinheit))
                            {
                                if (belPos.ZielLPKennung != value)
                                    belPos.ZielLPKennung = value;
                            }
                        }
                    }
                }

                // Every document position whose target place is still 0 takes the value through
                // the backing field, without further propagation.
                for (int i = 0; i < ParentBeleg.BelPosList.Count; i++)
                {
                    BelegPosition bp = ParentBeleg.BelPosList[i];
                    if (bp.zielLPKennung != value && bp.zielLPKennung == 0)
                        bp.zielLPKennung = value;
                }
            }
        }

        /// <summary>
        /// HerkunftsLagerPlatzID schreiben / lesen
        /// </summary>
        internal int HerkunftsLPKennung
        {
            // Reading returns the stored source place; the setter below propagates it.
            get { return herkunftsLPKennung; }
            set
            {
                herkunftsLPKennung = value;

                // Sub-positions take the value through the property and propagate it further;
                // unlike ZielLPKennung their LagerplatzID is left alone.
                for (int i = 0; i < BelPosSubPosListe.Count; i++)
                {
                    BelegPosition belPos = BelPosSubPosListe[i];
                    if (belPos.HerkunftsLPKennung != value)
                        belPos.HerkunftsLPKennung = value;
                }

                // Pallet propagation under the same conditions as the other two setters.
                if (((Typ == Enumerations.PositionTyp.Palette || Typ == Enumerations.PositionTyp.MischPalette || Typ == Enumerations.PositionTyp.MishPaletteMitEinzelnePosition) && this.Palette != null && this.ParentBeleg.Belegart.PalInPalWirkung == 3))
                {
                    for (int i = 0; i < ParentBeleg.BelPosList.Count; i++)
                    {
                        BelegPosition belPos = ParentBeleg.BelPosList[i];


                        // Unlike the other two setters, no check of GescanntMitVersandeinheit is
                        // made here: any document position whose pallet is related to this one by
                        // child, sibling or parent link is updated.
                        if (belPos.Palette != null && ((belPos.Palette.VaterBelegjahr == this.Palette.BelegJahr && belPos.Palette.VaterVersandeinheit == this.Palette.Versandeinheit && belPos.Palette.VaterVersandeinheit != 0) ||
                            (belPos.Palette.VaterBelegjahr == this.Palette.VaterBelegjahr && belPos.Palette.VaterVersandeinheit == this.Palette.VaterVersandeinheit && belPos.Palette.VaterVersandeinheit != 0) ||
                            (belPos.Palette.BelegJahr == this.Palette.VaterBelegjahr && belPos.Palette.Versandeinheit == this.Palette.VaterVersandeinheit)))
                        {
                            if (belPos.HerkunftsLPKennung != value)
                                belPos.HerkunftsLPKennung = value;
                        }
                    }
                }

                // Every position still holding 0 as source place takes the value through the
                // backing field.
                for (int i = 0; i < ParentBeleg.BelPosList.Count; i++)
                {
                    BelegPosition bp = ParentBeleg.BelPosList[i];
                    if (bp.herkunftsLPKennung != value && bp.herkunftsLPKennung == 0)
                        bp.herkunftsLPKennung = value;
                }

            }
        }

        #endregion
        /// <summary>
        /// Conversion factor derived from the two entered quantities, used by Save when
        /// MengeUmrechnung is 0.
        /// </summary>
        public Decimal MengeUmrechnung2Save
        {
            get{
                // Either quantity being 0 gives factor 1, which also avoids dividing by 0.
                if (this.Menge != 0 && MengeBasis != 0)
                {
                    // MengeBasis divided by Menge, rounded to MengeNKS; e.g. 24 base units for 2
                    // entered units gives 12, and 10 for 3 with MengeNKS 2 gives 3.33.
                    decimal mu = (MengeBasis / Menge);
                    mu = decimal.Round(mu, MengeNKS);
                    return mu;
                }
               
                return 1;
            }
        }

 
        /// <summary>
        /// MDE-Chargen aus Referenz zu Charge-Liste zusammenfassen
        /// </summary>
        /// <remarks></remarks>
        public List<Structurs.PositionCharge> ChargenListe
        {
            // Builds a new list on every access: the batches of all references, with quantities of
            // the same batch name added up; e.g. A 3, B 2 and A 4 give A 7 and B 2, in order of
            // first appearance.
            get
            {
                List<Structurs.PositionCharge> chs = new List<Structurs.PositionCharge>();

                for (int i = 0; i < BelPosReferenzListe.Count; i++)
                {
                    BelegPositionReferenz bpr = BelPosReferenzListe[i];

                    //Referenzchargen gehen...
                    for (int k = 0; k < bpr.BelPosReferenzChListe.Count; k++)
                    {
                        BelegPositionReferenzCh bprc = bpr.BelPosReferenzChListe[k];

                        Structurs.PositionCharge ch;
                        ch = new Structurs.PositionCharge();
                        ch.Charge = bprc.Charge;
                        ch.Menge = bprc.Menge;

                        bool contains = false;
                        //wenn charge schon in liste vorhanden ist, dann Mengen zusammenfassen..
                        for (int j = 0; j < chs.Count; j++)
                        {
                            // Batch names are compared as exact strings, so differing case or
                            // spacing gives separate entries.
                            if (chs[j].Charge == bprc.Charge)
                            {
                                // The merged entry is read, changed and written back into the list
                                // slot, so the summed quantity ends up in the list itself.
                                Structurs.PositionCharge temp = chs[j];
                                temp.Menge = chs[j].Menge + bprc.Menge;
                                chs[j] = temp;
                                contains = true;
                                break;
                            }
                        }
                        //Wenn Charge in Liste noch nicht vorhanden ist, dann
                        //Charge zur Liste hinzufuegen..
                        if (!contains)
                            chs.Add(ch);
                    }
                }
                return chs;
            }
        }

        /// <summary>
        /// MDE-Sns aus Referenzliste zu SN-Liste zusammenfassen
        /// </summary>
        /// <remarks></remarks>
        public List<Structurs.Seriennummer> SeriennummernListe
        {
            // Builds a new list on every access from the serial numbers of all references,
            // skipping empty entries and keeping only the first occurrence of each number.
            get
            {
                List<Structurs.Seriennummer> sns = new List<Structurs.Seriennummer>();

                for (int i = 0; i < BelPosReferenzListe.Count; i++)
                {
                    BelegPositionReferenz bpr = BelPosReferenzListe[i];

                    for (int k = 0; k < bpr.BelPosReferenzSnListe.Count; k++)
                    {
                        BelegPositionReferenzSN referenzSn = bpr.BelPosReferenzSnListe[k];
                        // Empty serial numbers are left by SetReferenzes after a number was moved
                        // to another reference, so skipping them avoids counting it twice.
                        if (referenzSn.Seriennummer == string.Empty)
                            continue;

                        bool contains = false;
                        //wenn Sn schon in liste vorhanden ist, dann Mengen zusammenfassen..
                        for (int j = 0; j < sns.Count; j++)
                        {
                            if (sns[j].Sn == referenzSn.Seriennummer)
                            {
                                contains = true;
                                break;
                            }
                        }
                        //Wenn Sn in Liste noch nicht vorhanden ist, dann
                        //Sn zur Liste hinzufuegen..
                        if (!contains)
                        {
                            // Tag and expiry date come from the first reference entry that carried
                            // this number.
                            Structurs.Seriennummer sn;
                            sn = new Structurs.Seriennummer();
                            sn.Sn = referenzSn.Seriennummer;
                            sn.Tag = referenzSn.Tag;
                            sn.Verfallsdatum = referenzSn.Verfallsdatum;
                            sns.Add(sn);
                        }
                    }
                }
                return sns;
            }
        }

        /// <summary>
        /// MDE-VEs aus Referenzliste zu VE-Liste zusammenfassen
        /// </summary>
        /// <remarks></remarks>
        public List<Structurs.PositionVE> VersandeinheitenList
        {
            // Builds a new list on every access with one entry per pallet reference of every
            // reference; the same shipping unit can appear more than once.
            get
            {
                List<Structurs.PositionVE> ves = new List<Structurs.PositionVE>();

                for (int i = 0; i < BelPosReferenzListe.Count; i++)
                {
                    BelegPositionReferenz bpr = BelPosReferenzListe[i];

                    //Referenzpalettenliste  gehen...
                    for (int k = 0; k < bpr.BelPosReferenzPalettenList.Count; k++)
                    {
                        BelegPositionReferenzPal bprc = bpr.BelPosReferenzPalettenList[k];

                        Structurs.PositionVE ve;
                        ve = new Structurs.PositionVE();
                        ve.NVE = bprc.Versandeinheit;
                        ve.Menge = bprc.Menge;
                        ve.Lagerplatz = bprc.VeLagerPlatzID;
                        ve.Kurzbezeichnung = bprc.VeLagerPlatzIDKurzbezeichnung;
                        ves.Add(ve);
                    }
                }
                return ves;
            }
        }

        /// <summary>
        /// Charge aus PositionsListe als MdeActivityCharge zurückgeben
        /// </summary>
        /// <remarks></remarks>
        public List<belnetor.Mde.Activity.Domain.MdeActivityCharge> ActivityChargenListe
        {
            // Converts the merged batch list of ChargenListe into activity-domain batch objects,
            // one per distinct batch name.
            get
            {
                List<Structurs.PositionCharge> chargeListe = new List<Structurs.PositionCharge>();
                List<belnetor.Mde.Activity.Domain.MdeActivityCharge> activityCharges = new List<belnetor.Mde.Activity.Domain.MdeActivityCharge>();

                chargeListe = this.ChargenListe;
                for (int i = 0; i < chargeListe.Count; i++)
                {
                    belnetor.Mde.Activity.Domain.MdeActivityCharge charge = new  belnetor.Mde.Activity.Domain.MdeActivityCharge();
                    charge.charge = chargeListe[i].Charge;
                    charge.menge = chargeListe[i].Menge;

                    activityCharges.Add(charge);
                }

                return activityCharges;
            }
        }

        /// <summary>
        /// Prüft die Referenzpalette hat Colli oder nicht
        /// </summary>
        /// <remarks></remarks>
        public Boolean MitGrai
        {
            // True only when the first reference reports a colli count above 0; references beyond
            // the first are not looked at.
            get
            {
                bool mitGrai = false;
                // Without references there can be no collis, and reading element 0 below would
                // fail.
                if (BelPosReferenzListe.Count == 0)
                    return false;

                if (BelPosReferenzListe[0].GetColliAnzahl() > 0)
                    mitGrai = true;
                
                return mitGrai;
            }
        }
        #endregion

        #region Datenbankinteraktion

        #region LiveBelegPosition
        /// <summary>
        /// Löscht eine aktuelle Belegposition aus der Datenbank
        /// </summary>
        /// <remarks></remarks>
        public void DeleteLiveBelegPosition()
        {
            //Transaction starten
            SqlCeTransaction transaction = DBManager.LokaleVerbindung.BeginTransaction();


            // The delete covers this position and, recursively, all its sub-positions; it is then
            // committed unless the transaction's TrackingContext equals
            // DBManager.GetTransactionErrorNummer().
            string sql = GetSqlDeletePosition();
            DBManager.ExecuteNonQuery(sql);

            if (transaction.TrackingContext != DBManager.GetTransactionErrorNummer())
                transaction.Commit();
            else
                transaction.Rollback();
        }

        /// <summary>
        /// Returns one DELETE per position, separated by "; ", keyed by client, machine, session,
        /// document and position; sub-positions append their own statements recursively, including
        /// their sub-positions.
        /// </summary>
        public string GetSqlDeletePosition()
        {
            string sql;
            sql = "DELETE FROM abaMdeBelegePositionen WHERE Mandant = " + Mandant.ToString();
            sql += " AND MachineID = " + Tools.Str2Sql(MachineID, true);
            sql += " AND SessionID = " + SessionID.ToString();
            sql += " AND MdeBelID = " + MdeBelID.ToString();
            sql += " AND MdeBelPosID = " + MdeBelPosID.ToString() + "; ";

            for (int i = 0; i < BelPosSubPosListe.Count; i++)
            {
                BelegPosition subBelPos = BelPosSubPosListe[i];
                sql += subBelPos.GetSqlDeletePosition();
            }

            return sql;
        }

        /// <summary>
        /// Speichert eine aktuelle BelegPosition mir ReferenzBelegPosition in die Datenbank
        /// </summary>
        /// <remarks></remarks>
        public void SaveLiveBelegPosition()
        {
            //Transaction starten
            SqlCeTransaction transaction = DBManager.LokaleVerbindung.BeginTransaction();
         
            //alten Sätze löschen
            string sql = GetSqlDeletePosition();            

            // The delete is built from the current MdeBelPosID before Save draws a new one from
            // GetTan, so the previous rows are removed and replaced rather than left beside the
            // new ones.
            DBManager.ExecuteNonQuery(sql);

            //Speichern      
            // References are split over target-document positions only when there is a target document (as at the other callers).
            if (ParentBeleg.Sesion.Sollbeleg != null)
                SetReferenzes();
            // Inserts this position with its references, serial-number usages and sub-positions in
            // the transaction; errors are gathered in Beleg.BelegErrors rather than thrown.
            Save(transaction);

            // Commit or rollback depends solely on whether the transaction's TrackingContext
            // equals the error number reported by DBManager.
            if (transaction.TrackingContext != DBManager.GetTransactionErrorNummer())
                transaction.Commit();
            else
                transaction.Rollback();

        }
        #endregion
        /// <summary>
        /// Aktualisiert den Index der Belegposition
        /// </summary>
        /// <remarks></remarks>
        public void UpdateLiveBelegPositionIndex()
        {
            // Hands the position keys to the stored procedure abaMDEsp_setBelegLivePosiIndex,
            // outside any transaction.
            string sql = "EXEC [dbo].[abaMDEsp_setBelegLivePosiIndex] " + this.Mandant.ToString() + ", " + Tools.Str2Sql(MachineID, true) + ", " + this.SessionID.ToString() + ", " + this.MdeBelID.ToString() + ", " + this.MdeBelPosID.ToString();
            DBManager.ExecuteNonQuery(sql);
        }

        /// <summary>
        /// Aktualisiert eine BelegPosition in der Datenbank
        /// </summary>
        /// <remarks></remarks>
        /// <param name="t">Transaktion</param>
        public void Save(SqlCeTransaction t)
        {
            // Nothing is saved for a position that never ran InitBelegPosition, including its
            // sub-positions.
            if (!IsInitialize)
                return;

            // A non-saveable position without sub-positions writes nothing.
            if (!this.SaveZulassig && this.BelPosSubPosListe.Count == 0)
                return;

            // A non-saveable container position saves only its sub-positions, which then inherit
            // its SessionID and MdeBelID.
            if (!this.SaveZulassig && this.BelPosSubPosListe.Count > 0)
            {
                savePositionenSub(t);
                return;
            }

            // Resets the device idle timer, since saving counts as activity.
            Tools.SystemIdleTimerReset();

            // Session and document keys fall back to the parent document's values only when still
            // 0 here and the parent has non-zero values.
            if (SessionID == 0 && ParentBeleg != null && ParentBeleg.SessionID != 0)
                SessionID = ParentBeleg.SessionID;


            if (MdeBelID == 0 && ParentBeleg != null && ParentBeleg.MdeBelID != 0)
                MdeBelID = ParentBeleg.MdeBelID;

            // A new row key is drawn on every call, so calling Save twice without deleting first
            // produces two rows.
            MdeBelPosID = DBManager.GetTan("abaMdeBelegePositionen");
            // Links a sub-position to its parent row; this works because the parent's Save assigns
            // its own MdeBelPosID before it calls savePositionenSub.
            if (ParentPosition != null && ParentPosition.SaveZulassig && ParentPosition.MdeBelPosID != 0)
                MdeBelPosStID = ParentPosition.MdeBelPosID;


            // Duration in seconds; e.g. begin 10:00:00 and end 10:02:30 give 150. When either time
            // is unset the previous value is kept.
            if (MdeErfassungBeginn != default(DateTime) && MdeErfassungEnde != default(DateTime))
                MdeErfassungDauer = (decimal)((TimeSpan)(MdeErfassungEnde - MdeErfassungBeginn)).TotalSeconds;

            // Same calculation for the pause, only when both pause times are set.
            if (MdeErfassungPauseBeginn != default(DateTime) && MdeErfassungPauseEnde != default(DateTime))
                MdeErfassungPauseDauer = (decimal)((TimeSpan)(MdeErfassungPauseEnde - MdeErfassungPauseBeginn)).TotalSeconds;


            // A value of -1000 is stored as 0. LagerplatzID is reset through the property and
            // therefore propagates, while the next two are reset through their backing fields
            // without propagation.
            if (LagerplatzID == -1000)
                LagerplatzID = 0;
            if (ZielLPKennung == -1000)
                zielLPKennung = 0;
            if (HerkunftsLPKennung == -1000)
                herkunftsLPKennung = 0;


            // The machine ID written is always the configured one of this device, replacing any
            // value loaded with the position.
            MachineID = DBManager.Konfiguration.MachineID;
            
            //Abspeichern
            StringBuilder sql = new StringBuilder("INSERT INTO abaMdeBelegePositionen ");
            // Column list and VALUES list must stay in the same order; the user-field names are
            // appended last to the columns and their values last to the values, so both user-field
            // strings have to match each other.
            sql.Append(@"(Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex ");
            sql.Append(@", Bezeichnung1, Bezeichnung2, MengeArt");
            sql.Append(@", Artikelnummer, EANNummer, AuspraegungID, Menge,MengeBasis, Mengeneinheit, LagerplatzID");
            sql.Append(@", HerkunftsLPKennung,ZielLPKennung");
            sql.Append(@", Einzelpreis,Rabatt, Gesamtpreis, Nachweispflicht, Chargenpflicht, SollbelegBelPosId, PosType");
            sql.Append(@", Ladungstraeger,FarbeID,IstEinzelpreisManuell");
            sql.Append(@", StuecklistenTyp, MdeBelPosStID, MengeFaktor, IstErsatzartikel, PalettenEtikettAnzahl,MitUebernameInArtikelstamm,SollmengeHandelseinheitJePalette");
            sql.Append(@", MdeErfassungBeginn,MdeErfassungEnde,MdeErfassungDauer,MdeErfassungPauseBeginn,MdeErfassungPauseEnde,MdeErfassungPauseDauer,ZielSeriennummer");
            sql.Append(@", MengeBasisMin, MengeBasisMax, MengeUmrechnung, MengeNKS, MengeBasiseinheit, MengeBasisNKS, RowGuid");
            // User-field column names go after RowGuid, matching GetUserFieldsValues after NEWID()
            // below.
            sql.Append(this.UserFeldes.GetUserFieldsName);
            sql.Append(@") VALUES (");
            sql.Append(Mandant.ToString());
            sql.Append(@"," + Tools.Str2Sql(MachineID));
            sql.Append(@"," + SessionID.ToString());
            sql.Append(@"," + MdeBelID.ToString());
            sql.Append(@"," + MdeBelPosID.ToString());
            sql.Append(@"," + PosIndex.ToString());
            sql.Append(@"," + Tools.Str2Sql(Bezeichnung1, true));
            sql.Append(@"," + Tools.Str2Sql(Bezeichnung2, true));
            sql.Append(@"," + MengeArt);
            sql.Append(@"," + Tools.Str2Sql(Artikelnummer, true));
            sql.Append(@"," + Tools.Str2Sql(EANNummer, true));
            sql.Append(@"," + AuspraegungID.ToString());
            // Decimal values pass through ToString and Tools.Decimal2SqlString before they enter
            // the statement text.
            sql.Append(@"," + Tools.Decimal2SqlString(Menge.ToString()));
            sql.Append(@"," + Tools.Decimal2SqlString(MengeBasis.ToString()));
            sql.Append(@"," + Tools.Str2Sql(Mengeneinheit, true));
            sql.Append(@"," + LagerplatzID.ToString());
            sql.Append(@"," + HerkunftsLPKennung.ToString());
            sql.Append(@"," + ZielLPKennung.ToString());
            // Unit price and discount keep their null state in the database instead of being
            // stored as 0.
            if (Einzelpreis != null)
                sql.Append(@"," + Tools.Decimal2SqlString(Einzelpreis.Value.ToString()));
            else
                sql.Append(@",NULL");

            if (Rabatt != null)
                sql.Append(@"," + Tools.Decimal2SqlString(Rabatt.Value.ToString()));
            else
                sql.Append(@",NULL");
            sql.Append(@"," + Tools.Decimal2SqlString(Gesamtpreis.ToString()));
            sql.Append(@"," + Nachweispflicht.ToString());
            sql.Append(@"," + Chargenpflicht.ToString());
            // The next columns store 0 or an empty string as NULL: SollbelegBelPosId,
            // Ladungstraeger, FarbeID, StuecklistenTyp and MdeBelPosStID.
            sql.Append(@"," + (SollbelegBelPosId != 0 ? SollbelegBelPosId.ToString() : "NULL"));
            sql.Append(@"," + PosType.ToString());
            sql.Append(@"," + (Ladungstraeger != string.Empty  ? Tools.Str2Sql(Ladungstraeger) : "NULL"));
            sql.Append(@"," + (FarbeID != 0 ? FarbeID.ToString() : "NULL"));
            sql.Append(@"," + Tools.BoolToKHKbool(IstEinzelpreisManuell));
            sql.Append(@"," + (StuecklistenTyp != 0 ? StuecklistenTyp.ToString() : "NULL"));
            sql.Append(@"," + (MdeBelPosStID != 0 ? MdeBelPosStID.ToString() : "NULL"));
            sql.Append(@"," + Tools.Decimal2SqlString(MengeFaktor.ToString()));
            sql.Append(@"," + Tools.BoolToKHKbool(IstErsatzartikel));
            sql.Append(@"," + (PalettenEtikettAnzahl != null ? PalettenEtikettAnzahl.ToString() : "NULL"));
            // The nullable boolean is written as NULL when unset, otherwise in the KHK boolean
            // form.
            sql.Append(@"," + (MitUebernameInArtikelstamm != null ?  Tools.BoolToKHKbool(MitUebernameInArtikelstamm).ToString() : "NULL"));
            sql.Append(@"," + (SollmengeHandelseinheitJePalette != null ? Tools.Decimal2SqlString(SollmengeHandelseinheitJePalette.ToString()) : "NULL"));
            // Timestamps are formatted with the fixed en-US provider and format "d", independent
            // of the device culture.
            sql.Append(@"," + Tools.DateTime2SQl(MdeErfassungBeginn, "d", _dateFormat, true));
            sql.Append(@"," + Tools.DateTime2SQl(MdeErfassungEnde, "d", _dateFormat, true));
            sql.Append(@"," + Tools.Decimal2SqlString(MdeErfassungDauer.ToString()));
            sql.Append(@"," + Tools.DateTime2SQl(MdeErfassungPauseBeginn, "d", _dateFormat, true));
            sql.Append(@"," + Tools.DateTime2SQl(MdeErfassungPauseEnde, "d", _dateFormat, true));
            sql.Append(@"," + Tools.Decimal2SqlString(MdeErfassungPauseDauer.ToString()));
            sql.Append(@"," + (ZielSeriennummer != string.Empty ? Tools.Str2Sql(ZielSeriennummer) : "NULL"));
            sql.Append(@"," + (MengeBasisMin != 0 ? Tools.Decimal2SqlString(MengeBasisMin.ToString()) : "NULL"));
            sql.Append(@"," + (MengeBasisMax != 0 ? Tools.Decimal2SqlString(MengeBasisMax.ToString()) : "NULL"));
            // The stored conversion factor wins; only when it is 0 is the factor derived from
            // MengeBasis / Menge, or 1 if either is 0.
            if (MengeUmrechnung != 0)
                sql.Append(@"," + Tools.Decimal2SqlString(MengeUmrechnung.ToString()));
            else
                sql.Append(@"," + Tools.Decimal2SqlString(MengeUmrechnung2Save.ToString()));
            sql.Append(@"," + MengeNKS);
            sql.Append(@"," + Tools.Str2Sql(MengeBasiseinheit,true)); 
            sql.Append(@"," + MengeBasisNKS);
            // RowGuid is generated by the database.
            sql.Append(@",NEWID()");
            sql.Append(this.UserFeldes.GetUserFieldsValues);
            sql.Append(@")");

            // Once the transaction is marked as failed, the INSERT is only logged, not executed;
            // the later steps still run.
            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
            {
                int saveResult;
                saveResult = DBManager.ExecuteNonQuery(sql.ToString(), t);
                // An affected-row result of -1 counts as failure: the message is logged and added
                // to the static Beleg.BelegErrors list.
                if (saveResult == -1)
                {
                    string fehlerMeldung = this.getFehlerMeldung();
                    Log.AddLine(fehlerMeldung);
                    Beleg.BelegErrors.Add(fehlerMeldung);
                }
            }
            else
                Log.AddLine(sql.ToString());

            // Clears the builder before the dependent updates run.
            sql.Length = 0;
            sql = null;

            // Pallet inventory ID, pallet quantity and article storage place are updated after the
            // insert, regardless of whether the insert succeeded.
            SetPalettenInventurID(t);

            //Palettenposition ändern
            SetPalettenMenge(t);
            // Writes ZielLPKennung into the article master data when the document type allows
            // master data changes.
            SetArtikelLagerplatz(t);


            // References receive this position's new keys before they are saved, so this step must
            // stay after the GetTan call above.
            if (this.BelPosReferenzListe != null && this.BelPosReferenzListe.Count > 0)
            {
                for (int i = 0; i < this.BelPosReferenzListe.Count; i++)
                {
                    BelegPositionReferenz bpr = BelPosReferenzListe[i];
                    bpr.SessionID = this.SessionID;
                    bpr.MdeBelID = this.MdeBelID;
                    bpr.MdeBelPosID = this.MdeBelPosID;
                    bpr.Save(t);
                }
            }

            if (SeriennummernWareneinsatzList != null && SeriennummernWareneinsatzList.Count > 0)
            {
                for (int i = 0; i < SeriennummernWareneinsatzList.Count; i++)
                {
                    // Serial-number usages are saved in list order within the same transaction.
                    SeriennummernWareneinsatzList[i].Save(t);
                }
            }

            // Saveable positions store their sub-positions after their own row, so the
            // sub-positions can read this position's new MdeBelPosID.
            if (this.SaveZulassig && this.BelPosSubPosListe.Count > 0)
                this.savePositionenSub(t);
 
        }

        /// <summary>
        /// Saves each sub-position after giving it this position's session and document keys;
        /// saveable sub-positions also get the next document-wide PosIndex and, when the session
        /// has a target document, their references are split by SetReferenzes first.
        /// </summary>
        private void savePositionenSub(SqlCeTransaction t)
        {
            for (int i = 0; i < this.BelPosSubPosListe.Count; i++)
            {
                BelegPosition belPos = this.BelPosSubPosListe[i];
                belPos.SessionID = this.SessionID;
                belPos.MdeBelID  = this.MdeBelID;
                
                if (belPos.SaveZulassig)
                {
                    // Pre-increment of the static Beleg.PosIndex; e.g. 7 becomes 8 and 8 is
                    // assigned.
                    belPos.PosIndex = ++Beleg.PosIndex;                    
                }
                if(ParentBeleg.Sesion.Sollbeleg != null && belPos.SaveZulassig)
                   belPos.SetReferenzes();

                else if(ParentBeleg.Sesion.Sollbeleg != null && ParentBeleg.Sesion.Sollbeleg.IstSammelbeleg && belPos.SaveZulassig)
                   belPos.SetReferenzes();

                // Each sub-position's own Save handles its own sub-positions recursively.
                belPos.Save(t);             

            }
        }

        /// <summary>
        /// Copies the storage place into the source place for positions that are not
        /// bill-of-material components, then repeats this for every saveable sub-position; backing
        /// fields are written, so nothing is propagated.
        /// </summary>
        public void CopyLagerplatzIDInHerkunftsLPKennung()
        {
            if (this.StuecklistenTyp == 0)
                this.herkunftsLPKennung = this.lagerplatzID;

            if (this.BelPosSubPosListe != null)
            {
                for (int i = 0; i < this.BelPosSubPosListe.Count; i++)
                {
                    if (this.BelPosSubPosListe[i].SaveZulassig == true)
                    {
                        this.BelPosSubPosListe[i].CopyLagerplatzIDInHerkunftsLPKennung();
                    }
                }
            }
        }

        /// <summary>
        /// Collects messages 5077 (with this PosIndex) and 5078 (with "Position") into an
        /// ErrorCollection and throws it, so every call ends with that exception.
        /// </summary>
        private void Fehlerbehandlung()
        {
            // fuer Fehlerbehandlung
            string message;
            ErrorCollection errorCol = new ErrorCollection();

            message = belnetor.MDE.Device.App.Messages.MeldungString(5077);
            errorCol.AddErr(5077, false, message, "", PosIndex.ToString());

            message = belnetor.MDE.Device.App.Messages.MeldungString(5078);
            message = message.Replace("{0}", "Position");
            errorCol.AddErr(5078, false, message, "", "");

            throw errorCol;
          
        }

        /// <summary>
        /// Builds the text for a failed insert; the returned text is message 5078 with its {0}
        /// placeholder replaced by "Position".
        /// </summary>
        private string getFehlerMeldung()
        {
            string message;

            message = belnetor.MDE.Device.App.Messages.MeldungString(5077);
            message = message.Replace("{0}", (Index + 1).ToString());

            message = belnetor.MDE.Device.App.Messages.MeldungString(5078);
            message = message.Replace("{0}", "Position");

            return message;
        }

       /// <summary>
        /// Setzt Referenzpositionen in BelegPosition
        /// </summary>
        /// <remarks></remarks>
        internal void SetReferenzes()
        {
            // Distributes this position's quantity over the open target-document references found
            // by the session: each pass takes one open reference, creates a new reference with the
            // assigned portion and moves matching batches, pallets, collis and serial numbers from
            // the first reference (the pool) into it.
            decimal len;  
            decimal lenBasis;
            decimal newMenge;
            decimal newBasisMenge;
            int mdeBelPosStId;
            int vorPosId;
            short lenBasisNKS;
            // lastRefBelPosID remembers the target reference used in the previous pass, so
            // leftover quantity can be merged into it when no open reference remains.
            int refBelID = 0; int lastRefBelPosID = 0;
            string referenznummer = "";
            string refTyp = "";


            // len and lenBasis hold the quantity still to distribute, in entry unit and base unit.
            len = this.Menge;
            lenBasis = this.MengeBasis;


            // Shipping sales documents and document types with their own reference assignment are
            // not split here.
            if (this.Belegart.IstVersandVK)
                return;

            if (this.Belegart.MitPositionReferenzZuordnung == true)
                return;

            int referenzBelPosId = 0;
            int referenzBelPosStId = 0;
            // When the position is tied to a target position, its keys restrict the search for
            // open references to that position.
            if (this.ReferenzBelegPositionSoll != null)
            {
                referenzBelPosId   = this.ReferenzBelegPositionSoll.MdeBelPosID;
                referenzBelPosStId = this.ReferenzBelegPositionSoll.MdeBelPosStID;
            }

            // Loops while base quantity remains; each pass either assigns a portion or returns.
            while (lenBasis > 0)
            {

                // Asks the session for the next open target reference matching article, variant,
                // unit, conversion, colour, price and BOM type, and receives its open quantity in
                // both units plus the keys of the target position and reference.
                ParentBeleg.Sesion.GetOffenePositionsReferenz(referenzBelPosId, Artikelnummer, AuspraegungID, this.MengeArt, Mengeneinheit, MengeUmrechnung, this.FarbeID, this.Einzelpreis.GetValueOrDefault(), this.StuecklistenTyp, referenzBelPosStId, out vorPosId, out mdeBelPosStId, out newMenge, out newBasisMenge, out lenBasisNKS, out refBelID, out referenznummer, out refTyp);

                // Nothing open any more: the quantity not yet assigned is folded into the
                // reference used last, then the method returns without the final FillIstMenge
                // calls below.
                if (newBasisMenge <= 0)
                {
                    if (lastRefBelPosID != 0)
                        this.MergeBelegpositionReferenzes(lastRefBelPosID, 0);

                    return;
                }


                decimal mengeDz;
                decimal mengeDzBasis;

                // The portion is the smaller of remaining and open quantity; e.g. 10 remaining
                // against 6 open takes 6, leaving 4, and the next pass with 8 open takes the
                // remaining 4.
                if (lenBasis > newBasisMenge)
                {
                    mengeDz = newMenge;
                    mengeDzBasis = newBasisMenge;
                }
                else
                {
                    mengeDz = len;
                    mengeDzBasis = lenBasis;
                }

                // Walks the rows of the target document's position table and materialises each
                // position to find the one whose MdeBelPosID equals the returned vorPosId.
                for (int i = 0; i < this.ParentBeleg.Sesion.Sollbeleg.dtBelegePositionen.Rows.Count; i++)
                {
                    BelegPosition tempBelPos = this.ParentBeleg.Sesion.Sollbeleg.GetBelegPosition(i);
            
                    if (tempBelPos.MdeBelPosID == vorPosId)
                    {
                        for (int k = 0; k < tempBelPos.BelPosReferenzListe.Count; k++)
                        {
                            BelegPositionReferenz bpr = tempBelPos.BelPosReferenzListe[k];

                            // Within that target position, the reference matching the returned
                            // reference key supplies cost centre, cost unit, previous position and
                            // reference type for the new reference.
                            if (bpr.ReferenzBelPosID == mdeBelPosStId)
                            {

                                // The new reference starts with processed quantity 0 and is
                                // saveable; the target reference's type and ID then overwrite the
                                // values passed in.
                                BelegPositionReferenz neueBpr = InitBelegPositionReferenz(mdeBelPosStId, mengeDz, mengeDzBasis, 0, bpr.VorPosID, bpr.Kostenstelle, bpr.Kostentraeger, refBelID, referenznummer, refTyp, bpr.ReferenzBelPosStID, true);
                                neueBpr.ReferenzTyp = bpr.ReferenzTyp;
                                neueBpr.ReferenzBelID = bpr.ReferenzBelID;
                              

                                //Korrektur
                                BelegPositionReferenz firstBpr = BelPosReferenzListe[0];
                                // The first reference acts as the pool: the portion is subtracted
                                // from it, and once its base quantity reaches 0 or less it is no
                                // longer saved.
                                firstBpr.Menge -= mengeDz;
                                firstBpr.MengeBasis -= mengeDzBasis;
                                if (firstBpr.MengeBasis <= 0)
                                    firstBpr.SaveZulassig = false;

                                // Batch quantities are moved in base units: batches of the pool
                                // are consumed in list order until the portion is used up.
                                Decimal mengeChDz = mengeDzBasis;
                                for (int c = 0; c < firstBpr.BelPosReferenzChListe.Count; c++)
                                {

                                    BelegPositionReferenzCh firstBprCh = firstBpr.BelPosReferenzChListe[c];                                   

                                    // Stops once the portion is fully covered; empty pool batches
                                    // are skipped.
                                    if (mengeChDz <= 0)
                                        break;

                                    if (firstBprCh.Menge <= 0)
                                        continue;

                                    BelegPositionReferenzCh spaceChargeMenge = null;
                                    
                                    // The batch covers the rest of the portion: only that rest is
                                    // moved; e.g. portion 5 and batches A 3, B 4 move A 3
                                    // completely, then B 2, leaving B 1 in the pool.
                                    if (mengeChDz <= firstBprCh.Menge )
                                    {
                                        spaceChargeMenge = neueBpr.NewBelPosRefCh(mdeBelPosStId, 0, firstBprCh.Charge, firstBprCh.ChargeExtern, mengeChDz, firstBprCh.Verfallsdatum, firstBprCh.Freigabestatus, neueBpr.ReferenzBelPosStID, true);
                                        firstBprCh.Menge -= mengeChDz;
                                        mengeChDz -= mengeChDz;
                                    }
                                    else if (mengeChDz > firstBprCh.Menge)
                                    {
                                        // The batch is smaller than the rest: it is moved whole
                                        // and the rest of the portion carries on to the next
                                        // batch.
                                        spaceChargeMenge = neueBpr.NewBelPosRefCh(mdeBelPosStId, 0, firstBprCh.Charge, firstBprCh.ChargeExtern, firstBprCh.Menge, firstBprCh.Verfallsdatum, firstBprCh.Freigabestatus, neueBpr.ReferenzBelPosStID, true);
                                        mengeChDz -= firstBprCh.Menge;
                                        firstBprCh.Menge -= firstBprCh.Menge;
                                    }
                                    //Analysen setzen
                                    for (int ca = 0; ca < firstBprCh.BelegPositionReferenzChAnalysenList.Count; ca++)
                                    {
                                        // Every analysis value of the source batch is copied onto
                                        // the new batch entry.
                                        BelegPositionReferenzChAnalysen analyse = firstBprCh.BelegPositionReferenzChAnalysenList[ca];
                                        spaceChargeMenge.NewBelPosRefChAnalysen(analyse.MerkmalID, analyse.Bezeichnung, analyse.SollwertNum, analyse.ToleranzAbsolutMinNum, analyse.ToleranzAbsolutMaxNum, analyse.Nks, analyse.IstwertNum);
                                    }
                                }


                                // Pallets are moved with the portion in both units;
                                // mengeVeDzBasisSave separately limits how much colli quantity is
                                // moved.
                                Decimal mengeVeDz = mengeDz;
                                Decimal mengeVeDzBasis = mengeDzBasis;
                                Decimal mengeVeDzBasisSave = mengeDzBasis;

                                for (int v = 0; v < firstBpr.BelPosReferenzPalettenList.Count; v++)
                                {

                                    BelegPositionReferenzPal firstBprPal = firstBpr.BelPosReferenzPalettenList[v];                                    

                                    // Stops when the portion is covered; pallets already emptied
                                    // are skipped.
                                    if (mengeVeDzBasis <= 0)
                                        break;

                                    if (firstBprPal.MengeBasis <= 0)
                                        continue;

                                    BelegPositionReferenzPal spaceReferenzPosPal = null;

                                    // The pallet covers the rest: that rest is moved in both units
                                    // and deducted from the pool pallet.
                                    if (mengeVeDzBasis <= firstBprPal.MengeBasis)
                                    {
                                        spaceReferenzPosPal = neueBpr.NewPaletteRefPos(0, firstBprPal.Versandeinheit, firstBprPal.StID, firstBprPal.ReferenzStID, mengeVeDz, mengeVeDzBasis, neueBpr.ReferenzBelPosStID, true);

                                        firstBprPal.Menge -= mengeVeDz;
                                        firstBprPal.MengeBasis -= mengeVeDzBasis;
                                        mengeVeDz -= mengeVeDz;
                                        mengeVeDzBasis -= mengeVeDzBasis; 
                                    }
                                    else if (mengeVeDzBasis > firstBprPal.MengeBasis)
                                    {
                                        // The pallet is smaller than the rest: it is moved whole
                                        // and emptied in the pool.
                                        spaceReferenzPosPal = neueBpr.NewPaletteRefPos(0, firstBprPal.Versandeinheit, firstBprPal.StID, firstBprPal.ReferenzStID, firstBprPal.Menge, firstBprPal.MengeBasis, firstBprPal.ReferenzBelPosStID, true);

                                        mengeVeDz -= firstBprPal.Menge;
                                        mengeVeDzBasis -= firstBprPal.MengeBasis;
                                        firstBprPal.Menge -= firstBprPal.Menge;
                                        firstBprPal.MengeBasis -= firstBprPal.MengeBasis;
                                        
                                    }

                                    // Every still-saveable colli of a touched pallet is moved
                                    // whole and then marked as not saveable in the pool, until the
                                    // moved colli quantity reaches the portion.
                                    for (int cv = 0; firstBprPal.PalettenReferenzCollisList.Count > cv; cv++)
                                    {
                                        BelegPositionReferenzPalColli firstBprPalColli = firstBprPal.PalettenReferenzCollisList[cv];                                        

                                        if (mengeVeDzBasisSave <= 0)
                                            break;

                                        if (firstBprPalColli.SaveZulassig)
                                        {
                                            spaceReferenzPosPal.NewPalettePosRefColli(0, 0, firstBprPalColli.Menge, firstBprPalColli.GRAI);
                                            mengeVeDzBasisSave -= firstBprPalColli.Menge;
                                            firstBprPalColli.SaveZulassig = false;
                                        }
                                    }

                                    
                                    
                                }

                                // Serial numbers are counted as one unit each against the
                                // entry-unit portion; e.g. a portion of 3 moves at most three
                                // numbers.
                                Decimal SnDz = mengeDz;
                                for (int s = 0; s < firstBpr.BelPosReferenzSnListe.Count; s++)
                                {
                                    if (SnDz <= 0)
                                        break;

                                    BelegPositionReferenzSN firstBprSn = firstBpr.BelPosReferenzSnListe[s];

                                    // Numbers already moved are blanked and therefore skipped
                                    // here.
                                    if (!string.IsNullOrEmpty(firstBprSn.Seriennummer))
                                    {
                                        // A number is moved only if the target reference lists it
                                        // with the same reference key; when the target's serial
                                        // list is empty the flag stays true and the number is
                                        // moved without a match.
                                        bool found = true;
                                        for (int v = 0; v < bpr.BelPosReferenzSnListe.Count; v++)
                                        {
                                            found = true;
                                            if (bpr.BelPosReferenzSnListe[v].ReferenzBelPosID != mdeBelPosStId)
                                                found = false;
                                            if (bpr.BelPosReferenzSnListe[v].Seriennummer != firstBprSn.Seriennummer)
                                                found = false;
                                            if (found)
                                                break;
                                        }

                                        if (found)
                                        {
                                            neueBpr.NewBelPosRefSN(0, firstBprSn.Seriennummer, firstBprSn.Tag, firstBprSn.Verfallsdatum, neueBpr.ReferenzBelPosStID);
                                            SnDz -= 1;
                                            // Blanking the number in the pool marks it as moved,
                                            // so SeriennummernListe and later passes skip it.
                                            firstBprSn.Seriennummer = "";   
                                        }
                                        
                                    }
                                }

                                // The remaining quantity shrinks only after a matching target
                                // reference was found and a portion assigned.
                                len -= mengeDz;
                                lenBasis -= mengeDzBasis;
                                break;
                            }
                        }
                        // Remembered for the merge when no further open reference is found.
                        lastRefBelPosID = mdeBelPosStId;
                        break;
                    }
                }

                // Refreshes the target document's actual quantity for this position after each
                // portion, before the next lookup.
                this.ParentBeleg.Sesion.Sollbeleg.FillIstMenge(this);
            }

            //Wenn für die Verarbeitungsmenge eine Referenzen gibt, muss diese noch gesetzt werden.
            this.ParentBeleg.Sesion.Sollbeleg.FillIstMenge(this);
            // Records this position in the target document's list of calculated positions.
            this.ParentBeleg.Sesion.Sollbeleg.MerkenBerechnenePosition(this);
           
            
        }

        /// <summary>
        /// Stores the shipping unit and year this position was scanned with and copies them onto
        /// the first pallet reference of the first reference, when both exist.
        /// </summary>
        internal void SetGescanntVersandeinheit(Int16 gescanntMitBelegjahr, Int64 gescanntMitVersandeinheit)
        {
            this.GescanntMitBelegjahr = gescanntMitBelegjahr;
            this.GescanntMitVersandeinheit = gescanntMitVersandeinheit;

            //Wenn Position Referenz auf Palettenversand hatt, dann wird die Referenzpalette ebenfalls leergeräumt
            if (this.BelPosReferenzListe.Count > 0)
            {
                BelegPositionReferenz bpr = BelPosReferenzListe[0];

                    if (bpr.BelPosReferenzPalettenList.Count > 0)
                    {
                        BelegPositionReferenzPal bprp = bpr.BelPosReferenzPalettenList[0];
                        bprp.GescanntMitBelegjahr = gescanntMitBelegjahr;
                        bprp.GescanntMitVersandeinheit = gescanntMitVersandeinheit;
                    }                    
            }
        }

        /// <summary>
        /// Prüft die Nachweispflicht (Chargen und Seriennummern), ob die Positionsmenge
        /// mit der Referenzmenge übereinstimmt
        /// </summary>
        /// <remarks></remarks>
        internal Boolean PruefenNachweispflichtMenge(ref string fehlertext, int posIndex)
        {
            // Returns false and appends a line to fehlertext when batch or serial quantities do
            // not match the position quantity; only document types with proof duty are checked.
            Boolean result = true;

            if (this.Belegart.MitNachweispflicht)
            {
                decimal chMenge;
                BelegPositionReferenz bpr;

                // Batch check for Chargenpflicht 3, or for Chargenpflicht 1 on sales documents
                // (the && binds before the ||); the first reference must exist.
                if (this.Chargenpflicht == 3 || this.Belegart.IstVKBeleg && this.Chargenpflicht == 1)
                {
                    decimal chargeMenge = 0;
                    bpr = this.BelPosReferenzListe[0];

                    foreach (BelegPositionReferenzCh bprCh in bpr.BelPosReferenzChListe)
                    {
                        chargeMenge += bprCh.Menge;
                    }

                    if (this.ParentBeleg.Belegart.IstSollBeleg && this.ReferenzBelegPositionSoll != null)
                    {
                        // Expected batch quantity in base units: with a target reference Menge
                        // times its conversion rounded to its base decimals, e.g. 4 × 12.5 = 50;
                        // otherwise GetBasisMenge rounded to the article's base decimals.
                        chMenge = Menge * this.ReferenzBelegPositionSoll.MengeUmrechnung;
                        chMenge = decimal.Round(chMenge, ReferenzBelegPositionSoll.MengeBasisNKS);
                    }
                    else
                    {
                        chMenge = this.GetBasisMenge(Menge);
                        chMenge = decimal.Round(chMenge, this.Artikel.DezimalstellenBasis);
                    }

                    // A mismatch counts only when at least one batch is recorded; no batches at
                    // all passes this check.
                    if (bpr.BelPosReferenzChListe.Count > 0 &&  chMenge != chargeMenge)
                    {
                        // The message shows the position number 1-based.
                        fehlertext += "Chargen oder Menge in Pos. " + (++posIndex).ToString() + " falsch\n";
                        result = false;
                    }
                }

                // Serial check for Nachweispflicht 3, or 1 on sales documents: Menge must equal
                // the number of serial entries of the first reference; e.g. Menge 3 with two
                // entries fails.
                if (this.Nachweispflicht == 3 || this.Belegart.IstVKBeleg && this.Nachweispflicht == 1)
                {
                    bpr = this.BelPosReferenzListe[0];
                    if (this.Menge != bpr.BelPosReferenzSnListe.Count)
                    {
                        fehlertext += "SN-Anzahl in Pos. " + (++posIndex).ToString() + " falsch\n";
                        result = false;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Checks the entered quantity against the stock of the single batch on the position's
        /// storage place; outMenge returns a reduced quantity in the entry unit when the user
        /// accepts the available stock, otherwise 0.
        /// </summary>
        public bool PruefenChargeLagerBestand(decimal inputMenge, out decimal outMenge)
        {
            bool result = true;
            outMenge = 0;

            // Offline devices skip the check and report success; each following guard also returns
            // true when its condition rules the check out.
            if (!this.DBManager.Konfiguration.Settings.Online)
                return result;

            //Lagerbestand Prüfen nicht aktiv
            if (this.ParentBeleg.Belegart.IstLagerbestandPruefen == 0)
                return result;

            if (this.Artikel == null)
                return result;

            if (this.Artikel.IsInitialize == false)
                return result;

            if (this.Artikel.Lagerfuehrung == false)
                return result;

            // Only articles with Chargenpflicht 3 are checked.
            if (this.Artikel.Chargenpflicht != 3)
                return result;

            if (this.LagerplatzID == 0 && HerkunftsLPKennung == 0)
                return result;

            // Incoming documents (Bestandswirkung 1) are not checked.
            if (this.ParentBeleg.Belegart.Bestandswirkung == 1)
                return result;

            // A zero input returns here, which also keeps the division by inputMenge below safe.
            if (inputMenge == 0)
                return result;

            if (this.BelPosReferenzListe.Count == 0)
                return result;

            BelegPositionReferenz bpr = BelPosReferenzListe[0];

            if (bpr.BelPosReferenzChListe.Count == 0)
                return result;

            // The check applies only when the first reference carries exactly one batch.
            if (bpr.BelPosReferenzChListe.Count > 1)
                return result;


            DataTable dtLagerBestand = null;
            // Stock rows are loaded once per article and cached on it; the storage place is
            // LagerplatzID if set, else HerkunftsLPKennung.
            if (this.Artikel.ArtikelLagerplatzbestaendeChargen == null)
            {
                int lagerplatz = 0;
                if (LagerplatzID > 0)
                    lagerplatz = this.LagerplatzID;
                else if (HerkunftsLPKennung > 0)
                    lagerplatz = this.HerkunftsLPKennung;

                // Shows the wait cursor during the load and restores the previous one afterwards.
                Cursor oldCursor = Cursor.Current;
                Cursor.Current = Cursors.WaitCursor;
                this.Artikel.GetLagerBestandChargen(lagerplatz);
                Cursor.Current = oldCursor;
            }

            // No stock data means no check.
            if (this.Artikel.ArtikelLagerplatzbestaendeChargen == null)
                return result;

            dtLagerBestand = this.Artikel.ArtikelLagerplatzbestaendeChargen;

            // The input is converted to base units because the stock rows are compared in base
            // units.
            decimal eingabeMengeBasis = this.GetBasisMenge(inputMenge);

            // Factor to convert back; e.g. input 2 with base 24 gives 12.
            decimal umrechungFaktor = eingabeMengeBasis / inputMenge;
            
            decimal newMenge = 0;

            for(int i = 0; i < bpr.BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh bprCh = bpr.BelPosReferenzChListe[i];
                result = this.pruefenChargeLagerBestand(bprCh.Charge, eingabeMengeBasis, dtLagerBestand, out newMenge);
            }

            if (result)
            {
                if (newMenge > 0)
                {
                    // A stock-limited base quantity is converted back into the entry unit; e.g. 18
                    // base units with factor 12 give 1.5.
                    outMenge = newMenge / umrechungFaktor;
                }
            }
             
            
            return result;
        }


        /// <summary>
        /// Sums the Menge column of all stock rows with the given batch name and compares it with
        /// the requested base quantity according to IstLagerbestandPruefen; newMenge is set only
        /// when the user accepts the available stock.
        /// </summary>
        private bool pruefenChargeLagerBestand(string charge, decimal menge, DataTable dtLagerBestand, out decimal newMenge)
        {
            bool retVal = true;
            newMenge = 0;
            decimal chargenMenge = 0;

            for(int i = 0; i < dtLagerBestand.Rows.Count; i++)
            {
                DataRow dr = dtLagerBestand.Rows[i];
                // Batch names from the table are trimmed before the exact comparison; the passed
                // name is not.
                string tempCharge = dr["Charge"].ToString().Trim();
                tempCharge = tempCharge.Trim();
                if(tempCharge != charge)
                    continue;

                // The Menge column must hold decimal values for this cast.
                chargenMenge += (decimal)dr["Menge"];
            }
 

            // Mode 1 asks the user: with no stock the answer decides success; with too little
            // stock a Yes caps the quantity at the available stock, while a No still returns true
            // with newMenge 0.
            if (this.ParentBeleg.Belegart.IstLagerbestandPruefen == 1)
            {
                if (chargenMenge <= 0)
                {
                    if (Messages.ZeigeMeldung(5338, charge, (chargenMenge - menge).ToString("G0"), menge.ToString("G0")) != DialogResult.Yes)
                    { retVal = false; }

                    return retVal;
                }

                if (menge > chargenMenge)
                {
                    // E.g. 30 requested with 18 in stock shows a difference of -12 and, on Yes,
                    // returns newMenge 18.
                    if (Messages.ZeigeMeldung(5337, charge, (chargenMenge - menge).ToString("G0"), chargenMenge.ToString("G0")) == DialogResult.Yes)
                    {
                        newMenge = chargenMenge;
                        return retVal;
                    }
                }
            }
            else if (this.ParentBeleg.Belegart.IstLagerbestandPruefen == 3)
            {
                // Mode 3 blocks: no stock or too little stock shows the message and returns false
                // without a choice.
                if (chargenMenge <= 0 || menge > chargenMenge)
                {
                    Messages.ZeigeMeldung(5339, charge, (chargenMenge - menge).ToString("G0"));
                    retVal = false;
                }
            }

            return retVal;
        }
        #endregion

        #region Validierung
        /// <summary>
        /// Prüft den eingegebenen Lagerplatz
        /// </summary>
        /// <param name="fehlerText">Fehlertext</param>
        /// <param name="positionIndex">Positionsindex</param>
        /// <remarks></remarks>
        internal bool PruefenLagerPlatzInPos(ref string fehlerText, int positionIndex)
        {
            #region Erfolgsvariablen
            //Lagerplatz ist vorhanden
            Boolean retVal = true;

            //Positionstyp beachten...
            if (this.ParentBeleg == null)
                return retVal;

            // The check is skipped and passes when the parent document or either document type is
            // missing.
            if (this.Belegart == null)
                return retVal;

            if (this.ParentBeleg.Belegart == null)
                return retVal;

            // Appends a trace of the decisions taken to Log.Line; it is cleared again at each
            // later return.
            Log.Line += "\nBelegposition.ValidateLagerPlatzInPos(ref string fehlerText,int positionIndex) ";

            #endregion

            //Wenn Lagerposition im Stammartikel fehlt, dann keine Prüfung auf Erfassung der Zielposition, da der Bestand keine Info Lagerpositionierung beinhalten muß.
            var lagerfuehrung = true;
            // Lagerfuehrung of an initialised article decides whether the required place is
            // checked for sales, purchase, order-planning and inventory documents; otherwise stock
            // management is assumed.
            Log.Line += "\nif (this.Artikel != null && this.Artikel.IsInitialize) ";
            if (this.Artikel != null && this.Artikel.IsInitialize)
                lagerfuehrung = this.Artikel.Lagerfuehrung;


            Log.Line += "\nif (this.ParentBeleg.Belegart.NichtVorhandenePalettenZulaessig && this.Typ == Enumerations.PositionTyp.Palette) ";
            // A pallet position whose pallet could not be loaded passes when the document type
            // allows pallets that do not exist.
            if (ParentBeleg.Belegart.NichtVorhandenePalettenZulaessig && Typ == Enumerations.PositionTyp.Palette)
            {
                Log.Line += "\nif (this.Palette != null && !this.Palette.IsInitialize) ";
                if (this.Palette != null && !this.Palette.IsInitialize)
                {
                    Log.Method = "";
                    Log.Line = "";
                    return retVal;
                }
            }

            //VK
            Log.Line += "\nif (this.Belegart.IstVKBeleg) ";
            // Picking documents are tested before sales documents, so they always require the
            // source place, whatever the article's stock management.
            if (this.Belegart.IstKommissionierung)
            {
                Log.Line += "\nelse if (this.Belegart.IstKommissionierung) ";
                                 retVal = this.istLagerplatzEingegeben(LagerPlatz.HerkunftsLPKennung, positionIndex, ref fehlerText);
            }
            else if (this.Belegart.IstVKBeleg)
            {
                //wenn Lagerposition im Stammartikel fehlt, dann keine Prüfung auf Erfassung der Zielposition
                if (lagerfuehrung == false)
                {
                    Log.Method = "";
                    Log.Line = "";
                    return retVal;
                }

                // Sales documents require LagerplatzID for stock-managed articles.
                retVal = this.istLagerplatzEingegeben(LagerPlatz.LagerplatzID, positionIndex, ref fehlerText);
            }

            //EK
            else if (this.Belegart.IstEKBeleg)
            {
                Log.Line += "\nelse if (this.Belegart.IstEKBeleg) ";
                if (lagerfuehrung == false)
                {
                    Log.Method = "";
                    Log.Line = "";
                    return retVal;
                }

                // Collective purchase documents do not require a storage place on the position.
                if (!this.Belegart.IstSammelbeleg)
                    retVal = this.istLagerplatzEingegeben(LagerPlatz.LagerplatzID, positionIndex, ref fehlerText);
            }

            //Bestelldispo
            else if (this.Belegart.IstBestelldispo)
            {
                Log.Line += "\nelse if (this.Belegart.IstBestelldispo) ";
                if (lagerfuehrung == false)
                {
                    Log.Method = "";
                    Log.Line = "";
                    return retVal;
                }

                retVal = this.istLagerplatzEingegeben(LagerPlatz.LagerplatzID, positionIndex, ref fehlerText);
            }

            //Inventur
            else if (this.Belegart.IstInventur)
            {
                Log.Line += "\nelse if (this.Belegart.IstInventur) ";
                if (lagerfuehrung == false)
                {
                    Log.Method = "";
                    Log.Line = "";
                    return retVal;
                }

                retVal = this.istLagerplatzEingegeben(LagerPlatz.LagerplatzID, positionIndex, ref fehlerText);
            }

            //Lagerbewegung
            else if (this.Belegart.IstLagerbewegung)
            {
                // Stock movements ignore the article's stock management. Transfers require the
                // source place in collective documents with Bestandswirkung 1 or -1 and in other
                // documents only with Bestandswirkung 0; plain movements are handled below.
                Log.Line += "\nelse if (this.Belegart.IstLagerbewegung) ";
                //Umbuchung
                if (this.Belegart.IstLagerUmbuchung)
                {
                    //Sammelbeleg
                    if (this.Belegart.IstSammelbeleg)
                    {
                        //Abbuchung: HerkunftsLagerplatz
                        if (this.Belegart.Bestandswirkung == 1)
                            retVal = this.istLagerplatzEingegeben(LagerPlatz.HerkunftsLPKennung, positionIndex, ref fehlerText);
                        //Zubuchung: alle Lagerplatze
                        else if (this.Belegart.Bestandswirkung == -1)
                            retVal = this.istLagerplatzEingegeben(LagerPlatz.HerkunftsLPKennung, positionIndex, ref fehlerText);
                    }
                    else //kein Sammelbeleg
                    {
                        //Bestandswirkung Neutral: beide LP-Kennungen
                        if (this.Belegart.Bestandswirkung == 0)
                            retVal = this.istLagerplatzEingegeben(LagerPlatz.HerkunftsLPKennung, positionIndex, ref fehlerText);
                    }
                } //end_if Umbuchung
                else //keine Umbuchung
                {
                    // Non-transfer movements require the target place for incoming non-collective
                    // documents and the source place for outgoing ones.
                    if (this.Belegart.Bestandswirkung == 1 && !this.Belegart.IstSammelbeleg)
                        retVal = this.istLagerplatzEingegeben(LagerPlatz.ZielLPKennung, positionIndex, ref fehlerText);
                    else if (this.Belegart.Bestandswirkung == -1)
                        retVal = this.istLagerplatzEingegeben(LagerPlatz.HerkunftsLPKennung, positionIndex, ref fehlerText);
                }
            }
            Log.Method = "";
            Log.Line = "";
            return retVal;
        }

        /// <summary>
        /// Prüft die eingegebene LagerplatzkennungZielLagerPlatz
        /// </summary>
        /// <param name="belegart">Belegart</param>
        /// <param name="status">Lagerplatzkontrolle</param>
        /// <remarks></remarks>
        internal Boolean PruefenLagerPlatzInPosFuerInventur(Beleg beleg, ref string fehlerText, Tools tools)
        {
            // Applies only to inventory documents with recipient for positions with a shipping
            // unit; other positions pass.
            Boolean retVal = true;
            if (beleg.Belegart.IstInventur && beleg.Belegart.MitEmpfaenger && this.NVE != 0)
            {

                // A missing inventory document fails the check with message 5051 replacing
                // fehlerText.
                if (beleg.KHKIVBeleg == null)
                {
                    fehlerText = belnetor.MDE.Device.App.Messages.MeldungString(5051);
                    return false;
                }

                // The storage place must be one of the places of the inventory count list.
                retVal = ParentBeleg.KHKIVBeleg.IstLagerInIVLagerplatzeExistiert(LagerplatzID);
                if (!retVal)
                { // wenn der LP nicht in den IV-Lagen vorhanden ist, Fehlertext ausgeben
                    // The text is appended with the place in {0} and the count list in {1}.
                    fehlerText += belnetor.MDE.Device.App.Messages.MeldungString(5052);
                    fehlerText = fehlerText.Replace("{0}", this.LagerplatzID.ToString());
                    fehlerText = fehlerText.Replace("{1}", beleg.KHKIVBeleg.Zaehlliste);
                    retVal = false;
                }
            }

            return retVal;

        }

        /// <summary>
        /// Returns true only when check 1041 is configured for this document type, the place is
        /// occupied by another pallet and the check is not a warning; a warning shows a message box
        /// and returns false.
        /// </summary>
        internal Boolean IstLagerPlatzBelegt(int LpID, ref string Meldungtext)
        {
            bool result = false;

            // When check 1041 is not configured at all, a message is shown and the place counts as
            // free.
            if (!this.Belegart.Pruefungen.Pruefung(1041).Exist)
            {
                Messages.ZeigeMeldung(5032, 1041.ToString());
                return result;
            }

            if (this.Belegart.Pruefungen.Pruefung(1041).IsBelegKennzeichenExist(this.Belegart.Kennzeichen) && this.IstLagerPlatzBesetz(LpID))
            {
                // The message text is filled whenever the place is occupied, also in the warning
                // case.
                Meldungtext = this.Belegart.Pruefungen.Pruefung(1041).MeldungText.ToString();
                Meldungtext = Tools.Replace(Meldungtext, LpID.ToString());
                if (this.Belegart.Pruefungen.Pruefung(1041).IstWarnung)
                {
                    MessageBox.Show(Meldungtext, _Tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                }
                else
                {
                    result = true;
                }
            }
            return result;
        }

        /// <summary>
        /// Setzen der Nachweispflicht
        /// - wird in die Position geschrieben
        /// </summary>
        public void SetNachweispflicht()
        {
            // Sales documents get Nachweispflicht 3; all other document types get 1.
            if (ParentBeleg.Belegart.IstVKBeleg)
                Nachweispflicht = 3;
            else if (ParentBeleg.Belegart.IstLagerbewegung)
                Nachweispflicht = 1;
            else
                Nachweispflicht = 1;
        }

        /// <summary>
        /// Diese Funktion rechnet die Menge mit Hilfe des Faktors
        /// UmrechnungsfaktorVPVK um
        /// und gibt die ermittelte Basismenge zurück
        ///
        /// (Vkme, Vp, Lagereinheit -> Basismenge)
        ///
        /// Menge      : 2 Palette
        /// UmrVkme    : 20 Vkme je Palette
        /// UmrVp      : 2 Ve je Palette
        /// UmrBasis   : 5 Artikel je Vkme
        ///
        /// Args: 20,2,5,
        /// Return Val: 100,
        /// Resultat: Man bekommt
        /// 100 Artikel der Basisme und
        ///</summary>
        /// <param name="Menge"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        internal decimal GetBasisMenge(decimal Menge)
        {
            // Converts a quantity in this position's MengeArt into base units. Returns the input
            // unchanged when no initialised article exists or MengeArt is 0; unknown MengeArt
            // values give 0.
            decimal mengeUmrechnung = 0;
            decimal umrVP = 0;
            decimal umrLME = 0;

            if (this.Artikel == null)
                return Menge;

            if (!this.Artikel.IsInitialize)
                return Menge;

            if (this.MengeArt == 0) //Basismengeneinheit
                return Menge;

            //Umrechnungsfaktoren prüfen
            if (this.Artikel.UmrechnungsfaktorVK == 0)
                mengeUmrechnung = 1;
            else
                mengeUmrechnung = this.Artikel.UmrechnungsfaktorVK;

            // Each conversion factor of 0 is treated as 1, so a missing factor leaves the quantity
            // unscaled.
            if (this.Artikel.UmrechnungsfaktorVPVK == 0)
                umrVP = 1;
            else
                umrVP = this.Artikel.UmrechnungsfaktorVPVK;

            if (this.Artikel.UmrechnungsFaktorLME == 0)
                umrLME = 1;
            else
                umrLME = this.Artikel.UmrechnungsFaktorLME;

            // MengeArt 1 multiplies by the VK factor, or on purchase documents with a supplier row
            // by its UmrechnungsfaktorEK, which counts as 1 when NULL.
            if (this.MengeArt == 1) //Handeleseinheit
            {
                decimal umrEk = mengeUmrechnung;

                if (this.Belegart.IstEKBeleg && this.Artikel.ArtikelLieferant != null && this.Artikel.ArtikelLieferant.drArtikelLieferant != null)
                {
                    umrEk = this.Artikel.ArtikelLieferant.drArtikelLieferant.IsNull("UmrechnungsfaktorEK") ? 1 : (decimal)this.Artikel.ArtikelLieferant.drArtikelLieferant["UmrechnungsfaktorEK"];
                }

                Menge *= umrEk;

            }
            else if (this.MengeArt == 2) //Verbrauchereinheit
                Menge = Menge * umrVP * mengeUmrechnung;
            else if (this.MengeArt == 3) //Lagereinheit
                Menge = Menge * umrLME;
            else
                Menge = 0;

            // E.g. MengeArt 2, quantity 3, VP factor 4 and VK factor 6 give 72, rounded to the
            // article's base decimals.
            Menge = decimal.Round(Menge, this.Artikel.DezimalstellenBasis);
            return Menge;

        }

        /// <summary>
        /// Same conversion as GetBasisMenge(decimal) but for an explicit unit instead of the
        /// position's MengeArt.
        /// </summary>
        internal decimal GetBasisMenge(decimal Menge, Enumerations.MDEMengeArten mengeArt)
        {
            decimal mengeUmrechnung = 0;
            decimal umrVP = 0;
            decimal umrLME = 0;

            if (this.Artikel == null)
                return Menge;

            if (!this.Artikel.IsInitialize)
                return Menge;

            if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtBasis) //Basismengeneinheit
                return Menge;

            //Umrechnungsfaktoren prüfen
            if (this.Artikel.UmrechnungsfaktorVK == 0)
                mengeUmrechnung = 1;
            else
                mengeUmrechnung = this.Artikel.UmrechnungsfaktorVK;

            if (this.Artikel.UmrechnungsfaktorVPVK == 0)
                umrVP = 1;
            else
                umrVP = this.Artikel.UmrechnungsfaktorVPVK;

            if (this.Artikel.UmrechnungsFaktorLME == 0)
                umrLME = 1;
            else
                umrLME = this.Artikel.UmrechnungsFaktorLME;

            if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtVK) //Handeleseinheit
            {
                decimal umrEk = mengeUmrechnung;

                if (this.Belegart.IstEKBeleg && this.Artikel.ArtikelLieferant != null && this.Artikel.ArtikelLieferant.drArtikelLieferant != null)
                {
                    umrEk = this.Artikel.ArtikelLieferant.drArtikelLieferant.IsNull("UmrechnungsfaktorEK") ? 1 : (decimal)this.Artikel.ArtikelLieferant.drArtikelLieferant["UmrechnungsfaktorEK"];
                }

                Menge *= umrEk;

            }
            else if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtVP) //Verbrauchereinheit
                Menge = Menge * umrVP * mengeUmrechnung;
            else if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtLager) //Lagereinheit
                Menge = Menge * umrLME;
            else
                Menge = 0;

            Menge = decimal.Round(Menge, this.Artikel.DezimalstellenBasis);
            return Menge;

        }

        /// <summary>
        /// Diese Funktion rechnet die Menge mit Hilfe des Faktors
        /// UmrechnungsfaktorVPVK
        /// und gibt die ermittelte Menge zurück
        ///
        /// (basis -> Vkme, Vp, Lagereinheit)
        ///
        /// basisMenge      : 200 basismenge
        /// UmrVkme    : 20 Vkme je Palette
        /// UmrVp      : 2 Ve je Palette
        /// UmrBasis   : 5 Artikel je Vkme
        ///
        /// Args: 200,2,5,
        /// Return Val:
        ///    2 ,wenn mat die Menge in Palette haben will
        ///    20 ,wenn mat die Menge in Vkme  haben will
        /// Resultat: Man bekommt
        /// 2 Paletten der Basisme und
        /// </summary>
        /// <param name="basisMenge"></param>
        /// <param name="mengeArt"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        internal decimal GetMenge(decimal basisMenge, Enumerations.MDEMengeArten mengeArt)
        {
            // Inverse of GetBasisMenge: converts base units into the requested unit. Returns 0,
            // not the input, when no initialised article exists; the supplier's
            // UmrechnungsfaktorEK is not used in this direction.
            decimal mengeUmrechnung = 0;
            decimal umrVP = 0;
            decimal umrLME = 0;

            if (this.Artikel == null)
                return 0;

            if (!this.Artikel.IsInitialize)
                return 0;

            //Umrechnungsfaktoren prüfen
            if (this.Artikel.UmrechnungsfaktorVK == 0)
                mengeUmrechnung = 1;
            else
                mengeUmrechnung = this.Artikel.UmrechnungsfaktorVK;

            if (this.Artikel.UmrechnungsfaktorVPVK == 0)
                umrVP = 1;
            else
                umrVP = this.Artikel.UmrechnungsfaktorVPVK;

            if (this.Artikel.UmrechnungsFaktorLME == 0)
                umrLME = 1;
            else
                umrLME = this.Artikel.UmrechnungsFaktorLME;

            decimal menge = 0;
            // E.g. 200 base units with VK factor 20 give 10 VK units; with VP factor 2 as well
            // they give 5 VP units.
            if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtVK) //Vkme
                menge = basisMenge / mengeUmrechnung;
            else if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtVP) //Verbrauchereinheit
                menge = basisMenge / (umrVP * mengeUmrechnung);
            else if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtLager) //Lagereinheit
                menge = basisMenge / (umrLME);
            else if (mengeArt == Enumerations.MDEMengeArten.MDEMengeArtBasis) //Basismengeneinheit
                menge = basisMenge;
            else
                menge = 0;

            // Rounded to the article's base decimals, not to MengeNKS.
            menge = decimal.Round(menge, this.Artikel.DezimalstellenBasis);

            return menge;
        }

        #region PositionDetail abfragen
         
        /// <summary>
        /// Prüft ob Positionsdetails zum Beleg ausgefüllt werden müssen
        /// </summary>
        /// <param name="newMenge"></param>
        /// <param name="newMengeBasis"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public bool ShowDetailsForm(decimal newMenge, decimal newMengeBasis)
        {
            // Decides whether the batch or serial dialog must open for a pending quantity change;
            // the first reference must exist.
            bool result = false;

            //Prüfen, ob denn eine Position zugeordnet werden ist.
            BelegPositionReferenz bpr = BelPosReferenzListe[0];
            // Nothing entered and nothing recorded on the first reference: no dialog.
            if (newMenge == 0 && bpr.Menge == 0 && bpr.GetChargenMenge() == 0)
                return false;


            //wenn in der Belergart keine Nachweispflicht abgefragt wird, wird die Mehtode verlassen
            if (!ParentBeleg.Belegart.MitNachweispflicht)
            {
                result = false;
               return result;
            }
           
            // For purchase, order-planning, movement, inventory and special documents, a Cancel in
            // the last dialog with still no serial numbers (Nachweispflicht 1) or batches
            // (Chargenpflicht 1) keeps the dialog closed.
            if (this.ParentBeleg.Belegart.IstEKBeleg || 
                   this.ParentBeleg.Belegart.IstBestelldispo  || 
                    this.ParentBeleg.Belegart.IstLagerbewegung  || 
                    this.ParentBeleg.Belegart.IstInventur || 
                    this.ParentBeleg.Belegart.IstSonderBeleg)
            {
                //Wenn Seriennummerpflicht mit Sammelseriennummern abgefragt wird
                //und der Benutzer in dem Position-Details-Formular auf Übernehmen geklickt hat
                //und trotzdem keine SeriennummernListe erkannt wurde, dann wird zugelassen, dass auf die positionsdetails
                //weiterhin geöffnet wird.
                if (this.Nachweispflicht == 1 && bpr.GetSeriennummerAnzahl() == 0 && ((this.ShowDetailsFormDialogResult == DialogResult.Cancel)))
                {
                    return false;
                }

                //Wenn Chargenpflicht mit Sammelchargen abgefragt wird
                //und der Benutzer in dem Position-Details-Formular auf Übernehmen geklickt hat
                //und trotzdem keine ChargenListe erkannt wurde, dann wird zugelassen, dass auf die positionsdetails
                //weiterhin geöffnet wird.
                if (this.Chargenpflicht == 1 && bpr.GetChargenMenge() == 0 && ((this.ShowDetailsFormDialogResult == DialogResult.Cancel)))
                {
                    return false;
                }

            }
      

            // Any batch duty opens the dialog when the new base quantity differs from the batch
            // total, or always when the document type uses the manual batch dialog.
            if(Chargenpflicht != 0)
            {
                if (newMengeBasis != bpr.GetChargenMenge())
                        result = true;
                if(ParentBeleg.Belegart.MitManuelleChargenAuswahlDialog)
                    result = true;
            }


            // Any serial duty opens the dialog when the new quantity differs from the number of
            // serial numbers.
            if(Nachweispflicht != 0)
            {
                if(newMenge != bpr.GetSeriennummerAnzahl())
                        result = true;
            }

            return result;
        }

        /// <summary>
        /// Shows the memo dialog only if the user field USER_MdeMemo exists. MitDialogPositionMemo
        /// 1 or 2 shows the confirm image, 3 or 4 makes the memo read-only; on OK the trimmed text
        /// is stored back.
        /// </summary>
        public void OpenMemoDialog()
        {
            if (!UserFeldes.Contains("USER_MdeMemo"))
                return;
            frmMemo f = new frmMemo();
            f.lblInfo.Text = this.Artikelnummer + "  " + this.Bezeichnung1;
            f.imgOK.Visible = false;
            if (this.ParentBeleg.Belegart.MitDialogPositionMemo == 1 || this.ParentBeleg.Belegart.MitDialogPositionMemo == 2)
                f.imgOK.Visible = true;
            if (this.ParentBeleg.Belegart.MitDialogPositionMemo == 3 || this.ParentBeleg.Belegart.MitDialogPositionMemo == 4)
                f.txtMemo.ReadOnly = true;

            f.txtMemo.Text = this.UserFeldes.GetValue("USER_MdeMemo", false).ToString();

            f.ShowDialog();

            if (f.DialogResult == DialogResult.OK)
            {
                this.UserFeldes.SetValue("USER_MdeMemo", f.txtMemo.Text.Trim());
            }

        }

        /// <summary>
        /// Accepts any shipping unit when the position has no pallet references, otherwise only one
        /// listed on a pallet reference.
        /// </summary>
        public bool ValidateVersandeinheitForSollVersandeinheit(long nve)
        {
            if (this.VersandeinheitenList == null)
                return true;

            if (this.VersandeinheitenList.Count == 0)
                return true;

            bool retVal = false;

            // Each access to VersandeinheitenList rebuilds the list from the references.
            for (int i = 0; i < VersandeinheitenList.Count; i++)
            {
                if (VersandeinheitenList[i].NVE == nve)
                {
                    retVal = true;
                    break;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Lists the target shipping units with quantity and storage place in a read-only selection
        /// dialog; returns without a dialog when there are none.
        /// </summary>
        public void OpenVeSollForm()
        {
            List<Structurs.PositionVE> ves = this.VersandeinheitenList;
            if (ves.Count == 0)
                return;

            belnetor.MDE.Device.App.frmAuswahl f = new belnetor.MDE.Device.App.frmAuswahl();

            f.Text = "Soll VE";
            f.lstView.View = View.Details;
            f.lstView.CheckBoxes = false;
            f.lstView.FullRowSelect = true;

            // The desktop platform uses the form's font size, all others a fixed 11.25 point bold
            // font.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                f.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", f.Font.Size, System.Drawing.FontStyle.Bold);
            }
            else
            {
                f.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold);
            }

            ColumnHeader colNr = new ColumnHeader();
            colNr.Text = Strings.String("*", 284).String;
            colNr.TextAlign = HorizontalAlignment.Left;

            // A width of -2 sizes the column to its header text in Windows Forms list views.
            colNr.Width = -2;

            f.lstView.Columns.Add(colNr);

            ColumnHeader colNrMenge = new ColumnHeader();
            colNrMenge.Text = Strings.String("*", 60).String;
            colNrMenge.TextAlign = HorizontalAlignment.Left;

            colNrMenge.Width = -2;
            f.lstView.Columns.Add(colNrMenge);

            ColumnHeader colLagerplatz = new ColumnHeader();
            colLagerplatz.Text = Strings.String("*", 11).String;
            colLagerplatz.TextAlign = HorizontalAlignment.Left;

            colLagerplatz.Width = -2;
            f.lstView.Columns.Add(colLagerplatz);

            ColumnHeader colLagerbezeichnung = new ColumnHeader();
            colLagerbezeichnung.Text = Strings.String("*", 281).String;
            colLagerbezeichnung.TextAlign = HorizontalAlignment.Left;

            colLagerbezeichnung.Width = -2;
            f.lstView.Columns.Add(colLagerbezeichnung);
            

            for (int i = 0; i < ves.Count; i++)
            {
                ListViewItem li = new ListViewItem();
                li.Text = ves[i].NVE.ToString();
                li.SubItems.Add(ves[i].Menge.ToString("G0"));
                li.SubItems.Add(ves[i].Lagerplatz.ToString());
                li.SubItems.Add(ves[i].Kurzbezeichnung);
                f.lstView.Items.Add(li);
            }

            Cursor.Current = Cursors.Default;

            f.ShowDialog();


        }

        /// <summary>
        /// Same decision as the two-argument overload but for the current Menge and MengeBasis and
        /// without the manual batch dialog rule; missing document, document type or references give
        /// false, and exceptions are logged and give false.
        /// </summary>
        public bool ShowDetailsForm()
        {
            bool result = false;
            //wenn in der Belergart keine Nachweispflicht abgefragt wird, wird die Mehtode verlassen
            if (ParentBeleg == null)
                return result;

            if (BelPosReferenzListe == null)
                return result;

            if (BelPosReferenzListe.Count == 0)
                return result;

            if (ParentBeleg.Belegart == null)
                return result;

            try
            {

         
                //Prüfen, ob denn eine Position zugeordnet werden ist.
                BelegPositionReferenz bpr = BelPosReferenzListe[0];
                if (!ParentBeleg.Belegart.MitNachweispflicht)
                {
                    result = false;
                    return result;
                }

                if (this.ParentBeleg.Belegart.IstEKBeleg ||
                       this.ParentBeleg.Belegart.IstBestelldispo ||
                        this.ParentBeleg.Belegart.IstLagerbewegung ||
                        this.ParentBeleg.Belegart.IstInventur ||
                        this.ParentBeleg.Belegart.IstSonderBeleg)
                {
                    //Wenn Seriennummerpflicht mit Sammelseriennummern abgefragt wird
                    //und der Benutzer in dem Position-Details-Formular auf Übernehmen geklickt hat
                    //und trotzdem keine SeriennummernListe erkannt wurde, dann wird zugelassen, dass auf die positionsdetails
                    //weiterhin geöffnet wird.
                    if (this.Nachweispflicht == 1 && bpr.GetSeriennummerAnzahl() == 0 && ((this.ShowDetailsFormDialogResult == DialogResult.Cancel)))
                    {
                        return false;
                    }

                    //Wenn Chargenpflicht mit Sammelchargen abgefragt wird
                    //und der Benutzer in dem Position-Details-Formular auf Übernehmen geklickt hat
                    //und trotzdem keine ChargenListe erkannt wurde, dann wird zugelassen, dass auf die positionsdetails
                    //weiterhin geöffnet wird.
                    if (this.Chargenpflicht == 1 && bpr.GetChargenMenge() == 0 && ((this.ShowDetailsFormDialogResult == DialogResult.Cancel)))
                    {
                        return false;
                    }

                }


                if (Chargenpflicht != 0)
                {
                    // Batch duty requires the base quantity to equal the batch total of the first
                    // reference.
                    if (MengeBasis != bpr.GetChargenMenge())
                        result = true;
                }

                if (Nachweispflicht != 0)
                {
                    if (Menge != bpr.GetSeriennummerAnzahl())
                        result = true;
                }

                return result;
            }
            catch(Exception ex)
            {
                Log.Save("BelegPosition.ShowDetailsForm()\n " + ex.Message + "\n" + ex.StackTrace);
                result = false;
            }

            return result;
        }


        /// <summary>
        /// Reports whether a new quantity requires proof data to be entered again. Document types
        /// without proof duty always give false, even when the quantity changed; the first
        /// reference must exist.
        /// </summary>
        public bool IstMengeGeandert(decimal menge)
        {
            bool retVal = false;

            if (Menge != menge)
                retVal = true;

            //Prüfen, ob denn eine Position zugeordnet werden ist.
            BelegPositionReferenz bpr = BelPosReferenzListe[0];
            if (!ParentBeleg.Belegart.MitNachweispflicht)
                return false;

            decimal mengeBasis = this.GetBasisMenge(menge);

            // For purchase, order-planning, movement, inventory and special documents, a
            // collective batch or serial duty with nothing recorded yet always counts as changed.
            if (this.ParentBeleg.Belegart.IstEKBeleg ||
                   this.ParentBeleg.Belegart.IstBestelldispo ||
                    this.ParentBeleg.Belegart.IstLagerbewegung ||
                    this.ParentBeleg.Belegart.IstInventur ||
                    this.ParentBeleg.Belegart.IstSonderBeleg)
            {
                //Wenn Chargenpflicht mit Sammelchargen abgefragt wird
                //und der Benutzer in dem Position-Details-Formular auf Übernehmen geklickt hat
                //und trotzdem keine ChargenListe erkannt wurde, dann wird zugelassen, dass auf die positionsdetails
                //weiterhin geöffnet wird.
                if (this.Chargenpflicht == 1 && bpr.GetChargenMenge() == 0 )
                {
                    retVal = true;
                }

                //Wenn Seriennummerpflicht mit Sammelseriennummern abgefragt wird
                //und der Benutzer in dem Position-Details-Formular auf Übernehmen geklickt hat
                //und trotzdem keine SeriennummernListe erkannt wurde, dann wird zugelassen, dass auf die positionsdetails
                //weiterhin geöffnet wird.
                if (this.Nachweispflicht == 1 && bpr.GetSeriennummerAnzahl() == 0)
                {
                    retVal = true;
                }
            }


            // Strict duties (value 3) compare the new quantity with the recorded batch total in
            // base units and with the serial count.
            if (Chargenpflicht == 3)
            {
                if (mengeBasis != bpr.GetChargenMenge())
                    retVal = true;
            }

            if (Nachweispflicht == 3)
            {
                if (menge != bpr.GetSeriennummerAnzahl())
                    retVal = true;
            }

            return retVal;
        }

        /// <summary>
        /// True only when the first reference has collis and the given quantity differs from its
        /// colli quantity.
        /// </summary>
        public bool IstMengeGraiGeandert(decimal menge)
        {
            bool retVal = false;
            BelegPositionReferenz bpr = BelPosReferenzListe[0];

            if (MitGrai)
            {
                if (menge != bpr.GetColliMenge())
                    retVal = true;
            }


            return retVal;
        }

        /// <summary>
        /// True when any reference has the given previous-position ID.
        /// </summary>
        public bool IstVorPosIDExist(int vorPosID)
        {
            bool retVal = false;

            for (int i = 0; i < this.BelPosReferenzListe.Count; i++)
            {
                BelegPositionReferenz bpr = this.BelPosReferenzListe[i];
                if (bpr.VorPosID == vorPosID)
                {
                    retVal = true;
                    break;
                }
            }

            return retVal;

        }
        /// <summary>
        /// Öffnet die Dialogmaske für das Zuordnen/ändern der Chargen
        /// </summary>
        /// <returns></returns>
        public DialogResult OpenBelegpositionChargeForm()
        {
            // Opens the batch dialog only for a position with references and an initialised
            // article; otherwise returns Abort.
            if (this.BelPosReferenzListe.Count == 0)
                return DialogResult.Abort;


            if (this.Artikel == null)
                return DialogResult.Abort;

            if (this.Artikel.IsInitialize == false)
                return DialogResult.Abort;

            openBelegpositionChargeExternForm();
            return ShowDetailsFormDialogResult;
        
        }

        /// <summary>
        /// Öffnet die Dialogmaske für das Zuordnen/ändern der Chargen, die wir bekommen
        /// </summary>
        /// <returns></returns>
        public DialogResult openBelegpositionChargeExternForm()
        {
            // Shows the batch dialog for the first reference and stores its result in
            // ShowDetailsFormDialogResult; DoEvents lets the screen repaint after the dialog is
            // disposed.
            if (this.BelPosReferenzListe.Count == 0)
                return DialogResult.Abort;

            BelegPositionReferenz bpr = BelPosReferenzListe[0];

            Cursor.Current = Cursors.WaitCursor;

            frmBelPosChargenExtern chargeForm = new frmBelPosChargenExtern(bpr, DBManager, _Mandant);

            Cursor.Current = Cursors.Default;

            ShowDetailsFormDialogResult = chargeForm.ShowDialog();
            chargeForm.Dispose();
            chargeForm = null;
            System.Windows.Forms.Application.DoEvents();
            return ShowDetailsFormDialogResult;

        }

        /// <summary>
        /// Öffnet die Dialogmaske für das Ändern der VK-Preise
        /// </summary>
        /// <returns></returns>
        public DialogResult OpenBelegpositionVKPreise(System.Drawing.Point formLocation, Structurs.ArtikelVKEinzelpreis vkp, Structurs.ArtikelVKRabattsatz vkr)
        {


            // Shows the current VK price and discount next to editable fields; the dialog reopens
            // until the entries parse or the user leaves without OK.
            frmPositionVKPreise f = new frmPositionVKPreise();

            f.lblVKPreis.Text = vkp.Einzelpreis.ToString();
            f.lblRabatt.Text = vkr.Rabattsatz.ToString();
            f.txtEinzelpreis.Text = this.Einzelpreis == null ? "" : this.Einzelpreis.Value.ToString();
            f.txtRabatt.Text = this.Rabatt == null ? "" : this.Rabatt.Value.ToString();

            short result;
            // The takeover checkbox appears only when the user field
            // USER_IstEinzelpreisUebernahmeInStandard exists and is pre-checked from its KHK
            // boolean value.
            if (this.UserFeldes.Contains("USER_IstEinzelpreisUebernahmeInStandard"))
            {
                f.chkUebernahmeinstandard.Visible = true;
                result = Int16.Parse(UserFeldes.GetValue("USER_IstEinzelpreisUebernahmeInStandard", false).ToString());
                if (Tools.KHKBooleanToBool(result))
                    f.chkUebernahmeinstandard.Checked = true;
            }
            else
            {
                f.chkUebernahmeinstandard.Visible = false;
            }

   
            bool err = false;
            decimal epreis;
            decimal rabatt;

            do
            {
                err = false;
                f.ShowDialog();
                if (f.DialogResult == DialogResult.OK)
                {
                    
                    try
                    {
                        // An empty field sets the value to null; a parse error shows message 407
                        // and reopens the dialog, keeping any value already assigned before the
                        // error.
                        if(f.txtEinzelpreis.Text != string.Empty)
                        {
                            epreis = Decimal.Parse(Tools.ChangeDecimalSeparator(f.txtEinzelpreis.Text.Trim()));
                            this.Einzelpreis = epreis;
                        }
                        else
                               this.Einzelpreis = null;


                        if (f.txtRabatt.Text != string.Empty)
                        {
                            rabatt = Decimal.Parse(Tools.ChangeDecimalSeparator(f.txtRabatt.Text.Trim()));
                            this.Rabatt = rabatt;
                        }
                        else
                            this.Rabatt = null;

                        // A checked box stores -1 in the user field; an unchecked box leaves the
                        // field unchanged.
                        if (f.chkUebernahmeinstandard.Checked)
                            this.UserFeldes.SetValue("USER_IstEinzelpreisUebernahmeInStandard", -1);


                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                        err = true;
                    }

                }
    
            } while (err);

            return f.DialogResult;
        }

        /// <summary>
        /// Returns an empty price structure; the same holds for VKRabattsatzAnfordern.
        /// </summary>
        public Structurs.ArtikelVKEinzelpreis VKPreisAnfordern()
        {
            return  new Structurs.ArtikelVKEinzelpreis();  
        }

        public Structurs.ArtikelVKRabattsatz VKRabattsatzAnfordern()
        {
            return new Structurs.ArtikelVKRabattsatz(); 

        }




        /// <summary>
        /// Opens the serial dialog with stock display when online, stock checking is enabled,
        /// Nachweispflicht is 3 and the document is neutral or outgoing; otherwise the plain serial
        /// dialog. The result is stored in ShowDetailsFormDialogResult.
        /// </summary>
        public DialogResult OpenBelegpositionSeriennummerForm()
        {
            Cursor.Current = Cursors.WaitCursor;
            if (this.DBManager.Konfiguration.Settings.Online && ParentBeleg.Belegart.IstLagerbestandPruefen > 0 && this.Nachweispflicht == 3)
            {
                if (ParentBeleg.Belegart.Bestandswirkung == 0 || ParentBeleg.Belegart.Bestandswirkung == -1)
                {
                    frmBelPosSeriennrMitLagerBestand posSnform = new frmBelPosSeriennrMitLagerBestand(ParentBeleg, this, this.DBManager);
                    Cursor.Current = Cursors.Default;
                    posSnform.ShowDialog();
                    DialogResult result2 = posSnform.DialogResult;
                    posSnform.Dispose();
                    posSnform = null;
                    ShowDetailsFormDialogResult = result2;
                    return result2;
                }
            }

            frmBelPosSeriennr posSnform2 = new frmBelPosSeriennr(ParentBeleg, this, this.DBManager);
            Cursor.Current = Cursors.Default;
            posSnform2.ShowDialog();
            DialogResult result = posSnform2.DialogResult;
            posSnform2.Dispose();
            posSnform2 = null;
            ShowDetailsFormDialogResult = result;
            return result;
        }

        /// <summary>
        /// Looks for a usable batch with an earlier expiry date than a batch on this position.
        /// charge returns the batch being checked when one is found, but also holds the last batch
        /// examined when none is.
        /// </summary>
        internal Boolean IstAltereChargeExist(out string charge, DataTable dtChargenVerfalsdatum)
        {
            bool result = false;
            charge = "";
            if (!IsInitialize)
                return result;

            if (this.Artikel == null)
                return result;

            if (this.Artikel.IsInitialize == false)
                return result;

            if (dtChargenVerfalsdatum == null)
                return result;

            // Storage places to ignore come from the document type; null means none are excluded.
            DataTable dtLagerplaetze = this.getAusgeschlosseneLagerPlaetze();
            
            for (int i = 0; i < BelPosReferenzListe.Count; i++)
            {
                BelegPositionReferenz bpr = BelPosReferenzListe[i];



                for (int ii = 0; ii < bpr.BelPosReferenzChListe.Count; ii++)
                {
                    DateTime verfallsdatum =  new DateTime(0);
                    BelegPositionReferenzCh bprCh = bpr.BelPosReferenzChListe[ii];
                    charge = bprCh.Charge;
                    verfallsdatum = bprCh.Verfallsdatum;
                    
                    // wenn Verfallsdatum aus der Position nicht geüllt ist
                    if(verfallsdatum == new DateTime(0))
                    {
                        string selectV = "select Verfallsdatum from KHKChargen where Artikel = " + Tools.Str2Sql(Artikelnummer) + " and Charge = " + Tools.Str2Sql(charge) + " and Mandant = " + Mandant.ToString();
                        DataTable dtV = this.DBManager.GetDataTable(selectV, "KHKChargen");
                        if (dtV != null && dtV.Rows.Count > 0)
                        {
                            verfallsdatum = dtV.Rows[0].IsNull("Verfallsdatum") ? new DateTime(0) : (DateTime)dtV.Rows[0]["Verfallsdatum"];
                        }
                    }

                    // Without any expiry date the remaining batches of this reference are not
                    // checked.
                    if(verfallsdatum == new DateTime(0))
                        break;


                    string sql;
                    IFormatProvider iFormatProvider = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat;
                    // The filter compares with the date formatted in the device culture and stays
                    // set on the caller's table view after the method returns.
                    sql = " Verfallsdatum < " + Tools.Str2Sql(verfallsdatum.ToString("d", iFormatProvider));
                    dtChargenVerfalsdatum.DefaultView.RowFilter = sql;

                    
                    for (int iii = 0; iii < dtChargenVerfalsdatum.DefaultView.Count; iii++)
                    {
                        DataRow dr = dtChargenVerfalsdatum.DefaultView[iii].Row;
                        int lagerplatzId = 0;
                        //Zugang
                        if (dr.Table.Columns.Contains("LagerplatzID"))
                            lagerplatzId = dr.IsNull("LagerplatzID") ? 0 : (int)dr["LagerplatzID"];
                        //Abgang
                        else if (dr.Table.Columns.Contains("PlatzID"))
                            lagerplatzId = dr.IsNull("PlatzID") ? 0 : (int)dr["PlatzID"];

                        int status = dr.IsNull("abaFreigabeStatus") ? 0 : (short)dr["abaFreigabeStatus"];
                        Enumerations.FreigabeStatus stat = (Enumerations.FreigabeStatus)status;


                        // Blocked and unchecked batches never count as older alternatives.
                        if (stat == Enumerations.FreigabeStatus.Gesperrt || stat == Enumerations.FreigabeStatus.Ungeprueft)
                            continue;

                        //Prüfen, ob der Lagerplatz auszuschließen ist
                        if (lagerplatzId != 0)
                        {
                            if (this.istLagerPlatzAusgeschlossen(lagerplatzId, dtLagerplaetze) == true)
                                continue;
                        }

                        result = true;
                        break;
                    }

                   

                }
                if(result)
                    break;
            }
            return result;
        }

        /// <summary>
        /// True when the place appears in the PlatzID column of the table; null or empty tables
        /// exclude nothing.
        /// </summary>
        private bool istLagerPlatzAusgeschlossen(int chargePlatzID, DataTable dtKHKLagerplaetze)
        {
            bool result = false;

            if (dtKHKLagerplaetze == null)
                return result;

            if(dtKHKLagerplaetze.Rows.Count == 0)
                return result;

            for (int i = 0; i < dtKHKLagerplaetze.Rows.Count; i++)
            {
                int platziD = (int)dtKHKLagerplaetze.Rows[i]["PlatzID"];
                if (chargePlatzID == platziD)
                {
                    result = true;
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Turns the configured exclusion text into a PlatzID table for those storage codes, or
        /// null when nothing is configured.
        /// </summary>
        private DataTable getAusgeschlosseneLagerPlaetze()
        {
            DataTable dtKHKLagerplaetze = null;

            if(this.Belegart.PruefungAeltestesVerfallsdatumAusgeschlosseneLagerorte == string.Empty)
                return dtKHKLagerplaetze;

            string[] lagerkennugen;

            string tmpLagerkennungen = this.Belegart.PruefungAeltestesVerfallsdatumAusgeschlosseneLagerorte;

            // Text without "{" is one code; otherwise it is split at "}" and braces are removed,
            // e.g. "{A}{B}" yields A and B and the condition "Lagerkennung = A or Lagerkennung =
            // B" (each code passed through Tools.Str2Sql).
            if(tmpLagerkennungen.IndexOf("{") == -1)
                lagerkennugen = new string[] { tmpLagerkennungen };
              else 
                lagerkennugen = System.Text.RegularExpressions.Regex.Split(tmpLagerkennungen, "}");

            string whereKhkLP = string.Empty;

            for(int i=0; i< lagerkennugen.Length; i++)
            {

                string tmplager = lagerkennugen[i];
                if(string.IsNullOrEmpty(tmplager))
                    continue;

                tmplager = tmplager.Replace("{","").Replace("}","");
                tmplager = tmplager.Trim();
                if(whereKhkLP == string.Empty)
                    whereKhkLP = " Lagerkennung = " + Tools.Str2Sql(tmplager);
                else
                    whereKhkLP = whereKhkLP  + " or Lagerkennung = " + Tools.Str2Sql(tmplager);
            }


            // Returns the place IDs of this client whose Lagerkennung matches any listed code.
            string khkLpSql = "select PlatzID from KHKLagerplaetze where mandant = " + this.Mandant.ToString() +
                                                            " and (" + whereKhkLP + ") order by PlatzID, Lagerkennung";

            dtKHKLagerplaetze = this.DBManager.GetDataTable( khkLpSql, "KHKLagerplaetze");

            return dtKHKLagerplaetze;
        }

        /// <summary>
        /// Fills the LagerPosition structure with storage place, source place and target place
        /// according to document type, stock effect, the suggestion setting and palette mode; it
        /// only fills the structure, and SetLagerPlatz(lp) applies it.
        /// </summary>
        internal void SetLagerPlatz(bool istPalettenMode, int eingegebeneLager, int artikelLager, ref Structurs.LagerPosition lp)
        {
            //LagerBewegung
            if (ParentBeleg.Belegart.IstLagerbewegung)
            {
                //Umbuchung
                if (ParentBeleg.Belegart.IstLagerUmbuchung)
                {
                    //Welcher, Lagerplatz als Vorschlagswert nehmen sollte
                    if (ParentBeleg.Belegart.VorschlagLagerplatz)
                    {
                        // In transfers the entered or article place always becomes the source
                        // place; storage place and target place stay 0.
                        lp.LagerPlatz = 0;
                        lp.HerkunftsLP = artikelLager;
                        lp.ZielLP = 0;
                    }
                    //Abbuchung
                    else if (ParentBeleg.Belegart.Bestandswirkung == 1)
                    {
                        lp.LagerPlatz = 0;
                        lp.HerkunftsLP = artikelLager;
                        lp.ZielLP = 0;

                    }
                    else if (istPalettenMode) //Zubuchung
                    {
                        lp.LagerPlatz = 0;
                        lp.HerkunftsLP = artikelLager;
                        lp.ZielLP = 0;
                    }
                    else if (!istPalettenMode) //Zubuchung
                    {
                        lp.LagerPlatz = 0;
                        lp.HerkunftsLP = eingegebeneLager;
                        lp.ZielLP = 0;
                    }
                }
                //Keine Umbuchung
                else
                {
                    //Vorschlag Artikel Lager benutzen
                    if (ParentBeleg.Belegart.Bestandswirkung == -1 && ParentBeleg.Belegart.VorschlagLagerplatz)
                    {
                        // Outgoing movements put the article place into the source place when
                        // suggesting or in pallet mode, else the entered place.
                        lp.LagerPlatz = 0;
                        lp.HerkunftsLP = artikelLager;
                        lp.ZielLP = 0;
                    }
                    //Abbuchung
                    else if (ParentBeleg.Belegart.Bestandswirkung == -1 && istPalettenMode)
                    {
                        lp.LagerPlatz = 0;
                        lp.HerkunftsLP = artikelLager;
                        lp.ZielLP = 0;
                    }
                    //Abbuchung
                    else if (ParentBeleg.Belegart.Bestandswirkung == -1 && istPalettenMode == false)
                    {
                        lp.LagerPlatz = 0;
                        lp.HerkunftsLP = eingegebeneLager;
                        lp.ZielLP = 0;
                    }
                    else if (ParentBeleg.Belegart.Bestandswirkung == 1) //Zubuchung
                    {
                        //Sammelbeleg werden die Lagerplätze aus der Position nicht benötigt
                        //stattdessen die Lagerplätze aus der Unterposition
                        if (ParentBeleg.Belegart.IstSammelbeleg)
                        {
                            lp.HerkunftsLP = 0;
                            lp.ZielLP = 0;
                            lp.LagerPlatz = 0;
                        }
                        //Vorschlag Lagerplatz aus dem Artikel
                        else if (ParentBeleg.Belegart.VorschlagLagerplatz)
                        {
                            lp.LagerPlatz = artikelLager;
                            lp.HerkunftsLP = 0;
                            lp.ZielLP = artikelLager;
                        }
                        //Eingegebener Lagerplatz
                        else
                        {
                            lp.LagerPlatz = eingegebeneLager;
                            lp.HerkunftsLP = 0;
                            lp.ZielLP = eingegebeneLager;
                        }
                    }
                    //Keine Bestandswirkung
                    else if (ParentBeleg.Belegart.Bestandswirkung == 0)
                    {
                        // Neutral movements use the entered place as both storage place and target
                        // place.
                        lp.LagerPlatz = eingegebeneLager;
                        lp.HerkunftsLP = 0;
                        lp.ZielLP = eingegebeneLager;
                    }
                }
            }
            //Andere Belege
            else
            {
                //Sammeleinkauf
                if (ParentBeleg.Belegart.IstEKBeleg && ParentBeleg.Belegart.IstSammelbeleg)
                {
                    // Collective purchases take their places from the sub-positions, so all three
                    // are 0 here.
                    lp.HerkunftsLP = 0;
                    lp.ZielLP = 0;
                    lp.LagerPlatz = 0;
                }
                //Inventur
                else if (ParentBeleg.Belegart.IstInventur)
                {
                    //Vorschlag Lagerplatz aus dem Artikel
                    if (ParentBeleg.Belegart.VorschlagLagerplatz)
                    {
                        lp.LagerPlatz = artikelLager;
                        lp.HerkunftsLP = 0;
                        lp.ZielLP = 0;
                    }
                    //Eingegebener Lagerplatz
                    else
                    {
                        lp.LagerPlatz = eingegebeneLager;
                        lp.HerkunftsLP = 0;
                        lp.ZielLP = 0;
                    }
                }
                //Vk-Kommissionierung
                else if (ParentBeleg.Belegart.IstKommissionierung)
                {
                    lp.LagerPlatz = 0;
                    lp.HerkunftsLP = artikelLager;
                    lp.ZielLP = 0;
                }
                else
                {
                    //Vorschlag Lagerplatz aus dem Artikel
                    if (ParentBeleg.Belegart.VorschlagLagerplatz)
                    {
                        lp.LagerPlatz = artikelLager;
                        lp.HerkunftsLP = 0;
                        lp.ZielLP = 0;
                    }
                    else if(!ParentBeleg.Belegart.VorschlagLagerplatz && eingegebeneLager == 0 )
                    {
                        lp.LagerPlatz = artikelLager;
                        lp.HerkunftsLP = 0;
                        lp.ZielLP = 0;
                    }
                    //Eingegebener Lagerplatz
                    else
                    {
                        lp.LagerPlatz = eingegebeneLager;
                        lp.HerkunftsLP = 0;
                        lp.ZielLP = 0;
                    }
                }
            }
        }
        /// <summary>
        /// Applies the structure through the three property setters, so each value is propagated.
        /// The order matters: ZielLPKennung also overwrites the LagerplatzID of sub-positions.
        /// Exceptions are logged, not rethrown.
        /// </summary>
        internal void SetLagerPlatz(Structurs.LagerPosition lp)
        {
            try
            {
                this.LagerplatzID = lp.LagerPlatz;
                this.HerkunftsLPKennung = lp.HerkunftsLP;
                this.ZielLPKennung = lp.ZielLP;
            }
            catch (Exception ex)
            {
                Log.Save("belehPosition.SetLagerPlatz: " + ex.Message);
            }
        }


        /// <summary>
        /// With no batches recorded any batch is accepted (true); otherwise the name must match one
        /// exactly.
        /// </summary>
        public bool IsChargeExist(string charge)
        {
            bool retVal = false;

            List<Structurs.PositionCharge> chList = this.ChargenListe;
            if (chList.Count == 0)
                return true;

            for (int i = 0; i < chList.Count; i++)
            {
                if (chList[i].Charge == charge)
                { 
                    retVal = true;
                    break;
                }

            }
            return retVal;
        }
        /// <summary>
        /// With no serial numbers recorded the result is false.
        /// </summary>
        public bool IsSeriennummerExist(string seriennummer)
        {
            bool retVal = false;

            List<Structurs.Seriennummer> snList = this.SeriennummernListe;
            if (snList.Count == 0)
                return false;

            for (int i = 0; i < snList.Count; i++)
            {
                if (snList[i].Sn == seriennummer)
                {
                    retVal = true;
                    break;
                }
            }
            return retVal;
        }

        /// <summary>
        /// For inventory documents with recipient and a loaded count list, records the count list
        /// ID on this position's initialised pallet in the same transaction.
        /// </summary>
        private void SetPalettenInventurID(SqlCeTransaction t)
        {
            if (!this.Belegart.IstInventur)
                return;

            if (!this.Belegart.MitEmpfaenger)
                return;

            if (this.ParentBeleg.KHKIVBeleg == null)
                return;

            if (!this.ParentBeleg.KHKIVBeleg.IsInitialize)
                return;

            if (this.Palette == null)
                return;

            if (!this.Palette.IsInitialize)
                return; 

            int zaehllisteID = this.ParentBeleg.KHKIVBeleg.ZaehllisteID;
            this.Palette.UpdateAktuelleInventurBelegID(zaehllisteID, t);
        }

        /// <summary>
        /// Only in quantity mode 4 and for a pallet with exactly one pallet position: replaces that
        /// position's quantity, batches and serial numbers with the values of this document
        /// position. The result is always true.
        /// </summary>
        private Boolean SetPalettenMenge(SqlCeTransaction t)
        {
            Boolean retVal = true;

            if (this.Belegart.MengeAenderbarModus == 0)
                return retVal;

            if (this.Belegart.MengeAenderbarModus != 4)
                return retVal;

            if (this.Palette == null)
                return retVal;

            if (this.Palette.IsInitialize == false)
                return retVal;

            if (this.Palette.PalettePosList.Count == 0 || this.Palette.PalettePosList.Count > 1)
                return retVal;

            if (this.MengeBasis == 0)
                return retVal;

            PalettePos pp = this.Palette.PalettePosList[0];

            String sql;

            // Stored batches and serial numbers of the pallet position are cleared in memory and
            // deleted in the database before the new ones are written.
            if (pp.ChargeList.Count > 0)
            {
                //Vorhandene Chargen löschen                
                pp.ChargeList.Clear();
                sql = "DELETE FROM abaPalettenPosChargen WHERE ";
                sql += " Mandant = " + pp.Mandant.ToString();
                sql += " AND Versandeinheit = " + pp.Versandeinheit.ToString();
                sql += " AND Belegjahr = " + pp.BelegJahr.ToString();
                sql += " AND StID = " + pp.StID.ToString();

                if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
                    DBManager.ExecuteNonQuery(sql, t);
                else
                    Log.AddLine(sql);
            }

            if (pp.SerienNrList.Count > 0)
            {
                pp.SerienNrList.Clear();
                sql = "DELETE FROM abaPalettenPosSerienNr WHERE ";
                sql += " Mandant = " + pp.Mandant.ToString();
                sql += " AND Versandeinheit = " + pp.Versandeinheit.ToString();
                sql += " AND Belegjahr = " + pp.BelegJahr.ToString();
                sql += " AND StID = " + pp.StID.ToString();

                if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
                    DBManager.ExecuteNonQuery(sql, t);
                else
                    Log.AddLine(sql);
            }



            // The previous quantity is kept as UrsprungsMenge and the new base quantity comes from
            // this position before the quantities, packing scheme and weights are recalculated.
            pp.UrsprungsMenge = pp.Menge;
            pp.Menge = 0;
            pp.MengeBasis = this.MengeBasis;

            pp.RecalcMenge();
            pp.RecalcPackschema();
            pp.RecalcGewicht();
            pp.RecalcAnzahlGewicht();

            //Menge in der Datenbank speichern
            UpdatePalettenPosMenge(pp, t);

            // The new batches and serial numbers come from the first reference, so it must exist
            // here.
            BelegPositionReferenz bpr = this.BelPosReferenzListe[0];
            for (int i = 0; i < bpr.BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh bprCh = bpr.BelPosReferenzChListe[i];
                pp.NewPalettePosCharge(bprCh.Charge, bprCh.Menge);
            }

            for (int i = 0; i < pp.ChargeList.Count; i++)
            {
                PalettePosCharge ppCh = pp.ChargeList[i];
                ppCh.Save(t);
            }

            for (int i = 0; i < bpr.BelPosReferenzSnListe.Count; i++)
            {
                BelegPositionReferenzSN bprSn = bpr.BelPosReferenzSnListe[i];
                pp.NewPalettePosSerienNr(bprSn.Seriennummer);
            }

            for (int i = 0; i < pp.SerienNrList.Count; i++)
            {
                PalettePosSerienNr ppSn = pp.SerienNrList[i];
                ppSn.Save(t);
            }


            sql = null;

            return retVal;

        }
        /// <summary>
        /// Writes ZielLPKennung into the article's storage place when StammdatenAendern is 1 and
        /// the article is initialised.
        /// </summary>
        private void SetArtikelLagerplatz(SqlCeTransaction t)
        {
         
            if(this.Belegart.StammdatenAendern != 1)
                return;

            if (this.Artikel == null || !this.Artikel.IsInitialize)
                return;

            this.Artikel.UpdateKHKArtikelLagerplatz(this.ZielLPKennung, t);
        }

        /// <summary>
        /// Writes all recalculated quantity, packing and weight values of the pallet position in
        /// one UPDATE keyed by client, shipping unit, year and StID; StatusDatum comes from the
        /// database clock. A failed transaction only logs the statement.
        /// </summary>
        private void UpdatePalettenPosMenge(PalettePos palPos, SqlCeTransaction t)
        {
            string sql = "UPDATE abaPalettenPos " +
                                  " SET  Menge = " + Tools.Decimal2SqlString(palPos.Menge.ToString()) +
                                  ", MengeHandelseinheiten = " + Tools.Decimal2SqlString(palPos.MengeHandelseinheit.ToString()) +
                                  ", MengeVerbrauchereinheiten = " + Tools.Decimal2SqlString(palPos.MengeVerbrauchereinheiten.ToString()) +
                                  ", Nettogewicht = " + Tools.Decimal2SqlString(palPos.Nettogewicht.ToString()) +
                                  ", Bruttogewicht = " + Tools.Decimal2SqlString(palPos.Bruttogewicht.ToString()) +
                                  ", AnzahlIEKartonProLage = " + palPos.AnzahlIEKartonProLage.ToString() +
                                  ", AnzahlLagen = " + palPos.AnzahlLagen.ToString() +
                                  ", UrsprungsMenge = " + Tools.Decimal2SqlString(palPos.UrsprungsMenge.ToString()) +
                                  ", MengeBasis = " + Tools.Decimal2SqlString(palPos.MengeBasis.ToString()) +
                                  ", MengeHandelseinheitUmrechnung = " + Tools.Decimal2SqlString(palPos.MengeHandelseinheitUmrechnung.ToString()) +
                                  ", MengeVerbrauchereinheitenJeHandelseinheit = " + Tools.Decimal2SqlString(palPos.CUinVKME.ToString()) +
                                  ", MengeVerbrauchereinheitUmrechnung = " + Tools.Decimal2SqlString(palPos.MengeVerbrauchereinheitUmrechnung.ToString()) +
                                  ", StatusBearbeiter = " + Tools.Str2Sql(_Mandant.Erfasser, true) +
                                  ", StatusDatum = GETDATE()" +
                                  ", GewichtBasisBrutto = " + Tools.Decimal2SqlString(palPos.GewichtBasisBrutto.ToString()) +
                                  ", GewichtBasisNetto = " + Tools.Decimal2SqlString(palPos.GewichtBasisNetto.ToString()) +
                                  ", GewichtLMEBrutto = " + Tools.Decimal2SqlString(palPos.GewichtLMEBrutto.ToString()) +
                                  ", GewichtLMENetto = " + Tools.Decimal2SqlString(palPos.GewichtLMENetto.ToString()) +
                                  ", GewichtVKBrutto = " + Tools.Decimal2SqlString(palPos.GewichtVKBrutto.ToString()) +
                                  ", GewichtVKNetto = " + Tools.Decimal2SqlString(palPos.GewichtVKNetto.ToString()) +
                                  ", GewichtVPBrutto = " + Tools.Decimal2SqlString(palPos.GewichtVPBrutto.ToString()) +
                                  ", GewichtVPNetto = " + Tools.Decimal2SqlString(palPos.GewichtVPNetto.ToString()) +
                                  " WHERE " +
                                  " Mandant = " + palPos.Mandant.ToString() +
                                  " AND Versandeinheit = " + palPos.Versandeinheit.ToString() +
                                  " AND Belegjahr = " + palPos.BelegJahr.ToString() +
                                  " AND StID = " + palPos.StID.ToString();


            if (t.TrackingContext != DBManager.GetTransactionErrorNummer())
                this.DBManager.ExecuteNonQuery(sql, t);
            else
                Log.AddLine(sql);
        }

        /// <summary>
        /// Folds the reference with key ReferenzBelPosID2 into the one with key ReferenzBelPosID:
        /// quantities are added and the second is marked not saveable. Nothing happens if either is
        /// missing or already not saveable.
        /// </summary>
        private void MergeBelegpositionReferenzes(int ReferenzBelPosID, int ReferenzBelPosID2)
        {
            BelegPositionReferenz bpr1 = null;
            BelegPositionReferenz bpr2 = null;

            // The first reference with a matching key is used; the variable is reset to null when
            // no entry matches.
            for (int i = 0; i < BelPosReferenzListe.Count; i++)
            {

                bpr1 = BelPosReferenzListe[i];
                if (bpr1.ReferenzBelPosID == ReferenzBelPosID)
                    break;
                bpr1 = null;
            }

            for (int i = 0; i < BelPosReferenzListe.Count; i++)
            {
                bpr2 = BelPosReferenzListe[i];
                if (bpr2.ReferenzBelPosID == ReferenzBelPosID2)
                    break;
                bpr2 = null;
            }

            if (bpr1 == null)
                return;

            if (bpr2 == null)
                return;

            if (!bpr1.SaveZulassig)
                return;

            if (!bpr2.SaveZulassig)
                return;


            bpr1.Menge += bpr2.Menge;
            bpr1.MengeBasis += bpr2.MengeBasis;
            bpr2.SaveZulassig = false;

            for (int iii = 0; iii < bpr2.BelPosReferenzChListe.Count; iii++)
            {
                BelegPositionReferenzCh bprch = bpr2.BelPosReferenzChListe[iii];

                if (bprch.SaveZulassig)
                {
                    if (bprch.Menge > 0)
                    {
                        // Only saveable batches with a positive quantity are copied, with an empty
                        // expiry date and status Freigegeben.
                        bpr1.AddBelPosRefCh(ReferenzBelPosID, 0, bprch.Charge, bprch.Menge, new DateTime(0), Enumerations.FreigabeStatus.Freigegeben, bprch.ReferenzBelPosStID, true);
                    }
                }
            }

            for (int iii = 0; iii < bpr2.BelPosReferenzSnListe.Count; iii++)
            {
                BelegPositionReferenzSN bprsn = bpr2.BelPosReferenzSnListe[iii];
                if (!string.IsNullOrEmpty(bprsn.Seriennummer))
                {
                    bpr1.NewBelPosRefSN(0, bprsn.Seriennummer, bprsn.Tag, bprsn.Verfallsdatum, bprsn.ReferenzBelPosStID);
                }
            }

            // Saveable pallets with a positive quantity are copied together with their saveable
            // collis.
            for (int iii = 0; iii < bpr2.BelPosReferenzPalettenList.Count; iii++)
            {
                BelegPositionReferenzPal bprpal = bpr2.BelPosReferenzPalettenList[iii];

                if (bprpal.SaveZulassig)
                {
                    if (bprpal.Menge > 0)
                    {
                        BelegPositionReferenzPal bpal = bpr1.AddPaletteRefPos(0, bprpal.Versandeinheit, bprpal.StID, bprpal.ReferenzStID, bprpal.Menge, bprpal.MengeBasis, bprpal.ReferenzBelPosStID, true);

                        for (int iv = 0; iv < bprpal.PalettenReferenzCollisList.Count; iv++)
                        {
                            BelegPositionReferenzPalColli palCol = bprpal.PalettenReferenzCollisList[iv];
                            if (palCol.SaveZulassig)
                            {
                                bpal.NewPalettePosRefColli(0, 0, palCol.Menge, palCol.GRAI);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// A place counts as occupied when any pallet of this client other than this position's NVE
        /// is on it; the lookup returns -1 when no row is found.
        /// </summary>
        private Boolean IstLagerPlatzBesetz(int LpID)
        {
            string strWhere;
            int retval;
            bool retVal = false;
            strWhere = " WHERE Mandant = " + this.Mandant + " AND LagerPlatzID = " + LpID;
            strWhere += " AND Versandeinheit <> " + this.NVE;
            retval = (int)_Mandant.vntLookup("LagerPlatzID", "abaPaletten", strWhere, -1);
            if (retval == -1)
                retVal = false;
            else
                retVal = true;

            return retVal;
        }

        /// <summary>
        /// Sums colli quantities over all pallets of all references, including collis marked as not
        /// saveable.
        /// </summary>
        internal Decimal GetPalettenPosCollisMenge()
        {
            Decimal menge = 0;
            foreach (BelegPositionReferenz referenz in BelPosReferenzListe)
            {
                foreach (BelegPositionReferenzPal referenzPal in referenz.BelPosReferenzPalettenList)
                {
                    foreach (BelegPositionReferenzPalColli referenzColli in referenzPal.PalettenReferenzCollisList)
                    {
                        menge += referenzColli.Menge;    
                    }
                }
            }
            return menge;
        }

        /// <summary>
        /// Returns the first reference with the given reference position ID, or null.
        /// </summary>
        public BelegPositionReferenz GetBelegPositionReferenz(int referenzBelPosID)
        {
            BelegPositionReferenz result = null;

            for (int referenzBpr = 0; referenzBpr < BelPosReferenzListe.Count; referenzBpr++)
            {
                if (BelPosReferenzListe[referenzBpr].ReferenzBelPosID == referenzBelPosID)
                {
                    result = BelPosReferenzListe[referenzBpr];
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Returns every reference with a pallet of that shipping unit; a reference holding several
        /// such pallets appears once for each.
        /// </summary>
        public List<BelegPositionReferenz> GetBelegPositionReferenz(Int64 ve)
        {
            List<BelegPositionReferenz> veBelegPosReferencen = new List<BelegPositionReferenz>();

            BelegPositionReferenz referenzBelPos = null;
            BelegPositionReferenzPal referenzBelPosPal = null;
            for (int referenzBpr = 0; referenzBpr < BelPosReferenzListe.Count; referenzBpr++)
            {
                referenzBelPos = BelPosReferenzListe[referenzBpr];

                for (int referenzBprPal = 0; referenzBprPal < referenzBelPos.BelPosReferenzPalettenList.Count; referenzBprPal++)
                {
                    referenzBelPosPal = referenzBelPos.BelPosReferenzPalettenList[referenzBprPal];

                    if (referenzBelPosPal.Versandeinheit == ve)
                    {
                        veBelegPosReferencen.Add(referenzBelPos);
                    }
 
                }

                referenzBelPosPal = null;
                referenzBelPos = null;
            }

            return veBelegPosReferencen;
        }

        /// <summary>
        /// Selects which of the three storage places istLagerplatzEingegeben checks.
        /// </summary>
        private enum LagerPlatz
        {
            LagerplatzID,
            HerkunftsLPKennung,
            ZielLPKennung
        }

        #endregion


        /// <summary>
        /// Checks that the selected storage place is not 0 and otherwise replaces fehlerText with
        /// messages 5188, 5189 or 5190 formatted with the 1-based position number.
        /// </summary>
        private bool istLagerplatzEingegeben(BelegPosition.LagerPlatz str, int positionIndex, ref string fehlerText)
        {
            bool retVal = true;

            switch (str)
            {
                case LagerPlatz.LagerplatzID:
                    {
                        //Wenn die position aus der Bestellvorschlagsliste kommt, dann lagerplatz nicht prüfen, da es sein kann, dass Prüfung schief lauft.
                        if (this.PosType == 1001)
                            return retVal;

                        //Wenn es sich um eine Bestellung auf Anfrage handelt, dann kommen die posisitonen..
                        if (this.PosType == 1002)
                            return retVal;

                        if (this.LagerplatzID == 0)
                        {
                            fehlerText = belnetor.MDE.Device.App.Messages.MeldungString(5188);
                            fehlerText = String.Format(fehlerText, new string[] { (++positionIndex).ToString() });
                            retVal = false;
                        }
                        break;
                    }
                case LagerPlatz.HerkunftsLPKennung:
                    {
                        if (this.HerkunftsLPKennung == 0)
                        {
                            fehlerText = belnetor.MDE.Device.App.Messages.MeldungString(5189);
                            fehlerText = String.Format(fehlerText, new string[] { (++positionIndex).ToString() });
                            retVal = false;
                        }
                        break;
                    }
                case LagerPlatz.ZielLPKennung:
                    {
                        if (this.ZielLPKennung == 0)
                        {
                            fehlerText = belnetor.MDE.Device.App.Messages.MeldungString(5190);
                            fehlerText = String.Format(fehlerText, new string[] { (++positionIndex).ToString() });
                            retVal = false;
                        }
                        break;
                    }
            }

            return retVal;
        }

        #region Neue Methoden
        /// <summary>
        /// Advances the same static counter the constructor uses, without creating a position, and
        /// returns the new value.
        /// </summary>
        public static int GetNewCounter()
        {
            return LastCounterPosition = LastCounterPosition + 1;
        }
        #endregion
        #endregion
    }
}
