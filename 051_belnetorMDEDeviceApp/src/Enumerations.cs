using System;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// The app's enumerations. Values stored in database columns are listed in
    /// /work/team/mde-enums.md (the SQL scripts use the same numbers). Message numbers are ids of
    /// abaSysMessages.
    /// </summary>
    public class Enumerations
    {
        public enum AbaBoolean
        {
            Ja = -1
        }

        public enum AnzahlArtikelProLagerplatz
        {
            KeinCheck = 0,
            mitMeldung = 1,
            mitJaNeinFrage = 2,
            mitUnzulässig = 3
        }

        public enum Arbeitsgang
        {
            Begin = 0,
            StillstandBegin = 1,
            StillstandEnde = 2,
            Ende = 3,
            Pausebegin = 4,
            PauseEnde = 5
        }

        public enum ArtikelZuLagerplatzMode
        {
            MitArtikelLagerplatz = 0,
            MitPalettenLagerplatz = 1
        }

        public enum BelegArt_AenderbarModus
        {
            Ja = 0
        }

        public enum BelegArt_ArtikelZuLagerplatzModus
        {
            Artikel = 0,
            PalettenZuArtikel = 1
        }

        public enum BelegArt_Chargenpflicht
        {
            FremdeChargeMitVorschlag = 0,
            ChargeEigener = 1
        }

        public enum BelegTyp
        {
            Abschreibung = 0
        }

        public enum BestandAnzeigeDialog
        {
            Automatisch = 0,
            ArtikelBestand = 1
        }

        public enum Bestandswirkung
        {
            Ausfassung = 0,
            Entnahme = 1,
            Keine = 2,
            Zugang = 3,
            Bestandsrelevant = 4
        }

        public enum ChargeCheck
        {
            No = 0
        }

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

        public enum ChargeStockTaking_Values
        {
            UserCharge = 0
        }

        public enum ChargenPflicht
        {
            KeineCharge = 0,
            Nein = 1
        }

        public enum Chargenpflicht
        {
            AusVorhanden = 0
        }

        public enum FAZuUnverarbeitetenBelegenPruefen
        {
            none = 0,
            withMessage = 1,
            withJaNeinFrage = 2
        }

        public enum FertigungsauftragIDAbfrageModus
        {
            KopfEingabe = 0
        }

        public enum FreigabeStatus
        {
            Gesperrt = 2,
            Ungeprueft = 0,
            Freigegeben = 1,
            Sonderfreigabe = 3,
            Unbekannt = -1
        }

        [Flags]
        public enum FreigabeStatusZulaessigModus
        {
            Gesperrt = 4,
            Ungeprueft = 1,
            Freigegeben = 2,
            Sonderfreigabe = 8,
            Freigabe_Und_KeineFreigabe = 15
        }

        public enum HauptlagerGegenZiellagerPruefen
        {
            Nein = 0,
            NeinBleibtOfen = 1,
            Nachfragen = 2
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

        public enum LadungstraegerTyp
        {
            Palette = 0
        }

        public enum LagerBestandAnzeigeKey
        {
            LagerpltazbestandPalette = 0,
            LagerpltazbestandPaletteMitFreigabestatus = 1,
            LagerpltazbestandVaterpalette = 2,
            LagerpltazbestandVaterpaletteMitFreigabestatus = 3,
            LagerpltazbestandArtikelJestMitSeriennummer = 4,
            LagerpltazbestandArtikelJestMitFreigabestatus = 5,
            Lagerpltazbestand = 6
        }

        public enum MDEInventurmethode
        {
            Permanent = 0
        }

        public enum MDELadungstraegerVerursacher
        {
            Auto = 0,
            Lieferung = 1,
            Ruecknahme = 2,
            ManuellLief = 3,
            ManuellRueck = 4
        }

        public enum MDEMeldungen
        {
            RESERVIERUNGEN_SYNCHRONISIEREN = 0
        }

        public enum MDEMengeArten
        {
            MDEMengeArtLager = 1,
            MDEMengeArtBasis = 0,
            MDEMengeArtVK = 2,
            MDEMengeArtVP = 3
        }

        public enum MDEPositionsArt
        {
            mdeKornikommmisionierung = 0
        }

        public enum MandantEigenschaftBDE
        {
            Standardwert = 0
        }

        public enum MandantenEigenschaft
        {
            PermanenteInventur = 0
        }

        public enum MdeTyp
        {
            Arbeitsgang = 0
        }

        public enum MessageNr
        {
            FrageLagerplaetzeBestatdNull = 5700,
            LagerIstGesperrt = 5701,
            LagerIstGesperrtInventur = 5702,
            UmbuchungInVerbotesLager = 5703,
            FrageArtikelKeineAktiveFARegistiert = 5704,
            FrageKeineArtikelviehfaltInAnLagerplatz = 5705,
            NachFrageKeineArtikelviehfaltAnLagerplatz = 5706,
            KeineArtikelviehfaltAnLagerplatz = 5707,
            MeldungUnverarbeitetBelegeMitFehler = 5708,
            MeldungFailQueries = 5709,
            NachFragePositionBeibehaltenOderEntfernen = 5710,
            MeldungKeinCheckMoeglich = 5711,
            VeZuUnverarbeitetenBelegenMitFehler = 5712,
            NachFrageVeZuUnverarbeitetenBelegenMitFehler = 5713,
            VeZuUnverarbeitetenExtern = 5714,
            NachFrageVeZuUnverarbeitetenExtern = 5715,
            VeZuFertigungsauftragOhneReservierungMitMeldung = 5716,
            VeZuFertigungsauftragOhneReservierungNachFrage = 5717
        }

        public enum Messages
        {
            AnzahlIstUngueltig = 0
        }

        public enum MitPruefungBestandAufZielLager
        {
            MitPruefNone = 0
        }

        public enum MitPruefungLagerInZiel
        {
            None = 0
        }

        public enum Modus
        {
            Aus = 0
        }

        public enum OnlineKommissionierungMode
        {
            AusKeinemBeleg = 0
        }

        public enum OnlineKommissionierungModus
        {
            KeinModus = 0,
            Startet = 1,
            StarteSimulation = 2
        }

        public enum OnlineModus
        {
            ArbeitsauftragsPositionAufloesen = 0,
            Keine = 1
        }

        public enum OnlineProduktionMode
        {
            ProduktionAusDirektproduktion = 0,
            AuflistenVirtuelleProdAusReplica = 1,
            AuflistenVirtuelleProdAusMasterDB = 2,
            MitFertigmeldungEinerRessource = 3
        }

        public enum OnlineProduktionsModus
        {
            AbBDEBelegtyp = 0
        }

        public enum POSType
        {
            Kommisionierungbeginn = 0
        }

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

        public enum PalInPalWirkung
        {
            AufZiel = 0
        }

        public enum PaletteApplikatorMDE
        {
            LnvName = 0
        }

        public enum PalettenlagerInZielPruefung
        {
            Nein = 0
        }

        public enum PositionTyp
        {
            AppPalette = 0,
            MischPalette = 1,
            Artikel = 2,
            Ware = 3,
            Palette = 4,
            MishPaletteMitEinzelnePosition = 5,
            Ausgang = 6,
            VE = 7
        }

        public enum PruefeBestandAufZielLager
        {
            Keine = 0,
            Abbrechen = 1,
            Rueckfragen = 2,
            Hinweis = 3
        }

        public enum PruefungMitAeltestesVerfallsdatum
        {
            NichtPruefen = 0,
            JaAusChargenBestand = 1,
            JaWennChargenBestandNichtExistAusPalettenBestand = 2,
            UnterBestandAusChargenBestandJaAusPalettenBestandNein = 3,
            JaAusPalettenBestand = 4,
            NeinWennChargenBestandNichtExistAusPalettenBestand = 5
        }

        public enum Pruefungen
        {
            LagerplatzBelegt = 0
        }

        public enum ReservationCheck
        {
            No = 0
        }

        public enum ReservierungPruefen
        {
            MitFrage = 0,
            MitWarnung = 1,
            AnzeigeNurVerursacherBeiFrage = 2,
            AnzeigeNurVerursacherBeiWarning = 3
        }

        public enum RestLaufzeitPruefen
        {
            None = 0
        }

        public enum ScanModus
        {
            Scan2Go = 0
        }

        public enum SeriennummernWareneinsatzModus
        {
            BelegKopfAnzeigen = 0,
            BelegPosAnzeigen = 1
        }

        public enum ShowControllOnlineKommissionierung
        {
            ShowVEEnde = 0,
            ShowSpeichern = 1,
            ShowVEStart = 2,
            ShowSpeichernOhneStart = 3
        }

        public enum SollChargenMode
        {
            Optional = 0
        }

        public enum SollbelegSperrArt
        {
            PositionImmerSperren = 0
        }

        public enum StammTyp
        {
            LIVEUnterschrift = 0,
            LIVEVeOrganisation = 1
        }

        public enum StuecklistenTyp
        {
            Unterposition = 0
        }

        public enum Stuecklistentyp
        {
            EingangBatch = 0,
            EingangBatchEinlagerung = 1,
            EingangBatchAuslagerung = 2,
            Ressorcenliste = 3,
            Fertigungsliste = 4
        }

        public enum VeReservierungPruefen
        {
            none = 0
        }

        public enum VeZuFertigungsauftragReservierungPruefen
        {
            None = 0,
            WitMeldung = 1,
            WitJaNeinFrage = 2
        }

        public enum VeZuUnverarbeitetenBelegenPruefen
        {
            none = 0,
            withMessage = 1,
            withJaNeinFrage = 2
        }

        public enum VorschlagAufSollPosition
        {
            Nein = 0
        }

        public enum ZielbelegDrucken
        {
            Nein = 0,
            Ja = 1,
            Bearbeitung = 2,
            Abschluss = 3
        }

        public enum ZielbelegFortsetzenMode
        {
            AusKeinemBeleg = 0
        }
    }
}
