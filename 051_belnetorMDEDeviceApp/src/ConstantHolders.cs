using System;
using System.Text;

// Constant holders and small enums the app reads by name. Values stored in database columns are
// the numbers that 053's SQL scripts use; message numbers are ids of abaSysMessages.
namespace belnetor.MDE.Device.App
{
    /// <summary>Modes of a target document (Sollbeleg) as set on the document type.</summary>
    public static class Sollbeleg
    {
        public enum EnumSollbelegSperrmodus { keine_Sperrung = 0, automatische_Sperrung = 1 }
        public enum EnumLagerBestandAnzeigeDialog { keine = 0, bestand_Artikelnummer = 1, bestand_Artikelnummer_farbe = 2, bestand_Artikelnummer_mit_bsetellmengerechnung = 3 }
        public enum EnumSollChargenModus { keine_Eingabe_vorhanden = 0, komplette_Eingabe = 1, verteilte_Eingabe = 2 }
        public enum EnumSollVersandeinheitenModus { keine_Eingabe_vorhanden = 0 }
        public enum EnumVorschlagSollPosition { Keine = 0, ErstePosition = 1 }
        public enum EnumMitColliModus { Keine = 0 }
        public enum EnumMitDialogBelegMemo { Nein = 0, IntelligentBeiSollPositionAuswahl_zwingend = 1, IntelligentBeiSollPositionAuswahl_zwingendWennVorbelegt = 2 }
        public enum EnumSollbelegOnlineProduktionModus { Keine = 0, FortschrittbestätigunDirektproduktion = 2 }
    }

    /// <summary>Defaults of a work place (Arbeitsplatz).</summary>
    public static class ArbeitsplatzDefault
    {
        public enum OnlineKommissionierungTyp { KeineOnlineKommissionierung = 0, ErsterArtikel = 1, ErsterArtikelJeVE = 2, ErsterArtikelVEWarenausgang = 3, ErsterArtikelVEWarenausgangJeVE = 4 }
        public enum BelegPositionstyp { Packstueck = 0, VE_Packmittel = 1, VE_Palette = 2 }
        public enum OnlineProduktionTyp { KeineOnlineProduktion = 0 }
        public enum ZielbelegFortsetzenTyp { Kein = 0 }
    }

    public static class AbaStrings
    {
        /// <summary>Table and columns of the browser field definitions.</summary>
        public static class AbaMdeBrowserFields
        {
            public const string TableName = "abaMdeBrowserFields";
            public const string Caption = "Caption";
            public const string FieldName = "FieldName";
            public const string ColumnWidth = "ColumnWidth";
        }
    }

    /// <summary>Message numbers (abaSysMessages).</summary>
    public static class Meldung
    {
        public const int s407 = 407;
        public const int s5012 = 5012;
        public const int s5079 = 5079;
        public const int s5230 = 5230;
        public const int s5231 = 5231;
        public const int s5232 = 5232;
        public const int s5303 = 5303;
        public const int s5304 = 5304;
    }

    public static class Const
    {
        /// <summary>Wave files of the install folder: &lt;number&gt;.wav.</summary>
        public enum SoundDateien { MDE_Guten_Morgen = 1, MDE_Willkommen = 2, MDE_Guten_Abend = 3, MDE_Auf_Wiedersehen = 4 }
        public enum ZielbelegfortsetzenMomosKonst { Keiner = 0 }
    }

    /// <summary>Captions of lookups.</summary>
    public static class Lookup
    {
        public static class Column { public const string PPS_FertigungsauftragCaption = "Fertigungsauftrag"; }
        public static class LabelTextBox { public const string VsandartBez = "Versandart"; }
        public static class Sonstige
        {
            public const string Ziellagerplatz = "Ziellagerplatz";
            /// <summary>The administrator entry of the operator list (text 39 of resource "*", as the login compares it).</summary>
            public static string Mitarbeiter_Globaler_Platzhalter { get { return Strings.String("*", 39).String; } }
        }
    }

    /// <summary>Values of Belegart.MitLagerplatzauskunft.</summary>
    public static class LagerplatzAuskunftSettings
    {
        public const short OHNE = 0;
        public const short ANZEIGEN = 1;
        public const short PRUEFEN = 2;
        public const short SCHALTEN = 3;
    }

    /// <summary>Typ of abaMdeRueckMeldungen: the time capture form saves a begin as 1 and looks for a standstill as 5.</summary>
    public enum Typ_MDeRueckmeldungen { Zeit = 1, Stillstand = 5 }

    public static class Gridview
    {
        public enum BelegTyp { Arbeitsgang = 1, Stillstand = 5 }
    }

    public enum MengenNachkommaStellen { Null = 0, Zwei = 2, Drei = 3, Vier = 4 }
    public enum ScanModusEnum { Standard = 0, Direkt = 1 }
    public enum eScanModus { Nie = 0, Immer = 1 }
    public enum ZielbelegFortsetzenModusEnum { keinZielbelegFortsetzen = 0 }
    public enum VorschlagSollPositionen { Manuell = 0 }
    public enum Belegartposition { Standard = 0, Online_Kommissionierung = 1 }

    namespace Bin
    {
        public static class Conversion
        {
            /// <summary>Hex digits to a bit string, four bits per digit ("A1" gives "10100001").</summary>
            public static string HexToBin(string hex)
            {
                StringBuilder sb = new StringBuilder(hex.Length * 4);
                foreach (char c in hex)
                    sb.Append(Convert.ToString(Convert.ToInt32(c.ToString(), 16), 2).PadLeft(4, '0'));
                return sb.ToString();
            }
        }
    }

    namespace Common
    {
        public static class Tools
        {
            /// <summary>Date format of the device's culture.</summary>
            public static string CurrentDateFormat
            {
                get { return System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern; }
            }
        }
    }
}
