/*
 * Holds the numeric codes that the app compares with database columns, settings and message ids.
 * Real enums give typed values. The nested static classes hold int constants that can be compared
 * with numeric values without a cast. Several holders give two names the same number, and some
 * names appear in two holders with different numbers, so a stored value must be read through the
 * holder it belongs to. Only constants are declared here, and nothing runs.
 */
using System;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// The app's enumerations. Values stored in database columns are the numbers that 053's SQL
    /// scripts use. Message numbers are ids of abaSysMessages (rows in 053's abaSync_Texte.sql).
    /// Modes that the code compares with short columns are constant holders.
    /// </summary>
    public class Enumerations
    {
        public static class AbaBoolean
        {
            /// <summary>
            /// True is stored as -1 and not as 1, so a column compared with this must hold -1 to
            /// mean yes.
            /// </summary>
            public const int Ja = -1;
        }

        /// <summary>
        /// Four levels numbered 0 to 3: no check, a message, a yes/no question, and refusing the
        /// input.
        /// </summary>
        public static class AnzahlArtikelProLagerplatz
        {
            public const int KeinCheck = 0;
            public const int mitMeldung = 1;
            public const int mitJaNeinFrage = 2;
            public const int mitUnzulässig = 3;
        }

        /// <summary>
        /// Numbers the steps of a work operation from 0 to 5. These numbers differ from
        /// Typ_MDeRueckmeldungen (Zeit 1, Stillstand 5), so an Arbeitsgang value cannot be written
        /// as a feedback Typ without mapping it.
        /// </summary>
        public enum Arbeitsgang
        {
            Begin = 0,
            StillstandBegin = 1,
            StillstandEnde = 2,
            Ende = 3,
            Pausebegin = 4,
            PauseEnde = 5
        }

        public static class ArtikelZuLagerplatzMode
        {
            public const int MitArtikelLagerplatz = 1;
            public const int MitPalettenLagerplatz = 2;
        }

        public static class BelegArt_AenderbarModus
        {
            public const int Ja = 0;
        }

        public static class BelegArt_ArtikelZuLagerplatzModus
        {
            public const int Artikel = 1;
            public const int PalettenZuArtikel = 2;
        }

        /// <summary>
        /// Only the values 1 and 3 have names here. Chargenpflicht.AusVorhanden is also 3.
        /// </summary>
        public static class BelegArt_Chargenpflicht
        {
            public const int FremdeChargeMitVorschlag = 3;
            public const int ChargeEigener = 1;
        }

        /// <summary>
        /// Abschreibung is a PositionTyp with the value 8, not an int, so it compares directly with
        /// PositionTyp variables.
        /// </summary>
        public static class BelegTyp
        {
            public const PositionTyp Abschreibung = PositionTyp.Abschreibung;
        }

        // Values of abaMDEBelegarten.IstLagerBestandAnzeigeDialog: 0 is no stock dialog (frmMain.BelPosMenu); the form opens the
        // pallet stock at 2 and the parent-pallet stock at 5, named in LagerBestandAnzeigeKey (frmMain.Pruefungen.Sollbeleg).
        public static class BestandAnzeigeDialog
        {
            public const int Automatisch = 8;
            public const int ArtikelBestand = 1;
        }

        /// <summary>
        /// Ausfassung and Keine both equal 0, so a stored 0 cannot tell them apart, and ToString of
        /// 0 may return either name. Entnahme and Zugang carry opposite signs, -1 and 1.
        /// </summary>
        public enum Bestandswirkung
        {
            Ausfassung = 0,
            Entnahme = -1,
            Keine = 0,
            Zugang = 1,
            Bestandsrelevant = 4
        }

        public static class ChargeCheck
        {
            public const int No = 0;
        }

        /// <summary>
        /// Uses the same names as ChargeRestlaufzeitModesEigenschaft but with other numbers.
        /// Verfalsdatum is 3 here and 0 there, so casting a value from one enum to the other
        /// changes its meaning.
        /// </summary>
        public enum ChargeRestlaufzeitModes
        {
            AuslieferterminHersteller = 0,
            AuslieferterminZentrallager = 1,
            AuslieferterminVerkaufsstelle = 2,
            Verfalsdatum = 3
        }

        public enum ChargeRestlaufzeitModesEigenschaft
        {
            Verfalsdatum = 0,
            AuslieferterminHersteller = 1,
            AuslieferterminZentrallager = 2,
            AuslieferterminVerkaufsstelle = 3
        }

        public static class ChargeStockTaking_Values
        {
            public const int UserCharge = 3;
        }

        /// <summary>
        /// KeineCharge and Nein are both 0, so either name matches the same stored value.
        /// </summary>
        public static class ChargenPflicht
        {
            public const int KeineCharge = 0;
            public const int Nein = 0;
        }

        public static class Chargenpflicht
        {
            public const int AusVorhanden = 3;
        }

        /// <summary>
        /// Follows the same 0, 1, 2 scheme as VeZuUnverarbeitetenBelegenPruefen: none, a message,
        /// or a yes/no question.
        /// </summary>
        public static class FAZuUnverarbeitetenBelegenPruefen
        {
            public const int none = 0;
            public const int withMessage = 1;
            public const int withJaNeinFrage = 2;
        }

        public static class FertigungsauftragIDAbfrageModus
        {
            public const int KopfEingabe = 0;
        }

        // stored in smallint columns (abaPaletten, KHKChargen), which the app unboxes straight into this type
        public enum FreigabeStatus : short
        {
            Gesperrt = 2,
            Ungeprueft = 0,
            Freigegeben = 1,
            Sonderfreigabe = 3,
            Unbekannt = -1
        }

        /// <summary>
        /// Each flag equals 1 shifted left by the matching FreigabeStatus value, so Ungeprueft 0
        /// gives 1 and Gesperrt 2 gives 4. Allowed statuses combine with OR, so Ungeprueft together
        /// with Freigegeben gives 3.
        /// </summary>
        [Flags]
        public enum FreigabeStatusZulaessigModus
        {
            Gesperrt = 4,
            Ungeprueft = 1,
            Freigegeben = 2,
            Sonderfreigabe = 8,
            /// <summary>
            /// 15 is 1 + 2 + 4 + 8, which allows all four statuses at once.
            /// </summary>
            Freigabe_Und_KeineFreigabe = 15
        }

        public enum Grundlage
        {
            Productions_Identifikation = 1100
        }

        public static class HauptlagerGegenZiellagerPruefen
        {
            public const int Nein = 0;
            /// <summary>
            /// Three answers numbered 0 to 2: no, no but stays open, and ask.
            /// </summary>
            public const int NeinBleibtOfen = 1;
            public const int Nachfragen = 2;
        }

        public enum KHKTypecode
        {
            KHKBoll = 11,
            KHKInt16 = 2,
            KHKInt32 = 3,
            KHKDecimal = 131,
            KHKDatetime = 7,
            KHKString = 202
        }

        public static class LadungstraegerTyp
        {
            public const int Palette = 0;
        }

        /// <summary>
        /// Keys run from 1 to 7. The pallet key 2 and the parent-pallet key 5 each have a
        /// release-status variant one number higher, 3 and 6.
        /// </summary>
        public static class LagerBestandAnzeigeKey
        {
            public const int LagerpltazbestandPalette = 2;
            public const int LagerpltazbestandPaletteMitFreigabestatus = 3;
            public const int LagerpltazbestandVaterpalette = 5;
            public const int LagerpltazbestandVaterpaletteMitFreigabestatus = 6;
            public const int LagerpltazbestandArtikelJestMitSeriennummer = 4;
            public const int LagerpltazbestandArtikelJestMitFreigabestatus = 7;
            public const int Lagerpltazbestand = 1;
        }

        public static class MDEInventurmethode
        {
            public const int Permanent = 0;
        }

        public enum MDELadungstraegerVerursacher
        {
            Auto = 0,
            Lieferung = 1,
            Ruecknahme = 2,
            ManuellLief = 3,
            ManuellRueck = 4
        }

        public static class MDEMeldungen
        {
            public const int RESERVIERUNGEN_SYNCHRONISIEREN = 5811;
        }

        /// <summary>
        /// The declaration order is not the numeric order. Basis is 0, VK is 1, VP is 2 and Lager
        /// is 3.
        /// </summary>
        public enum MDEMengeArten
        {
            MDEMengeArtLager = 3,
            MDEMengeArtBasis = 0,
            MDEMengeArtVK = 1,
            MDEMengeArtVP = 2
        }

        public static class MDEPositionsArt
        {
            public const int mdeKornikommmisionierung = 0;
        }

        public static class MandantEigenschaftBDE
        {
            public const int Standardwert = 250203901;
        }

        public static class MandantenEigenschaft
        {
            public const int PermanenteInventur = 250203900;
        }

        public enum MdeTyp
        {
            Arbeitsgang = 1
        }

        /// <summary>
        /// A consecutive block of ids from 5700 to 5717. The VE checks use 5712 to 5717 in pairs,
        /// with the plain message first and the follow-up question one number higher.
        /// </summary>
        public static class MessageNr
        {
            public const int FrageLagerplaetzeBestatdNull = 5700;
            public const int LagerIstGesperrt = 5701;
            public const int LagerIstGesperrtInventur = 5702;
            public const int UmbuchungInVerbotesLager = 5703;
            public const int FrageArtikelKeineAktiveFARegistiert = 5704;
            public const int FrageKeineArtikelviehfaltInAnLagerplatz = 5705;
            public const int NachFrageKeineArtikelviehfaltAnLagerplatz = 5706;
            public const int KeineArtikelviehfaltAnLagerplatz = 5707;
            public const int MeldungUnverarbeitetBelegeMitFehler = 5708;
            public const int MeldungFailQueries = 5709;
            public const int NachFragePositionBeibehaltenOderEntfernen = 5710;
            public const int MeldungKeinCheckMoeglich = 5711;
            public const int VeZuUnverarbeitetenBelegenMitFehler = 5712;
            public const int NachFrageVeZuUnverarbeitetenBelegenMitFehler = 5713;
            public const int VeZuUnverarbeitetenExtern = 5714;
            public const int NachFrageVeZuUnverarbeitetenExtern = 5715;
            public const int VeZuFertigungsauftragOhneReservierungMitMeldung = 5716;
            public const int VeZuFertigungsauftragOhneReservierungNachFrage = 5717;
        }

        public enum Messages
        {
            AnzahlIstUngueltig = 5812
        }

        public static class MitPruefungBestandAufZielLager
        {
            public const int MitPruefNone = 0;
        }

        public static class MitPruefungLagerInZiel
        {
            public const int None = 0;
        }

        public static class Modus
        {
            public const int Aus = 0;
        }

        public static class OnlineKommissionierungMode
        {
            public const int AusKeinemBeleg = 0;
        }

        /// <summary>
        /// 0 means no mode, 1 starts the picking and 2 starts it as a simulation.
        /// </summary>
        public static class OnlineKommissionierungModus
        {
            public const int KeinModus = 0;
            public const int Startet = 1;
            public const int StarteSimulation = 2;
        }

        public static class OnlineModus
        {
            public const int ArbeitsauftragsPositionAufloesen = 1;
            public const int Keine = 0;
        }

        /// <summary>
        /// ProduktionAusDirektproduktion and AuflistenVirtuelleProdAusMasterDB are both 2, so a
        /// setting of 2 matches both names in a comparison.
        /// </summary>
        public static class OnlineProduktionMode
        {
            public const int ProduktionAusDirektproduktion = 2;
            public const int AuflistenVirtuelleProdAusReplica = 1;
            public const int AuflistenVirtuelleProdAusMasterDB = 2;
            public const int MitFertigmeldungEinerRessource = 3;
        }

        public static class OnlineProduktionsModus
        {
            public const int AbBDEBelegtyp = 0;
        }

        public static class POSType
        {
            public const int Kommisionierungbeginn = 1001;
        }

        /// <summary>
        /// Eight feedback types numbered 0 to 7. BelegPositionReferenzPpsRueckmeldung stores one of
        /// them in its short Typ field.
        /// </summary>
        public enum PPS_RUECK_TYPEN
        {
            PPS_RUECK_TYP_AP = 0,
            PPS_RUECK_TYP_AR = 1,
            PPS_RUECK_TYP_KO = 2,
            PPS_RUECK_TYP_FF = 3,
            PPS_RUECK_TYP_SS = 4,
            PPS_RUECK_TYP_FM = 5,
            PPS_RUECK_TYP_GFM = 6,
            PPS_RUECK_TYP_GFM2 = 7
        }

        public static class PalInPalWirkung
        {
            public const int AufZiel = 1;
        }

        public static class PaletteApplikatorMDE
        {
            public const int LnvName = 0;
        }

        public static class PalettenlagerInZielPruefung
        {
            public const int Nein = 0;
        }

        /// <summary>
        /// Position types numbered 0 to 8. BelegPosition.Sollposition.Artikelnummer is an alias of
        /// Artikel (2), and BelegTyp.Abschreibung is an alias of Abschreibung (8).
        /// </summary>
        public enum PositionTyp
        {
            AppPalette = 0,
            MischPalette = 1,
            Artikel = 2,
            Ware = 3,
            Palette = 4,
            MishPaletteMitEinzelnePosition = 5,
            Ausgang = 6,
            VE = 7,
            Abschreibung = 8
        }

        /// <summary>
        /// 0 means no check on the target stock. The named reactions are 1 to abort, 2 to ask back
        /// and 3 to show a hint.
        /// </summary>
        public static class PruefeBestandAufZielLager
        {
            public const int Keine = 0;
            public const int Abbrechen = 1;
            public const int Rueckfragen = 2;
            public const int Hinweis = 3;
        }

        /// <summary>
        /// Six modes numbered 0 to 5. They choose whether the oldest expiry date is checked, and
        /// whether it is taken from batch stock, from pallet stock, or from one when the other does
        /// not exist.
        /// </summary>
        public static class PruefungMitAeltestesVerfallsdatum
        {
            public const int NichtPruefen = 0;
            public const int JaAusChargenBestand = 1;
            public const int JaWennChargenBestandNichtExistAusPalettenBestand = 2;
            public const int UnterBestandAusChargenBestandJaAusPalettenBestandNein = 3;
            public const int JaAusPalettenBestand = 4;
            public const int NeinWennChargenBestandNichtExistAusPalettenBestand = 5;
        }

        public static class Pruefungen
        {
            public const int LagerplatzBelegt = 1041;
        }

        public static class ReservationCheck
        {
            public const int No = 0;
        }

        /// <summary>
        /// Only 1, 2, 5 and 6 have names here. Values 5 and 6 are the question and warning forms
        /// that show only the cause.
        /// </summary>
        public static class ReservierungPruefen
        {
            public const int MitFrage = 1;
            public const int MitWarnung = 2;
            public const int AnzeigeNurVerursacherBeiFrage = 5;
            public const int AnzeigeNurVerursacherBeiWarning = 6;
        }

        public static class RestLaufzeitPruefen
        {
            public const int None = 0;
        }

        public enum ScanModus
        {
            Scan2Go = 1
        }

        /// <summary>
        /// 1 shows the serial numbers at the document header and 2 at the position.
        /// </summary>
        public static class SeriennummernWareneinsatzModus
        {
            public const int BelegKopfAnzeigen = 1;
            public const int BelegPosAnzeigen = 2;
        }

        /// <summary>
        /// Four control states numbered 0 to 3 for online picking.
        /// </summary>
        public enum ShowControllOnlineKommissionierung
        {
            ShowVEEnde = 0,
            ShowSpeichern = 1,
            ShowVEStart = 2,
            ShowSpeichernOhneStart = 3
        }

        public static class SollChargenMode
        {
            public const int Optional = 0;
        }

        public static class SollbelegSperrArt
        {
            public const int PositionImmerSperren = 1;
        }

        public static class StammTyp
        {
            public const int LIVEUnterschrift = 0;
            public const int LIVEVeOrganisation = 1;
        }

        public static class StuecklistenTyp
        {
            public const int Unterposition = 0;
        }

        /// <summary>
        /// Five list types numbered 0 to 4. The three batch types come first and the resource and
        /// production lists follow.
        /// </summary>
        public static class Stuecklistentyp
        {
            public const int EingangBatch = 0;
            public const int EingangBatchEinlagerung = 1;
            public const int EingangBatchAuslagerung = 2;
            public const int Ressorcenliste = 3;
            public const int Fertigungsliste = 4;
        }

        public static class VeReservierungPruefen
        {
            public const int none = 0;
        }

        /// <summary>
        /// Uses the same none, message and yes/no question scheme, 0 to 2, as the other check
        /// holders.
        /// </summary>
        public static class VeZuFertigungsauftragReservierungPruefen
        {
            public const int None = 0;
            public const int WitMeldung = 1;
            public const int WitJaNeinFrage = 2;
        }

        public static class VeZuUnverarbeitetenBelegenPruefen
        {
            public const int none = 0;
            public const int withMessage = 1;
            public const int withJaNeinFrage = 2;
        }

        public static class VorschlagAufSollPosition
        {
            public const int Nein = 0;
        }

        public static class ZielbelegDrucken
        {
            public const int Nein = 0;
            public const int Ja = 1;
            public const int Bearbeitung = 2;
            public const int Abschluss = 3;
        }

        public static class ZielbelegFortsetzenMode
        {
            public const int AusKeinemBeleg = 0;
        }
    }
}
