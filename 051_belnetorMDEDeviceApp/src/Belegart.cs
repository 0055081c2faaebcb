#pragma warning( disable : 1591)

using System;
using System.Xml.Serialization;
using System.Collections;
using System.Data.SqlServerCe;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Field values are fixed once the constructor runs. Properties backed by Eigenschaften follow
    /// the store on each read, except the boolean ones, which keep the value from their first read.
    /// </summary>
    public class Belegart
    {
        /// <summary>
        /// The constructor stores this upper-cased. It is also the second key of every
        /// Eigenschaften lookup, so changing it later changes what the Int16, int and string
        /// properties return. Booleans that are already cached keep their old value.
        /// </summary>
        public string Kennzeichen;
        public string Bezeichnung;
        public bool IstEKBeleg;
        public bool IstVKBeleg;
        public bool IstSonderBeleg;
        public bool IstBestelldispo;
        public bool IstLagerbewegung;
        public bool IstInventur;
        public bool IstLagerUmbuchung;
        public bool MehrfachePalettenInBelegZulaessig;
        public bool MehrfachePalettenInBelegPosZulaessig;
        public bool IstSollBeleg;

        /// <summary>
        /// Derived on each read from the IstOhneEmpfaenger field, so it is true when that column
        /// was DBNull or false.
        /// </summary>
        public bool MitEmpfaenger
        {
            get
            {
                return !IstOhneEmpfaenger;
            }
        }

        /// <summary>
        /// The constructor unboxes this as Int16, so the column must arrive as a boxed Int16;
        /// DBNull gives 0.
        /// </summary>
        public Int16 Bestandswirkung;
        public string StandardBelegartKennzeichen;
        public string StandardBelegartBezeichnung;
        public bool IstAutoVerarbeiten;
        public bool IstSammelbeleg;
        public bool MitTransporteinheit;
        public int MaxAnzahlPositionen;

        /// <summary>
        /// Property ID 1. Like every boolean that calls getBoolEigenschaft, it is resolved once and
        /// then served from _htEigenschaften under the name passed as the second argument.
        /// </summary>
        public bool IstFertigungsauftragIDPruefen
        {
            get
            {
                return getBoolEigenschaft(1, "IstFertigungsauftragIDPruefen", false);
            }
        }

        public bool IstFertigungsauftragPositionArtikelPruefen
        {
            get
            {
                return getBoolEigenschaft(2, "IstFertigungsauftragPositionArtikelPruefen", false);
            }
        }
        public bool IstFertigungsauftragPositionMengeSollPruefen
        {
            get
            {
                return getBoolEigenschaft(3, "IstFertigungsauftragPositionMengeSollPruefen", false);
            }
        }

        /// <summary>
        /// Int16 settings such as this are fetched again on every access. An initialized value that
        /// does not parse as Int16 yields 0, and an uninitialized one yields the default given
        /// here.
        /// </summary>
        public Int16 MitColli
        {
            get
            {
                return getInt16Eigenschaft(4, 0);
            }
        }

        public bool IstFertigungsauftragPositionenRessourcePruefen
        {
            get
            {
                return getBoolEigenschaft(5, "IstFertigungsauftragPositionenRessourcePruefen", false);
            }
        }
        
        public bool IstFertigungsauftragPositionenRessourceMengePruefen
        {
            get
            {
                return getBoolEigenschaft(6, "IstFertigungsauftragPositionenRessourceMengePruefen", false);
            }
        }

        public Int16 IstMischpaletteAufloesen
        {
            get
            {
                return getInt16Eigenschaft(7, 0);
            }
        }

        public Int16 ReservierungPruefen
        {
            get
            {
                return getInt16Eigenschaft(8, 0);
            }
        }

        public bool IstEanAnlegen
        {
            get
            {
                return getBoolEigenschaft(9, "IstEanAnlegen", false);
            }
        }


        /// <summary>
        /// Set from the IstOhneEmpfaenger column, with DBNull treated as false. MitEmpfaenger is
        /// its negation.
        /// </summary>
        public bool IstOhneEmpfaenger;



        public bool MitGRAI
        {
            get
            {
                return getBoolEigenschaft(10, "MitGRAI", false);
            }
        }

        /// <summary>
        /// Default true. If ID 11 is not initialized for this Kennzeichen, true is converted by
        /// Tools.BoolToKHKbool, cached, and converted back. An initialized value that does not
        /// parse becomes 0 instead, not the true default.
        /// </summary>
        public bool MitSollBelegeDetailsVorschau
        {
            get
            {
                return getBoolEigenschaft(11, "MitSollBelegeDetailsVorschau", true);
            }
        }

        /// <summary>
        /// Same default-true handling as MitSollBelegeDetailsVorschau, under property ID 12.
        /// </summary>
        public bool MitSollBelegPositionenDetailsVorschau
        {
            get
            {
                return getBoolEigenschaft(12, "MitSollBelegPositionenDetailsVorschau", true);
            }
        }

        public bool MitNachweispflicht;

        public bool NichtVorhandenePalettenZulaessig;
        public bool IstNeuePaletteAnlegenZulaessig;
        public bool IstLagerplatzAenderbar;
        public bool VorschlagLagerplatz;
        /// <summary>
        /// The constructor unboxes this as int, so the column must be a boxed Int32; DBNull gives
        /// 0.
        /// </summary>
        public int GrundlageID;
        public bool IstKommissionierung;
        public bool IstPalettenFreigabe;

        public bool IstPPS;
        public bool IstPpsVerladungVK;
        public bool IstPpsRueckmeldung;

        public bool IstAktiveCharge;



        public bool MitArtikelAustausch
        {
            get
            {
                return getBoolEigenschaft(14, "MitArtikelAustausch", false);
            }
        }

        public bool MitMischpaletteErstellen
        {
            get
            {
                return getBoolEigenschaft(15, "MitMischpaletteErstellen", false);
            }
        }


        /// <summary>
        /// Unboxed as int from MaxMenge; DBNull gives 0.
        /// </summary>
        public int MaxMenge;
        public bool IstFalscheArtikelZulaessig;

        public string InfoLabel1;
        public string InfoField1;
        public bool IstInfoField1Aenderbar;

        public string InfoLabel2;
        public string InfoField2;
        public bool IstInfoField2Aenderbar;

        public bool IstMDEBelegNichtSpeichern;

        public int SelektionSollBelege;
        public int SelektionSollBelegPositionen;
        public short IstLagerBestandAnzeigeDialog;
        public bool IstLagerBestandAnzeigeInMengeFeld;
        public short MitPruefungAeltestesVerfallsdatum;
        public bool MitMHDListeBeiArtikelEingabe;
        public string DefaultEmpfaenger;
        public int PruefPalInBest;
        public string DefaultLadungstraeger;
        /// <summary>
        /// Declared int, but the constructor unboxes the column as short and widens it. The column
        /// must therefore hold Int16 values.
        /// </summary>
        public int SollChargenModus;
        public bool MitPalettenPicken;
        public int PalInPalWirkung;
        /// <summary>
        /// After reading, the constructor's compatibility block can overwrite this from
        /// OnlineProduktionModus. The column value is not always what remains.
        /// </summary>
        public int MengeArt;
        public int IstLagerbestandPruefen;
        public int DefaultZiellagerplatzID;
        public bool MitUnterschrift;
        public short MitPreis;
        public short StammdatenAendern;
        public bool IstSeon;
        public int MinAnzahlPositionen;
        public short OnlineEtikettierung;
        public bool IstSollPositionenZusammenfassen;
        public int SollBelegBrowserID;
        public bool GesperrteLagerplaetzeZulaessig;
        public short PpsLagerplatzFestlegen;
        public bool IstChargenWareneinsatz;
        public short SeriennummernWareneinsatzModus;
        public short OnlineKommissionierungModus;
        public short ZielbelegFortsetzenModus;
        public bool IstDirektProduktion;
        public short ScanModus;
        public bool IstVersandVK;
        public int VersandVKBrowserID;
        public short OnlineProduktionModus;
        public short SollVersandeinheitenModus;
        public short SollSeriennummernModus;
        public short ToleranzPruefung;
        public short ArtikelZuLagerplatzModus;
        /// <summary>
        /// The compatibility block folds every non-zero value to 1, so after construction this is
        /// only ever 0 or 1.
        /// </summary>
        public short SollbelegSperrModus;
        public short MengeAenderbarModus;
        public bool IstPositionAutoBestaetigen;
        public short ChargenAnalysenModus;
        /// <summary>
        /// When the column is DBNull this becomes Freigabe_Und_KeineFreigabe. Otherwise the boxed
        /// column value is cast straight to the enum.
        /// </summary>
        public Enumerations.FreigabeStatusZulaessigModus FreigabeStatusZulaessigModus;
        public short ZeitErfassungModus;
        public short LadungstraegerAbfrageModus;
        public short MultiBelegModus;
        /// <summary>
        /// Taken from the constructor's pruefungen argument as given. It is left unassigned when
        /// the reader is null or closed.
        /// </summary>
        public Pruefungen Pruefungen;
        /// <summary>
        /// The source for every Eigenschaft-backed property. It is set at the end of the
        /// constructor and stays null if the constructor returns early.
        /// </summary>
        private Eigenschaften _eigenschaften;


        public bool IstUeberUnterLieferungPruefen
        {
            get
            {
                // Property ID 16 with a false default. The first read fixes the value for this
                // instance through the name cache.
                return getBoolEigenschaft(16, "IstUeberUnterLieferungPruefen", false);
            }
        }


        public bool MitSollmengeVorschlag
        {
            get
            {
                return getBoolEigenschaft(17, "MitSollmengeVorschlag", false);
            }
        }

        public bool MitMeldungBelegschpeichernVorschlag
        {
            get
            {
                return getBoolEigenschaft(18, "MitMeldungBelegschpeichernVorschlag", false);
            }
        }

        public bool Lagerplatzfortfuehren
        {
            get
            {
                return getBoolEigenschaft(19, "Lagerplatzfortfuehren", false);
            }
        }

        public bool IstArtikelZuNVEPruefen
        {
            get
            {
                return getBoolEigenschaft(20, "IstArtikelZuNVEPruefen", false);
            }
        }

        public bool IstArtikelZuProduktionPruefen
        {
            get
            {
                return getBoolEigenschaft(21, "IstArtikelZuProduktionPruefen", false);
            }
        }

        public Int16 BuchungAusSperrlager
        {
            get
            {
                return getInt16Eigenschaft(22, 0);
            }
        }

        public Int16 RestlaufzeitPruefen
        {
            get
            {
                return getInt16Eigenschaft(23, 0);
            }
        }

        public Int16 VeZuUnverarbeitetenBelegenPruefen
        {
            get
            {
                return getInt16Eigenschaft(24, 0);
            }
        }

        public bool IstNullMengenErlaubt
        {
            get
            {
                return getBoolEigenschaft(25, "IstNullMengenErlaubt", false);
            }
        }

        public Int16 VorschlagSollPosition
        {
            get
            {
                return getInt16Eigenschaft(27, 0);
            }
        }

        /// <summary>
        /// Read through getInt32Eigenschaft, so the full int range parses. The short default 0 is
        /// widened.
        /// </summary>
        public int InitialerLagerplatz
        {
            get
            {
                return getInt32Eigenschaft(28, 0);
            }
        }

        public bool MitManuelleChargenAuswahlDialog
        {
            get
            {
                return getBoolEigenschaft(29, "MitManuelleChargenAuswahlDialog", false);
            }
        }

        public Int16 VeZuFertigungsauftragReservierungPruefen
        {
            get
            {
                return getInt16Eigenschaft(31, 0);
            }
        }

        public bool IstVeInZiellagerplatzFormZulassieg
        {
            get
            {
                return getBoolEigenschaft(32, "IstVeInZiellagerplatzFormZulassieg", false);
            }
        }

        public Int16 MitPPSSollChargePruefung
        {
            get
            {
                return getInt16Eigenschaft(33, 0);
            }
        }

        public Int16 MitVorgangsPalettenLagerPlatzauskunft
        {
            get
            {
                return getInt16Eigenschaft(34, 0);
            }
        }

        public Int16 MitFAChargenReservierungPruefen
        {
            get
            {
                return getInt16Eigenschaft(36, 0);
            }
        }

        public int ArtikelMitSeriennummernSuche
        {
            get
            {
                return getInt32Eigenschaft(37, 0);
            }
        }

        /// <summary>
        /// Returned exactly as stored, with no splitting or trimming. An uninitialized setting
        /// gives string.Empty.
        /// </summary>
        public string VerboteneLagerorte
        {
            get
            {
                return getStringEigenschaft(38, string.Empty);
            }
        }

        public bool IstZaehlerstand
        {
            get
            {
                return getBoolEigenschaft(39, "IstZaehlerstand", false);
            }
        }

        public Int16 MitDialogPositionMemo
        {
            get
            {
                return getInt16Eigenschaft(40, 0);
            }
        }

        public Int16 MaxAnzahlArtikelProLagerplatz
        {
            get
            {
                return getInt16Eigenschaft(41, 0);
            }
        }

        public bool IstMeldungUnverarbeiteBelegeMDEGeraet
        {
            get
            {
                return getBoolEigenschaft(42, "IstMeldungUnverarbeiteBelegeMDEGeraet", false);
            }
        }

        public bool MitPositionReferenzZuordnung
        {
            get
            {
                return getBoolEigenschaft(43, "MitPositionReferenzZuordnung", false);
            }
        }

        /// <summary>
        /// Declared int but read through getInt16Eigenschaft, so the stored text must fit Int16.
        /// For example, "40000" fails Int16.Parse and gives 0.
        /// </summary>
        public int MitPruefBestandAufZielLager
        {
            get
            {
                return getInt16Eigenschaft(44, 0);
            }
        }

        public string BelegPositionFeldAnzeigeUnterBezeichnung2
        {
            get
            {
                return getStringEigenschaft(45, string.Empty);
            } 
        }

        public string ArtikelStammFeldAnzeigeUnterBezeichnung2
        {
            get
            {
                return getStringEigenschaft(46, string.Empty);
            }
        }

        public bool IstPositionAutoInit
        {
            get
            {
                return getBoolEigenschaft(47, "IstPositionAutoInit", false);
            }
        }

        public Int16 OnlineKommissionierungZielPaletteErforderlich
        {
            get
            {
                return getInt16Eigenschaft(48, 0);
            }
        }

        /// <summary>
        /// Defaults to -1, unlike the other Int16 settings. An uninitialized setting gives -1,
        /// while an initialized but non-numeric one gives 0, so callers can tell the two apart.
        /// </summary>
        public Int16 FertigungsauftragIDAbfrageModus
        {
            get
            {
                return getInt16Eigenschaft(49, -1);
            }
        }

        public bool IstBelegPositionChargenAnzeigeUnterBezeichnung2
        {
            get
            {
                return getBoolEigenschaft(50, "IstBelegPositionChargenAnzeigeUnterBezeichnung2", false);
            }
        }

        public Int16 VeReservierungPruefen
        {
            get
            {
                return getInt16Eigenschaft(51, 0);
            }
        }

        public Int16 MitPalettenbestandPruefen
        {
            get
            {
                return getInt16Eigenschaft(52, 0);
            }
        }

        public Int16 MitLagerplatzauskunft
        {
            get
            {
                return getInt16Eigenschaft(53, 0);
            }
        }

        public string ArtikelEtikettenAusMDEPosition
        {
            get
            {
                return getStringEigenschaft(54, string.Empty);
            }
        }

        public Int16 SelektionSollBelegeZusatzFilter
        {
            get
            {
                return getInt16Eigenschaft(55, 0);
            }
        }

        public string LagerplatzSucheSpalte
        {
            get
            {
                return getStringEigenschaft(56, string.Empty);
            }
        }

        public bool IstArtikelHauptLPInZielLPAnzeigen
        {
            get
            {
                return getBoolEigenschaft(57, "IstArtikelHauptLPInZielLPAnzeigen", false);
            }
        }

        public Int16 MitHauptlagerGegenZiellagerPruefen
        {
            get
            {
                return getInt16Eigenschaft(58, 0);
            }
        }

        public bool GescanntePositionenIgnorieren
        {
            get
            {
                return getBoolEigenschaft(59, "GescanntePositionenIgnorieren", false);
            }
        }

        public bool MengenvorschlagAusFaBelegPosition
        {
            get
            {
                return getBoolEigenschaft(60, "MengenvorschlagAusFaBelegPosition", false);
            }
        }

        public Int16 MaterialrueckmeldungPruefen
        {
            get
            {
                return getInt16Eigenschaft(61, 0);
            }
        }

        public string VerboteneZilelLagerorte
        {
            get
            {
                return getStringEigenschaft(62, string.Empty);
            }
        }

        /// <summary>
        /// This reads property ID 63, its own stored setting.
        /// </summary>
        public bool MitKHKChargenAuspraegungID
        {
            get
            {
                return getBoolEigenschaft(63, "MitKHKChargenAuspraegungID", false);
            } 
        }

        /// <summary>
        /// Default true, handled through BoolToKHKbool and KHKBooleanToBool in the same way as IDs
        /// 11 and 12.
        /// </summary>
        public bool SpeichernArtikelInWaageProtokoll
        {
            get
            {
                return getBoolEigenschaft(64, "SpeichernArtikelInWaageProtokoll", true);
            }
        }

        public Int16 UeberlieferungChargenreservierungZulaessig
        {
            get
            {
                return getInt16Eigenschaft(65, 0);
            }
        }

        public Int16 PositionBeibehaltenModus
        {
            get
            {
                return getInt16Eigenschaft(66, 0);
            }
        }
        
        public string ActivityLogIpUndPort
        {
            get
            {
                return getStringEigenschaft(67, string.Empty);
            }
        }

        public string AbfragePhysikGroessenVE
        {
            get
            {
                return getStringEigenschaft(68, string.Empty);
            }
        }

        public Int16 PruefenFieldInArtikelStammBeiArtikelInit
        {
            get
            {
                return getInt16Eigenschaft(69, 0);
            }
        }

        /// <summary>
        /// An empty literal default, equivalent to the string.Empty used by the other string
        /// settings.
        /// </summary>
        public string PruefenFieldInArtikelStammBeiArtikelInitMeldung
        {
            get
            {
                return getStringEigenschaft(70, "");
            }
        }

        public bool IstZeiterfassungGutmengeGesperrt
        {
            get
            {
                return getBoolEigenschaft(71, "IstZeiterfassungGutmengeGesperrt", false);
            }
        }

        public bool IstZeiterfassungGesamtzeitGesperrt
        {
            get
            {
                return getBoolEigenschaft(72, "IstZeiterfassungGesamtzeitGesperrt", false);
            }
        }

        public bool IstZeiterfassungAuftragBeendetGesperrt
        {
            get
            {
                return getBoolEigenschaft(73, "IstZeiterfassungAuftragBeendetGesperrt", false);
            }
        }

        public bool IstZeiterfassungZeitEndeGesperrt
        {
            get
            {
                return getBoolEigenschaft(74, "IstZeiterfassungZeitEndeGesperrt", false);
            }
        }

        /// <summary>
        /// An int setting read through getInt32Eigenschaft, so values beyond the Int16 range
        /// survive.
        /// </summary>
        public int GrundlageIdZuAltestesVerfalsdatum
        {
            get
            {
                return getInt32Eigenschaft(75, 0);
            }
        }


        public Int16 MitVerwendungSollchargeOhnePruefung
        {
            get
            {
                return getInt16Eigenschaft(76, 0);
            }
        }

        public Int16 FAZuUnverarbeitetenBelegenPruefen
        {
            get
            {
                return getInt16Eigenschaft(78, 0);
            }
        }

        public bool IstArtikelSplit
        {
            get
            {
                return getBoolEigenschaft(79, "IstArtikelSplit", false);
            }
        }

        public Int16 MitPalettenlagerInZiellLagerPruefen
        {
            get
            {
                return getInt16Eigenschaft(80, 0);
            }
        }

        public string SollBelegSuche
        {
            get
            {
                return getStringEigenschaft(81, "");
            }
        }

        public Int16 BelegkopfAutomatischSchpeichernOhnePositionen
        {
            get
            {
                return getInt16Eigenschaft(83, 0);
            }
        }

        public Int16 MitLagerBestandSollChargenAnzeigeDialog
        {
            get
            {
                return getInt16Eigenschaft(84, 0);
            }
        }

        public Int16 MitDialogBelegMemo
        {
            get
            {
                return getInt16Eigenschaft(85, 0);
            }
        }

        public bool IstBelegAutoSpeichernBeiMaxAnzahlPositioen
        {
            get
            {
                return getBoolEigenschaft(86, "IstBelegAutoSpeichernBeiMaxAnzahlPositioen", false);
            }
        }

        public string PruefungAeltestesVerfallsdatumAusgeschlosseneLagerorte
        {
            get
            {
                return getStringEigenschaft(89, "");
            }
        }

        public Int16 ChargeFormPositionCursor
        {
            get
            {
                return getInt16Eigenschaft(90, 0);
            }
        }

        public bool IstInVEEndeExistierendeNVEnotwendig
        {
            get
            {
                return getBoolEigenschaft(91, "IstInVEEndeExistierendeNVEnotwendig", false);
            }
        }

        public bool IstPPSZeitErfassungMitarbeiterBeibehalten
        {
            get
            {
                return getBoolEigenschaft(92, "IstPPSZeitErfassungMitarbeiterBeibehalten", false);
            }
        }


        public Int16 ArtikelLagerfuehrungPruefenModus
        {
            get
            {
                return getInt16Eigenschaft(93, 0);
            }
        }

        public bool IstErsteingabeExterneChargeBeibehalten
        {
            get
            {
                return getBoolEigenschaft(94, "IstErsteingabeExterneChargeBeibehalten", false);
            }
        }

        public bool IstErsteingabeChargeBeibehalten
        {
            get
            {
                return getBoolEigenschaft(95, "IstErsteingabeChargeBeibehalten", false);
            }
        }

        public Int16 ChargenAnalysenBeibehalten
        {
            get
            {
                return getInt16Eigenschaft(96, 0);
            }
        }

        public string PPSZeitErfassungFormularelementeinstellungen
        {
            get
            {
                return getStringEigenschaft(97, "");
            }
        }

        public Int16 USER_MengenvorschlagMDE_deaktivieren
        {
            get
            {
                return getInt16Eigenschaft(98, 0);
            }
        }

        public bool ChargeAiInterpreterTMPloesung
        {
            get
            {
                return getBoolEigenschaft(99, "ChargeAiInterpreterTMPloesung", false);
            }
        }

		/// <summary>
		/// Starts true and is never assigned by the constructor, so it stays true unless a caller
		/// changes it.
		/// </summary>
		public bool MitDialogUserFields = true;

        /// <summary>
        /// Per-instance cache for getBoolEigenschaft, keyed by property name. It holds boxed Int16
        /// values in the form getInt16Eigenschaft returns. Entries are added once and never
        /// refreshed or removed.
        /// </summary>
        Hashtable _htEigenschaften = new Hashtable();

        /// <summary>
        /// Reads the reader's current row, so the caller must already have positioned it on a row.
        /// Every column named here is read through the name indexer without a guard, so a column
        /// missing from the result set throws; IstSeon is the one exception.
        /// </summary>
        public Belegart(SqlCeDataReader dr, Pruefungen pruefungen, Eigenschaften eigenschaften)
        {
            // A null reader leaves every field at its type default, with strings null rather than
            // "". Pruefungen and _eigenschaften also stay unset.
            if (dr == null)
                return;

            // A closed reader is handled like a null one, with nothing copied.
            if (dr.IsClosed)
                return;

            // Upper-casing here matters because Kennzeichen is the lookup key that every
            // Eigenschaften call passes.
            Kennzeichen = (dr["Kennzeichen"] == System.DBNull.Value) ? "" : dr["Kennzeichen"].ToString().ToUpper();
            // A direct string cast, so the column must be a string or DBNull.
            Bezeichnung = (dr["Bezeichnung"] == System.DBNull.Value) ? "" : (string)dr["Bezeichnung"];

            // DBNull short-circuits to false. Any other value goes through Tools.KHKBooleanToBool,
            // the same decoding getBoolEigenschaft uses for stored settings.
            IstEKBeleg = (dr["IstEKBeleg"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstEKBeleg"]);
            IstVKBeleg = (dr["IstVKBeleg"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstVKBeleg"]);
            IstSonderBeleg = (dr["IstSonderBeleg"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstSonderBeleg"]);
            IstBestelldispo = (dr["IstBestelldispo"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstBestelldispo"]);
            IstLagerbewegung = (dr["IstLagerbewegung"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstLagerbewegung"]);
            MehrfachePalettenInBelegZulaessig = (dr["MehrfachePalettenInBelegZulaessig"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["MehrfachePalettenInBelegZulaessig"]);
            MehrfachePalettenInBelegPosZulaessig = (dr["MehrfachePalettenInBelegPosZulaessig"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["MehrfachePalettenInBelegPosZulaessig"]);
            IstInventur = (dr["IstInventur"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstInventur"]);
            IstLagerUmbuchung = (dr["IstLagerUmbuchung"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstLagerUmbuchung"]);
            IstSollBeleg = (dr["IstSollBeleg"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstSollBeleg"]);
            IstOhneEmpfaenger = (dr["IstOhneEmpfaenger"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstOhneEmpfaenger"]);
            MitNachweispflicht = (dr["MitNachweispflicht"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["MitNachweispflicht"]);

            // An unboxing cast: it works only when the column value is a boxed Int16, and an Int32
            // there would throw InvalidCastException.
            Bestandswirkung = (dr["Bestandswirkung"] == System.DBNull.Value) ? (short)0 : (Int16)dr["Bestandswirkung"];
            StandardBelegartKennzeichen = (dr["StandardBelegartKennzeichen"] == System.DBNull.Value) ? "" : dr["StandardBelegartKennzeichen"].ToString().ToUpper();
            StandardBelegartBezeichnung = (dr["StandardBelegartBezeichnung"] == System.DBNull.Value) ? "" : (string)dr["StandardBelegartBezeichnung"];

            IstAutoVerarbeiten = (dr["IstAutoVerarbeiten"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstAutoVerarbeiten"]);
            IstSammelbeleg = (dr["IstSammelbeleg"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstSammelbeleg"]);

            MitTransporteinheit = (dr["MitTransporteinheit"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["MitTransporteinheit"]);

            // Unlike the boolean columns, a DBNull here does not become false or 0 but the named
            // enum member Freigabe_Und_KeineFreigabe.
            FreigabeStatusZulaessigModus = (dr["FreigabeStatusZulaessigModus"] == System.DBNull.Value) ? Enumerations.FreigabeStatusZulaessigModus.Freigabe_Und_KeineFreigabe : (Enumerations.FreigabeStatusZulaessigModus)dr["FreigabeStatusZulaessigModus"];

            NichtVorhandenePalettenZulaessig = (dr["NichtVorhandenePalettenZulaessig"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["NichtVorhandenePalettenZulaessig"]);
            IstNeuePaletteAnlegenZulaessig = (dr["IstNeuePaletteAnlegenZulaessig"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstNeuePaletteAnlegenZulaessig"]);
            IstLagerplatzAenderbar = (dr["IstLagerplatzAenderbar"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstLagerplatzAenderbar"]);
            VorschlagLagerplatz = (dr["VorschlagLagerplatz"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["VorschlagLagerplatz"]);
            // Unboxes as int, so this column must deliver Int32 values.
            GrundlageID = (dr["GrundlageID"] == System.DBNull.Value) ? 0 : (int)dr["GrundlageID"];
            IstKommissionierung = (dr["IstKommissionierung"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstKommissionierung"]);
            IstPalettenFreigabe = (dr["IstPalettenFreigabe"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstPalettenFreigabe"]);

            IstPPS = (dr["IstPPS"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstPPS"]);
            IstPpsVerladungVK = (dr["IstPpsVerladungVK"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstPpsVerladungVK"]);
            IstPpsRueckmeldung = (dr["IstPpsRueckmeldung"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstPpsRueckmeldung"]);

            IstAktiveCharge = (dr["IstAktiveCharge"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstAktiveCharge"]);

            MaxMenge = (dr["MaxMenge"] == System.DBNull.Value) ? 0 : (int)dr["MaxMenge"];

            IstFalscheArtikelZulaessig = (dr["IstFalscheArtikelZulaessig"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstFalscheArtikelZulaessig"]);

            InfoLabel1 = (dr["InfoLabel1"] == System.DBNull.Value) ? "" : (string)dr["InfoLabel1"];
            InfoField1 = (dr["InfoField1"] == System.DBNull.Value) ? "" : (string)dr["InfoField1"];
            IstInfoField1Aenderbar = (dr["IstInfoField1Aenderbar"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstInfoField1Aenderbar"]);
            InfoLabel2 = (dr["InfoLabel2"] == System.DBNull.Value) ? "" : (string)dr["InfoLabel2"];
            InfoField2 = (dr["InfoField2"] == System.DBNull.Value) ? "" : (string)dr["InfoField2"];
            IstInfoField2Aenderbar = (dr["IstInfoField2Aenderbar"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstInfoField2Aenderbar"]);
            IstMDEBelegNichtSpeichern = (dr["IstMDEBelegNichtSpeichern"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstMDEBelegNichtSpeichern"]);

            SelektionSollBelege = (dr["SelektionSollBelege"] == System.DBNull.Value) ? 0 : (int)dr["SelektionSollBelege"];
            SelektionSollBelegPositionen = (dr["SelektionSollBelegPositionen"] == System.DBNull.Value) ? 0 : (int)dr["SelektionSollBelegPositionen"];

            // A short field paired with a short unboxing cast, so the column must be Int16.
            IstLagerBestandAnzeigeDialog = (dr["IstLagerBestandAnzeigeDialog"] == System.DBNull.Value) ? (short)0 : (short)dr["IstLagerBestandAnzeigeDialog"];
            IstLagerBestandAnzeigeInMengeFeld = (dr["IstLagerBestandAnzeigeInMengeFeld"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstLagerBestandAnzeigeInMengeFeld"]);

            MitPruefungAeltestesVerfallsdatum = (dr["MitPruefungAeltestesVerfallsdatum"] == System.DBNull.Value) ? (short)0 : (short)dr["MitPruefungAeltestesVerfallsdatum"];

            MitMHDListeBeiArtikelEingabe = (dr["MitMHDListeBeiArtikelEingabe"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["MitMHDListeBeiArtikelEingabe"]);

            DefaultEmpfaenger = (dr["DefaultEmpfaenger"] == System.DBNull.Value) ? "" : (string)dr["DefaultEmpfaenger"];

            PruefPalInBest = (dr["PruefPalInBest"] == System.DBNull.Value) ? 0 : (int)dr["PruefPalInBest"];

            DefaultLadungstraeger = (dr["DefaultLadungstraeger"] == System.DBNull.Value) ? "" : (string)dr["DefaultLadungstraeger"];

            MitPalettenPicken = (dr["MitPalettenPicken"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["MitPalettenPicken"]);

            PalInPalWirkung = (dr["PalInPalWirkung"] == System.DBNull.Value) ? 0 : (int)dr["PalInPalWirkung"];

            MengeArt = (dr["MengeArt"] == System.DBNull.Value) ? 0 : (int)dr["MengeArt"];

            IstLagerbestandPruefen = (dr["IstLagerbestandPruefen"] == System.DBNull.Value) ? 0 : (int)dr["IstLagerbestandPruefen"];

            DefaultZiellagerplatzID = (dr["DefaultZiellagerplatzID"] == System.DBNull.Value) ? 0 : (int)dr["DefaultZiellagerplatzID"];

            MitUnterschrift = (dr["MitUnterschrift"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["MitUnterschrift"]);

            MitPreis = (dr["MitPreis"] == System.DBNull.Value) ? (short)0 : (short)dr["MitPreis"];

            StammdatenAendern = (dr["StammdatenAendern"] == System.DBNull.Value) ? (short)0 : (short)dr["StammdatenAendern"];

            OnlineEtikettierung = (dr["OnlineEtikettierung"] == System.DBNull.Value) ? (short)0 : (short)dr["OnlineEtikettierung"];

            SollBelegBrowserID = (dr["SollBelegBrowserID"] == System.DBNull.Value) ? 0 : (int)dr["SollBelegBrowserID"];

            IstSollPositionenZusammenfassen = (dr["IstSollPositionenZusammenfassen"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstSollPositionenZusammenfassen"]);

            MaxAnzahlPositionen = (dr["MaxAnzahlPositionen"] == System.DBNull.Value) ? 0 : (int)dr["MaxAnzahlPositionen"];

            MinAnzahlPositionen = (dr["MinAnzahlPositionen"] == System.DBNull.Value) ? 0 : (int)dr["MinAnzahlPositionen"];

            GesperrteLagerplaetzeZulaessig = (dr["GesperrteLagerplaetzeZulaessig"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["GesperrteLagerplaetzeZulaessig"]);

            // Same DBNull-to-0 mapping as the other Int16 fields, written with an explicit outer
            // cast around the conditional.
            PpsLagerplatzFestlegen = (Int16)(dr["PpsLagerplatzFestlegen"] == System.DBNull.Value ? 0 : (Int16)dr["PpsLagerplatzFestlegen"]);

            IstChargenWareneinsatz = (dr["IstChargenWareneinsatz"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstChargenWareneinsatz"]);

            SeriennummernWareneinsatzModus = (dr["SeriennummernWareneinsatzModus"] == System.DBNull.Value) ? (short)0 : (short)dr["SeriennummernWareneinsatzModus"];

            OnlineKommissionierungModus = (dr["OnlineKommissionierungModus"] == System.DBNull.Value) ? (short)0 : (short)dr["OnlineKommissionierungModus"];
            
            ZielbelegFortsetzenModus = (dr["ZielbelegFortsetzenModus"] == System.DBNull.Value) ? (short)0 : (short)dr["ZielbelegFortsetzenModus"];

            ScanModus = (dr["ScanModus"] == System.DBNull.Value) ? (short)0 : (short)dr["ScanModus"];

            IstVersandVK = (dr["IstVersandVK"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstVersandVK"]);

            VersandVKBrowserID = (dr["VersandVKBrowserID"] == System.DBNull.Value) ? 0 : (int)dr["VersandVKBrowserID"];

            OnlineProduktionModus = (dr["OnlineProduktionModus"] == System.DBNull.Value) ? (short)0 : (short)dr["OnlineProduktionModus"];

            SollVersandeinheitenModus = (dr["SollVersandeinheitenModus"] == System.DBNull.Value) ? (short)0 : (short)dr["SollVersandeinheitenModus"];

            SollSeriennummernModus = (dr["SollSeriennummernModus"] == System.DBNull.Value) ? (short)0 : (short)dr["SollSeriennummernModus"];

            ToleranzPruefung = (dr["ToleranzPruefung"] == System.DBNull.Value) ? (short)0 : (short)dr["ToleranzPruefung"];

            ArtikelZuLagerplatzModus = (dr["ArtikelZuLagerplatzModus"] == System.DBNull.Value) ? (short)0 : (short)dr["ArtikelZuLagerplatzModus"];

            SollbelegSperrModus = (dr["SollbelegSperrModus"] == System.DBNull.Value) ? (short)0 : (short)dr["SollbelegSperrModus"];

            MengeAenderbarModus = (dr["MengeAenderbarModus"] == System.DBNull.Value) ? (short)0 : (short)dr["MengeAenderbarModus"];

            IstPositionAutoBestaetigen = (dr["IstPositionAutoBestaetigen"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstPositionAutoBestaetigen"]);

            ChargenAnalysenModus = (dr["ChargenAnalysenModus"] == System.DBNull.Value) ? (short)0 : (short)dr["ChargenAnalysenModus"];

            ZeitErfassungModus = (dr["ZeitErfassungModus"] == System.DBNull.Value) ? (short)0 : (short)dr["ZeitErfassungModus"];

            // Unboxes as short and stores the value into the int field SollChargenModus.
            SollChargenModus = dr["SollChargenModus"] == System.DBNull.Value ? 0 : (short)dr["SollChargenModus"];

            MultiBelegModus = (dr["MultiBelegModus"] == System.DBNull.Value) ? (short)0 : (short)dr["MultiBelegModus"];

            LadungstraegerAbfrageModus = (dr["LadungstraegerAbfrageModus"] == System.DBNull.Value) ? (short)0 : (short)dr["LadungstraegerAbfrageModus"];

            // Reading IstSeon is wrapped so that any exception from the indexer or the conversion
            // is swallowed. In that case IstSeon keeps its default false while the rest of
            // construction continues.
            try
            {
                IstSeon = (dr["IstSeon"] == System.DBNull.Value) ? false : Tools.KHKBooleanToBool(dr["IstSeon"]);
            }
            catch
            {
            }

            #region Compatibilitaet
            // Maps a stored -1 to 0 before the OnlineProduktionModus checks below.
            if (MengeArt == -1)
            {
                MengeArt = 0;
            }

            // OnlineProduktionModus 4 forces MengeArt to 2 whatever the column held. For example,
            // MengeArt -1 with mode 4 becomes 0 and then 2.
            if (OnlineProduktionModus == 4)
            {
                MengeArt = 2;
            }

            // Mode 5 forces MengeArt to 3. Modes 4 and 5 exclude each other, so at most one of
            // these overrides applies.
            if (OnlineProduktionModus == 5)
            {
                MengeArt = 3;
            }
            // Collapses every non-zero lock mode to 1. A stored 2 or -1 both end up as 1.
            if(SollbelegSperrModus != 0)
            {
                SollbelegSperrModus = 1;
            }

            #endregion

            #region Eigenschaften
            // Assigned last, after every column read. The Eigenschaft-backed properties become
            // usable only once the constructor has run to this point.
            this.Pruefungen = pruefungen;
            this._eigenschaften = eigenschaften;
            #endregion

        }

        /// <summary>
        /// Resolves a boolean setting once per instance. The first call fetches it as Int16 and
        /// stores the raw short under eigenschaftName; later calls decode the cached short without
        /// querying Eigenschaften again. The cache key is the name, not the ID.
        /// </summary>
        private bool getBoolEigenschaft(short eigenschaftID, string eigenschaftName, bool defaulReturnValue)
        {
            short Wert = 0;

            // Cache hit: no Eigenschaften lookup takes place, so store changes after the first
            // read are not seen here.
            if (this._htEigenschaften.ContainsKey(eigenschaftName))
            {
                // The cached value was boxed as Int16 by the Add below, so unboxing it as short
                // matches.
                Wert = (short)this._htEigenschaften[eigenschaftName];

                return Tools.KHKBooleanToBool(Wert);
            }
            else
            {
                // The bool default is first converted with BoolToKHKbool so it passes through the
                // same KHKBooleanToBool decoding as a stored value. An initialized value that
                // fails to parse arrives as 0 instead of the default.
                Wert = this.getInt16Eigenschaft(eigenschaftID, Tools.BoolToKHKbool(defaulReturnValue));

                // Only reached when the key is absent, so within one call sequence each name is
                // added once.
                this._htEigenschaften.Add(eigenschaftName, Wert);

                return Tools.KHKBooleanToBool(Wert);
            }
        }

        /// <summary>
        /// Returns the parsed setting for eigenschaftID under the current Kennzeichen. The default
        /// applies only when the setting is not initialized; a parse failure returns 0.
        /// </summary>
        private Int16 getInt16Eigenschaft(short eigenschaftID, short defaulReturnValue)
        {
            Int16 Wert = 0;
            // The code reads IsInitialize and Wert from the result directly, with no null check.
            Eigenschaft e = this._eigenschaften.GetEigenschaft(eigenschaftID, this.Kennzeichen);

            // IsInitialize decides between parsing Wert and using the caller's default.
            if (e.IsInitialize)
            {
                try
                {
                    // Int16.Parse throws on null, on non-numeric text and on values outside -32768
                    // to 32767. For example, "70000" or "abc" both take the catch path.
                    Wert = Int16.Parse(e.Wert);
                }
                catch
                {
                    // A parse failure gives 0, not defaulReturnValue. For
                    // FertigungsauftragIDAbfrageModus, bad text therefore yields 0 while a missing
                    // setting yields -1.
                    Wert = 0;
                }
            }
            else
                Wert = defaulReturnValue;

            return Wert;
        }

        /// <summary>
        /// Same flow as getInt16Eigenschaft, but it parses with int.Parse. For example, "40000"
        /// returns 40000 here, while the Int16 variant returns 0; the short default is widened.
        /// </summary>
        private int getInt32Eigenschaft(short eigenschaftID, short defaulReturnValue)
        {
            int Wert = 0;
            Eigenschaft e = this._eigenschaften.GetEigenschaft(eigenschaftID, this.Kennzeichen);

            if (e.IsInitialize)
            {
                try
                {
                    // int.Parse failures, including null, non-numeric text and Int32 overflow,
                    // fall through to 0 below.
                    Wert = int.Parse(e.Wert);
                }
                catch
                {
                    Wert = 0;
                }
            }
            else
                Wert = defaulReturnValue;

            return Wert;
        }

        /// <summary>
        /// Uses no parsing, so an initialized setting is returned verbatim, including an empty or
        /// null Wert. The default is used only when IsInitialize is false.
        /// </summary>
        private string getStringEigenschaft(short eigenschaftID, string defaulReturnValue)
        {
            string Wert = string.Empty;
            Eigenschaft e = this._eigenschaften.GetEigenschaft(eigenschaftID, this.Kennzeichen);

            if (e.IsInitialize)
            {
                // Wert is passed through unchanged, with no trimming or case change.
                Wert = e.Wert;
            }
            else
                Wert = defaulReturnValue;

            return Wert;
        }




    }
}
