/*
 * Splits a scanned GS1-style element string into its application identifiers and stores each value
 * in a field of BarCodeParser. ParseBarCode clears all fields and then calls ParseString in a
 * loop. Each call skips any ASCII 29 separators, reads a two-character identifier, extracts either
 * a fixed-length value or one that ends at the next separator, and reports how many characters it
 * used so the loop can move on. Dates are rewritten in Tools.CurrentDateFormat, and weights get
 * the culture's decimal separator inserted. An unknown identifier, an over-long variable value or
 * an exception ends the loop, and an exception also clears every field.
 */
using System;
using System.Text;
using System.Globalization;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Sobald FNC1 im Barcode steckt, síchd das am ASCII 29  Gruppierungszeichen, Trennsymbol oder Separator GS
    /// was somit das Trennsymbol für eine neue Funktion darstellt.
    /// Je nach Anwendungsfall zeitgleich wird das ERsatzsymbol für FNC1 spezifiziert.
    /// Das kann nun zum Beispiel %, $, &amp;, à is item 
    /// Interpretation eine anderes Zeichen setht oder gar vorgesehen ist.
    /// Beispiel: $0096089720036016300101509301731231761812901000064003100936
    ///           $00961004011234567810abcABCDabcd3232abc$21x34567890abcab1df
    /// Die Interpretation ist bei der Funktion DecodeGS1barcode realisiert und ggf. in
    /// der Ini folgendes zu setzen : &lt;FNC1 Ersatz&gt;|$
    /// </summary>
    public class BarCodeParser
    {
        #region Variables

        /// <summary>
        /// ASCII 29, the group separator that ends a variable-length value. Indexing the
        /// StringBuilder returns chars, and each char is compared with this byte as a number.
        /// </summary>
        private const byte TRENNSYMBOL = 29 ;
        private Tools oTools;

        #endregion

        #region Fields

        internal string Eingabe;
        internal string NVE;
        internal string Gtin;
        /// <summary>
        /// Holds the single character between the identifier 01 and the 13-character GTIN, such as
        /// "0" in "0104012345678901".
        /// </summary>
        internal string GtinAnbruch;
        internal string Content;
        internal string ContentAnbruch;
        internal string Chargenummer;
        /// <summary>
        /// Each of the four date fields holds either the date in Tools.CurrentDateFormat or an
        /// empty string if it could not be read.
        /// </summary>
        internal string Herstellungsdatum;
        internal string Packdatum;
        internal string Mindesthaltbarkeitsdatum;
        internal string Verfalsdatum;
        internal string Productvariante;
        internal string Seriennummer;
        internal string Menge;
        internal string MengeInVerkaufsmengeeinheit;
        /// <summary>
        /// The weight fields are strings with the current culture's decimal separator inserted, not
        /// numbers.
        /// </summary>
        internal string Nettogewicht;
        internal string Bruttogewicht;
        internal string Artikelnummer;
        /// <summary>
        /// Filled only from a 7001 field, with the 13 characters that follow it.
        /// </summary>
        internal string Lager;
        /// <summary>
        /// Replaced by a new instance on each reset and on each 8003 field.
        /// </summary>
        internal Data.GRAI GRAI;

        #endregion

        #region Constructor

        public BarCodeParser(Tools oTools)
        {
            this.oTools = oTools;
            // Runs the reset here so every string field is empty rather than null, even before the
            // first parse.
            this.DefaultInit();
        }

        #endregion

        #region Methods

        internal void ParseBarCode(StringBuilder BarCode)
        {
            bool Cancel = false;
            bool Exit = false;
            // Start of the current element. ParseString can also move it forward by reference when
            // it skips separators.
            int PosStart = 0;

            // Results from a previous scan are cleared first, so fields that are absent from this
            // barcode come back empty.
            this.DefaultInit();

            if (BarCode == null)
                return;

            try
            {
                // An empty builder never enters the loop and leaves all fields empty.
                if (BarCode.Length > 0)
                    Exit = true;

                while (Exit)
                {
                    int OffSet = 0;

                    // ParseString may first move PosStart past leading separators; OffSet then
                    // counts the identifier plus its value from that new position.
                    ParseString(BarCode, ref PosStart, out OffSet, out Cancel);
                    // Trace for "0104012345678901" followed by "10ABC": the first call reads the
                    // GTIN and returns 16, so PosStart becomes 16. The second call reads batch
                    // "ABC" and returns 5, so PosStart becomes 21, which equals the length, and
                    // the loop ends.
                    PosStart += OffSet;

                    // Ending at the end of the input also keeps the next ParseString call from
                    // indexing past the last character.
                    if (BarCode.Length <= PosStart)
                        Exit = false;

                    // Values parsed before a cancel stay in their fields unless the cancel came
                    // from an exception, which clears them all.
                    if (Cancel)
                        Exit = false;
                }
            }
            catch
            {
                // Any exception that escapes ParseString leaves no partial results.
                this.DefaultInit();
            }
        }

        /// <summary>
        /// Returns true only for the 16 two-character prefixes listed below, which are the same
        /// ones ParseString has cases for. Only two characters are compared, so "70" and "80" pass
        /// whatever digits follow them.
        /// </summary>
        internal bool IsAIIdentifikator(string AIIdentifikator)
        {
            bool exist = false;

            switch (AIIdentifikator)
            {
                case Code.SSCC.AI:
                    exist = true;
                    break;
                case Code.GTIN.AI:
                    exist = true;
                    break;
                case Code.CONTENT.AI:
                    exist = true;
                    break;
                case Code.CHARGENUMMER.AI:
                    exist = true;
                    break;
                case Code.HERSTELLUNGSDATUM.AI:
                    exist = true;
                    break;
                case Code.PACKDATUM.AI:
                    exist = true;
                    break;
                case Code.MINDESTHALTBARKEITSDATUM.AI:
                    exist = true;
                    break;
                case Code.VERFALLSDATUM.AI:
                    exist = true;
                    break;
                case Code.PRODUCTVARIANTE.AI:
                    exist = true;
                    break;
                case Code.SERIENNUMMER.AI:
                    exist = true;
                    break;
                case Code.MENGE.AI:
                    exist = true;
                    break;
                case Code.NETTOGEWICHT.AI:
                    exist = true;
                    break;
                case Code.BRUTTOGEWICHT.AI:
                    exist = true;
                    break;
                case Code.MENGE_IN_VERKAUFSMENGEEINHEIT.AI:
                    exist = true;
                    break;
                case Code.NATO_STOCK_NUMBER.AI:
                    exist = true;
                    break;
                case Code.GRAI.AI:
                    exist = true;
                    break;
                default:
                    exist = false;
                    break;
            }

            return exist;
        }

        #region private Methods

        // 011234567890123410abcABCDabcd3232abc$21xabcdefg34567abc
        private void ParseString(StringBuilder BarCode, ref int PosStart, out int IndexOF, out bool Cancel)
        {
            // ParseString reads one element, fills its field and returns through IndexOF how many
            // characters it used. It sets Cancel when parsing cannot or should not go on.
            string AIIdentifikator;
            string typ;
            bool Exit = false;

            IndexOF = 0;
            Cancel = false;

            // The caller's loop keeps PosStart below the length, so this index is always valid on
            // entry.
            if(BarCode[PosStart] == TRENNSYMBOL)
                Exit = true;

            //Trennsymbole löschen
            while (Exit)
            {
                // Runs of separators are skipped together. If the input ends in separators,
                // PosStart stops at the length and the check below cancels.
                PosStart++;
                
                if(PosStart < BarCode.Length)
                {
                    if (BarCode[PosStart] != TRENNSYMBOL)
                        Exit = false;

                }else
                    Exit = false;
            }

            // Two characters are needed for an identifier. Anything shorter at the end ends the
            // loop without an error message.
            if (BarCode.Length < PosStart + 2)
            {
                Cancel = true;
                return;
            }

            AIIdentifikator = BarCode.ToString(PosStart, 2);

            try
            {
                switch (AIIdentifikator)
                {
                    case Code.SSCC.AI:
                        // Trace: "00" plus 18 digits gives NVE as those 18 digits and an offset of
                        // 20. If fewer than 18 characters remain, NVE stays empty but the offset
                        // is still 20, which pushes PosStart past the end and stops the loop.
                        this.NVE = GetSubString(BarCode, PosStart + Code.SSCC.AI_Length, Code.SSCC.Length);
                        IndexOF = Code.SSCC.Length + Code.SSCC.AI_Length;
                        break;

                    case Code.GTIN.AI:
                        // Trace: "0104012345678901" gives GtinAnbruch "0" from position 2 and Gtin
                        // "4012345678901" from position 3, for an offset of 2 + 1 + 13 = 16.
                        this.Gtin = GetSubString(BarCode, PosStart + Code.GTIN.AI_Length + 1, Code.GTIN.Length);
                        this.GtinAnbruch = GetSubString(BarCode, PosStart + Code.GTIN.AI_Length, Code.GTIN.Anbruch_Length);
                        IndexOF = Code.GTIN.Length + Code.GTIN.AI_Length + 1;
                        break;

                    case Code.CONTENT.AI:
                        // Uses the same layout and offset of 16 as the GTIN case: one extra
                        // character after the identifier, then 13 characters.
                        this.Content = GetSubString(BarCode, PosStart + Code.CONTENT.AI_Length + 1, Code.CONTENT.Length);
                        this.ContentAnbruch = GetSubString(BarCode, PosStart + Code.CONTENT.AI_Length, Code.CONTENT.Anbruch_Length);
                        IndexOF = Code.CONTENT.Length + Code.CONTENT.AI_Length + 1;
                        break;

                    case Code.CHARGENUMMER.AI:
                        // GetSubString2 counts only the value characters, so the identifier length
                        // is added next. For "10ABC" followed by a separator, the value is "ABC"
                        // and the offset is 3 + 2 = 5.
                        this.Chargenummer = GetSubString2(BarCode, PosStart + Code.CHARGENUMMER.AI_Length, out IndexOF);
                        IndexOF = IndexOF + Code.CHARGENUMMER.AI_Length;
                        // A batch over 20 characters shows a message, is cleared and stops
                        // parsing. Fields read before it keep their values.
                        if (this.Chargenummer.Length > Code.CHARGENUMMER.Length_Bis)
                        {
                            ErrorDriver(ref this.Chargenummer, Code.CHARGENUMMER.AI);
                            Cancel = true;
                        }
                        break;
                    case Code.HERSTELLUNGSDATUM.AI:
                        // Trace: "11240315" takes "240315" and turns it into 15 March 2024 in
                        // Tools.CurrentDateFormat. An impossible date becomes empty, but the
                        // offset of 8 still applies and parsing goes on.
                        this.Herstellungsdatum = GetSubString(BarCode, PosStart + Code.HERSTELLUNGSDATUM.AI_Length, Code.HERSTELLUNGSDATUM.Length);
                        this.Herstellungsdatum = this.ExactDate(Herstellungsdatum, Code.HERSTELLUNGSDATUM.ExactFormat);
                        IndexOF = Code.HERSTELLUNGSDATUM.Length + Code.HERSTELLUNGSDATUM.AI_Length;
                        break;
                    case Code.PACKDATUM.AI:
                        this.Packdatum = GetSubString(BarCode, PosStart + Code.PACKDATUM.AI_Length, Code.PACKDATUM.Length);
                        this.Packdatum = this.ExactDate(this.Packdatum, Code.PACKDATUM.ExactFormat);
                        IndexOF = Code.PACKDATUM.Length + Code.PACKDATUM.AI_Length;
                        break;
                    case Code.MINDESTHALTBARKEITSDATUM.AI:
                        this.Mindesthaltbarkeitsdatum = GetSubString(BarCode, PosStart + Code.MINDESTHALTBARKEITSDATUM.AI_Length, Code.MINDESTHALTBARKEITSDATUM.Length);
                        // Unlike the production and pack dates, a best-before date with day "00"
                        // is accepted as the last day of its month.
                        this.Mindesthaltbarkeitsdatum = this.ExactDate2MHD(Mindesthaltbarkeitsdatum, Code.MINDESTHALTBARKEITSDATUM.ExactFormat);
                        IndexOF = Code.MINDESTHALTBARKEITSDATUM.Length + Code.MINDESTHALTBARKEITSDATUM.AI_Length;
                        break;
                    case Code.VERFALLSDATUM.AI:
                        this.Verfalsdatum = GetSubString(BarCode, PosStart + Code.VERFALLSDATUM.AI_Length, Code.VERFALLSDATUM.Length);
                        this.Verfalsdatum = this.ExactDate2Verfalssdatum(Verfalsdatum, Code.VERFALLSDATUM.ExactFormat);
                        IndexOF = Code.VERFALLSDATUM.Length + Code.VERFALLSDATUM.AI_Length;
                        break;
                    case Code.PRODUCTVARIANTE.AI:
                        // Exactly two characters are taken with no check on their content. The
                        // offset is 4.
                        this.Productvariante = GetSubString(BarCode, PosStart + Code.PRODUCTVARIANTE.AI_Length, Code.PRODUCTVARIANTE.Length);
                        IndexOF = Code.PRODUCTVARIANTE.Length + Code.PRODUCTVARIANTE.AI_Length;
                        break;
                    case Code.SERIENNUMMER.AI:
                        // Uses the same separator-terminated reading and 20-character limit as the
                        // batch number.
                        this.Seriennummer = GetSubString2(BarCode, PosStart + Code.SERIENNUMMER.AI_Length, out IndexOF);
                        IndexOF = IndexOF + Code.SERIENNUMMER.AI_Length;
                        if (this.Seriennummer.Length > Code.SERIENNUMMER.Length_Bis)
                        {
                            ErrorDriver(ref this.Seriennummer, Code.SERIENNUMMER.AI);
                            Cancel = true;
                        }
                        break;
                    case Code.MENGE.AI:
                        // The quantity is kept as the raw digit string, limited to 8 characters.
                        this.Menge = GetSubString2(BarCode, PosStart + Code.MENGE.AI_Length, out IndexOF);
                        IndexOF = IndexOF + Code.MENGE.AI_Length;
                        if (this.Menge.Length > Code.MENGE.Length_Bis)
                        {
                            ErrorDriver(ref this.Menge, Code.MENGE.AI);
                            Cancel = true;
                        }
                        break;
                    case Code.NETTOGEWICHT.AI:
                        // The four-character identifier, such as "3102", is consumed as a whole,
                        // and the six-digit value starts at position 4.
                        this.Nettogewicht = GetSubString(BarCode, PosStart + Code.NETTOGEWICHT.AI_Length, Code.NETTOGEWICHT.Length);
                        // The decimal count comes from characters 2 and 3 of the identifier, so
                        // "3102" gives "02", which is 2. A non-numeric pair throws
                        // FormatException, which ends up in the catch below.
                        typ = BarCode.ToString(PosStart + Code.NETTOGEWICHT.AI_Length - 2, 2);
                        // Trace: "3102001250" gives value "001250" and 2 decimals, so the result
                        // is "0012,50" under a culture whose separator is a comma.
                        this.Nettogewicht = this.InsertInStrDecimalSymbol(this.Nettogewicht, Int32.Parse(typ));
                        IndexOF = Code.NETTOGEWICHT.Length + Code.NETTOGEWICHT.AI_Length;
                        break;
                    case Code.BRUTTOGEWICHT.AI:
                        this.Bruttogewicht = GetSubString(BarCode, PosStart + Code.BRUTTOGEWICHT.AI_Length, Code.BRUTTOGEWICHT.Length);
                        // Reads the decimal count from the identifier in the same way as for the
                        // net weight.
                        typ = BarCode.ToString(PosStart + Code.BRUTTOGEWICHT.AI_Length - 2, 2);
                        this.Bruttogewicht = this.InsertInStrDecimalSymbol(this.Bruttogewicht, Int32.Parse(typ));
                        IndexOF = Code.BRUTTOGEWICHT.Length + Code.BRUTTOGEWICHT.AI_Length;
                        break;
                    case Code.MENGE_IN_VERKAUFSMENGEEINHEIT.AI:
                        // Uses the same reading as the quantity under identifier 30, also limited
                        // to 8 characters.
                        this.MengeInVerkaufsmengeeinheit = GetSubString2(BarCode, PosStart + Code.MENGE_IN_VERKAUFSMENGEEINHEIT.AI_Length, out IndexOF);
                        IndexOF = IndexOF + Code.MENGE_IN_VERKAUFSMENGEEINHEIT.AI_Length;
                        if (this.MengeInVerkaufsmengeeinheit.Length > Code.MENGE_IN_VERKAUFSMENGEEINHEIT.Length_Bis)
                        {
                            ErrorDriver(ref this.MengeInVerkaufsmengeeinheit, Code.MENGE_IN_VERKAUFSMENGEEINHEIT.AI);
                            Cancel = true;
                        }
                        break;
                    case Code.NATO_STOCK_NUMBER.AI:
                        // Only the full four-character form 7001 is handled. Any other 70xx
                        // cancels, and fewer than four remaining characters throw into the catch.
                        string NATO_STOCK_NUMBER = BarCode.ToString(PosStart, Code.NATO_STOCK_NUMBER.AI_Full_Length);

                        switch (NATO_STOCK_NUMBER)
                        {
                            case Code.NATO_STOCK_NUMBER.AI_FULL:
                                // Takes 13 characters after "7001", for an offset of 4 + 13 = 17.
                                this.Lager = GetSubString(BarCode, PosStart + Code.NATO_STOCK_NUMBER.AI_Full_Length, Code.NATO_STOCK_NUMBER.Length);
                                IndexOF = Code.NATO_STOCK_NUMBER.Length + Code.NATO_STOCK_NUMBER.AI_Full_Length;
                                break;
                            default:
                                Cancel = true;
                                break;
                        }
                        break;
                    case Code.GRAI.AI:
                        // Only 8003 is handled. Any other 80xx cancels.
                        string AI_FULL = BarCode.ToString(PosStart, Code.GRAI.AI_FULL_Length);

                        switch (AI_FULL)
                        {
                            case Code.GRAI.AI_FULL:

                                this.GRAI = new Data.GRAI();
                                // The first 14 characters after "8003" are read as a fixed-length
                                // block.
                                this.GRAI.GTIN_Nummer_der_Verpackungsausfuhrung = GetSubString(BarCode, PosStart + Code.GRAI.AI_FULL_Length, Code.GRAI.GTIN_Nummer_der_Verpackungsausfuhrung_Length);
                                // Everything after those 14 characters, up to the next separator
                                // or the end, becomes the serial part. If the input stops before
                                // the 14 characters are complete, the read starts past the end and
                                // throws into the catch.
                                this.GRAI.Seriennummer = GetSubString2(BarCode, PosStart + Code.GRAI.AI_FULL_Length + Code.GRAI.GTIN_Nummer_der_Verpackungsausfuhrung_Length, out IndexOF);

                                // Trace: "8003" plus 14 digits plus "AB" at the end of the input
                                // gives a serial of "AB" and an offset of 2 + 4 + 14 = 20.
                                IndexOF = IndexOF + Code.GRAI.AI_FULL_Length + Code.GRAI.GTIN_Nummer_der_Verpackungsausfuhrung_Length;

                                if (this.Chargenummer.Length > Code.GRAI.Length_Bis)
                                {
                                    ErrorDriver(ref this.Chargenummer, Code.CHARGENUMMER.AI);
                                    Cancel = true;
                                }

                                break;
                            default:
                                Cancel = true;
                                break;
                        }
                        break;

                    // Any other prefix stops parsing and leaves earlier fields as they are. This
                    // includes 93, which has constants below but no case here.
                    default:
                        Cancel = true;
                        break;
                }
            }
            catch
            {
                // Message 5026 is shown, every field is cleared, and the caller's loop ends
                // through Cancel.
                Messages.ZeigeMeldung(5026);
                this.DefaultInit();
                Cancel = true;
            }
        }

        /// <summary>
        /// Shows message 5044 with the identifier and the rejected value, then empties the caller's
        /// field through the ref parameter.
        /// </summary>
        private void ErrorDriver(ref string Value, string AIIdentifikator)
        {
            Messages.ZeigeMeldung(5044, new string[] { AIIdentifikator, Value });
            Value = string.Empty;
        }

        private string InsertInStrDecimalSymbol(string Eingabe, int Dezimalstellen)
        {
            // Uses the currency decimal separator of the current culture, not a fixed character.
            string CultureDezimalSymbol = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator;

            // An empty value comes from GetSubString when too few characters remained, and it
            // stays empty.
            if (Eingabe.Length == 0)
                return string.Empty;
            // Asking for more decimals than there are digits also gives an empty string rather
            // than padding with zeros.
            if (Eingabe.Length - Dezimalstellen < 0)
                return string.Empty;

            // Inserts the separator before the last Dezimalstellen digits and keeps leading zeros.
            // For example, "001250" with 2 decimals becomes "0012" + separator + "50".
            Eingabe = Eingabe.Insert(Eingabe.Length - Dezimalstellen, CultureDezimalSymbol);
            return Eingabe;
        }

        /// <summary>
        /// PosEnd is a length, not an end index. If fewer than that many characters remain from
        /// PosStart, an empty string is returned instead of throwing. For example, with length 20,
        /// start 16 and PosEnd 6, the result is empty because 22 &gt; 20.
        /// </summary>
        private string GetSubString(StringBuilder BarCode, int PosStart, int PosEnd)
        {
            string Text = string.Empty;

            if (BarCode.Length < PosStart + PosEnd)
                return Text;

            Text = BarCode.ToString(PosStart, PosEnd);
            return Text;
        }

        /// <summary>
        /// Reads from PosStart up to the next separator or the end of input, and returns the length
        /// through IndexOF. The separator is neither included nor counted, and the next ParseString
        /// call skips it.
        /// </summary>
        private string GetSubString2(StringBuilder BarCode, int PosStart, out int IndexOF)
        {
            IndexOF = 0;

            for (int i = PosStart; i < BarCode.Length; i++)
            {
                if (BarCode[i] == TRENNSYMBOL)
                    break;

                IndexOF++;
            }

            return BarCode.ToString(PosStart, IndexOF);
        }

        /// <summary>
        /// Converts a date read exactly in DateFormat into Tools.CurrentDateFormat. Empty or
        /// unparseable input gives an empty string, so a bad date never stops the scan.
        /// </summary>
        private string ExactDate(string Date, string DateFormat)
        {
            DateTime CheckDate;
            string Datum = string.Empty;

            if (Date == "")
                return Datum;

            try
            {
                // A null provider makes ParseExact use the current culture.
                CheckDate = DateTime.ParseExact(Date, DateFormat, null);
                Datum = CheckDate.ToString(Tools.CurrentDateFormat);
            }
            catch
            {
                Datum = "";
            }
            return Datum;
        }

        /// <summary>
        /// Works like ExactDate, except that a yyMMdd value with day "00" falls back to the last
        /// day of its month.
        /// </summary>
        private string ExactDate2Verfalssdatum(string Date, string DateFormat)
        {
            DateTime CheckDate;
            string Datum = string.Empty;

            if (Date == "")
                return Datum;

            try
            {
                CheckDate = DateTime.ParseExact(Date, DateFormat, null);
                Datum = CheckDate.ToString(Tools.CurrentDateFormat);
            }
            catch
            {
                // IndexOf("00", 4) returns 4 only when characters 4 and 5 are "00", meaning the
                // day is zero, which ParseExact has just rejected. Other bad dates give an empty
                // result.
                if (Date.IndexOf("00", 4) == 4)
                {
                    Date = Date.Substring(0, 4);
                    DateFormat = "yyMM";
                    try
                    {
                        CheckDate = DateTime.ParseExact(Date, DateFormat, null);
                        // Adding a month and then subtracting a day gives the month's last day.
                        // Trace: "240200" becomes "2402", then 1 Feb 2024, then 1 Mar 2024, then
                        // 29 Feb 2024.
                        CheckDate = CheckDate.AddMonths(1);
                        CheckDate = CheckDate.AddDays(-1);
                        Datum = CheckDate.ToString(Tools.CurrentDateFormat);
                    }
                    catch
                    {
                        Datum = "";
                    }
                }
                else
                {
                    Datum = "";
                }
            }
            return Datum;
        }

        /// <summary>
        /// Has the same logic as ExactDate2Verfalssdatum, including the day "00" fallback to the
        /// end of the month, but is used for the best-before date.
        /// </summary>
        private string ExactDate2MHD(string Date, string DateFormat)
        {
            DateTime CheckDate;
            string Datum = string.Empty;

            if (Date == "")
                return Datum;

            try
            {
                CheckDate = DateTime.ParseExact(Date, DateFormat, null);
                Datum = CheckDate.ToString(Tools.CurrentDateFormat);
            }
            catch
            {
                if (Date.IndexOf("00", 4) == 4)
                {
                    Date = Date.Substring(0, 4);
                    DateFormat = "yyMM";
                    try
                    {
                        CheckDate = DateTime.ParseExact(Date, DateFormat, null);
                        CheckDate = CheckDate.AddMonths(1);
                        CheckDate = CheckDate.AddDays(-1);
                        Datum = CheckDate.ToString(Tools.CurrentDateFormat);
                    }
                    catch
                    {
                        Datum = "";
                    }
                }
                else
                {
                    Datum = "";
                }
            }
            return Datum;
        }

        /// <summary>
        /// Resets every string field to empty so callers can test for empty instead of null. GRAI
        /// is reset to its default, so both of its strings are null again.
        /// </summary>
        private void DefaultInit()
        {
            this.Eingabe = string.Empty;
            this.NVE = string.Empty;
            this.Gtin = string.Empty;
            this.GtinAnbruch = string.Empty;
            this.Content = string.Empty;
            this.ContentAnbruch = string.Empty;
            this.Chargenummer = string.Empty;
            this.Herstellungsdatum = string.Empty;
            this.Packdatum = string.Empty;
            this.Mindesthaltbarkeitsdatum = string.Empty;
            this.Verfalsdatum = string.Empty;
            this.Productvariante = string.Empty;
            this.Seriennummer = string.Empty;
            this.Menge = string.Empty;
            this.MengeInVerkaufsmengeeinheit = string.Empty;
            this.Nettogewicht = string.Empty;
            this.Bruttogewicht = string.Empty;
            this.Artikelnummer = string.Empty;
            this.Lager = string.Empty;
            this.GRAI = new Data.GRAI();
        }

        #endregion

        #endregion

        #region Subclasses

        /// <summary>
        /// https://www.gs1.org/docs/barcodes/GS1_DataMatrix_Guideline.pdf
        /// </summary>
        public struct Code
        {
            /// <summary>
            /// G25854 Förderer-Nummer/Jahr Kennzeichnung für eine Versandeinheit (VE)
            /// https://www.gs1-germany.de/fileadmin/gs1/basis_standards/Reihe_D/D8/definition_sscc.html
            /// </summary>
            public struct SSCC
            {
                /// <summary>
                ///  AI = 2 | Länge = 18
                /// </summary>
                public const string AI = "00";

                public const int AI_Length = 2;

                /// <summary>
                /// Fixed value length after the two-character identifier. ParseString consumes 2 +
                /// 18 = 20 characters.
                /// </summary>
                public const int Length = 18;
            }

            /// <summary>
            /// GTIN Anbruch und Mengenmäßige Überlieferung
            /// </summary>
            public struct GTIN
            {
                /// <summary>
                /// AI = 2 | Anbruch = 1 | Länge = 13
                /// </summary>
                public const string AI = "01";
                public const int AI_Length = 2;

                /// <summary>
                /// The one character between the identifier and the 13-character number, read into
                /// GtinAnbruch or ContentAnbruch.
                /// </summary>
                public const int Anbruch_Length = 1;

                public const int Length = 13;
            }

            /// <summary>
            ///  GTIN Anbruch und Mengenmäßige Überlieferung
            /// </summary>
            public struct CONTENT
            {
                /// <summary>
                ///  AI = 2 | Anbruch = 1 | Länge = 13
                /// </summary>
                public const string AI = "02";
                public const int AI_Length = 2;

                public const int Anbruch_Length = 1;

                public const int Length = 13;
            }

            /// <summary>
            /// G17454 Chargennummer des Herstellers Kennzeichnung einer Charge
            /// </summary>
            /// <code>
            ///  AI = 2 | Länge_Bis = 20 | 
            /// </code>
            public struct CHARGENUMMER
            {
                public const string AI = "10";

                public const int AI_Length = 2;

                /// <summary>
                /// Upper limit on the value read up to the separator. A longer value triggers
                /// ErrorDriver and cancels parsing.
                /// </summary>
                public const int Length_Bis = 20;
            }

            /// <summary>
            /// G17453 Herstellungsdatum Datum, an dem die Waren hergestellt wurden
            /// </summary>
            public struct HERSTELLUNGSDATUM
            {
                /// <summary>
                ///  AI = 2 | Länge = 6
                /// </summary>
                public const string AI = "11";
                public const int AI_Length = 2;

                public const int Length = 6;

                /// <summary>
                /// Format passed to DateTime.ParseExact; the six digits must form a real calendar
                /// date.
                /// </summary>
                public const string ExactFormat = "yyMMdd";
            }

            /// <summary>
            /// G17456 Packdatum Datum, an dem die Waren in die kleinste Handelseinheit abgepackt wurden 
            /// </summary>
            public struct PACKDATUM
            {
                /// <summary>
                ///  AI = 2 | Länge = 6
                /// </summary>
                public const string AI = "13";
                public const int AI_Length = 2;

                public const int Length = 6;

                public const string ExactFormat = "yyMMdd";
            }

            /// <summary>
            /// G17457 Mindesthaltbarkeitsdatum Datum, bis zu dem die Eigenschaften der Ware bei angemessenen Verhältnissen voraussichtlich erhalten bleiben.
            /// </summary>
            public struct MINDESTHALTBARKEITSDATUM
            {
                public const string AI = "15";

                public const int AI_Length = 2;

                public const int Length = 6;

                /// <summary>
                /// The format tried first. The fallback for day "00" uses its own "yyMM" inside
                /// ExactDate2MHD.
                /// </summary>
                public const string ExactFormat = "yyMMdd";

                public const string ExactFormat2 = "yyMM";
            }

            /// <summary>
            /// G17457 Verfalldatum Datum nach dem die Ware bei angemessenen Verhältnissen nicht mehr verzehrt werden sollte.
            /// </summary>
            public struct VERFALLSDATUM
            {
                /// <summary>
                ///  AI = 2 | Länge = 6
                /// </summary>
                public const string AI = "17";
                public const int AI_Length = 2;

                public const int Length = 6;

                public const string ExactFormat = "yyMMdd";
            }

            /// <summary>
            /// G22862 Produktvariante Kennzeichnung einer Artikelvariante (kein Charakter erlaubt, erlaubt sind - a-z und 0-9.)
            /// </summary>
            public struct PRODUCTVARIANTE
            {
                /// <summary>
                ///  AI = 2 | Länge = 2
                /// </summary>
                public const string AI = "20";
                public const int AI_Length = 2;

                public const int Length = 2;
            }

            /// <summary>
            /// G17631 Serialnummer Eindeutige Nummer innerhalb Artikel &amp; Charge. Diese muss gescannt werden
            /// </summary>
            public struct SERIENNUMMER
            {
                /// <summary>
                ///  AI = 2 | Länge_Bis = 20 
                /// </summary>
                public const string AI = "21";
                public const int AI_Length = 2;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int Length_Bis = 20;
            }

            /// <summary>
            /// G22863 Menge 
            /// </summary>
            public struct MENGE
            {
                /// <summary>
                ///  AI = 2 | Länge_Bis = 8 
                /// </summary>
                public const string AI = "30";
                public const int AI_Length = 2;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int Length_Bis = 8;
            }

            /// <summary>
            /// G22864 Nettogewicht 
            /// </summary>
            public struct NETTOGEWICHT
            {
                /// <summary>
                ///  AI = 4 | Länge = 6 
                /// </summary>
                public const string AI = "31";
                /// <summary>
                /// Covers the two identifier digits and the two digits whose numeric value is used
                /// as the number of decimals, so the weight value starts at position 4.
                /// </summary>
                public const int AI_Length = 4;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int Length = 6;
            }

            /// <summary>
            /// G22865 Brutto 
            /// </summary>
            public struct BRUTTOGEWICHT
            {
                /// <summary>
                ///  AI = 4 | Länge = 6 
                /// </summary>
                public const string AI = "33";
                public const int AI_Length = 4;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int Length = 6;
            }

            /// <summary>
            /// Identifier 37, read up to the next separator and limited to 8 characters, like
            /// MENGE.
            /// </summary>
            public struct MENGE_IN_VERKAUFSMENGEEINHEIT
            {
                /// <summary>
                ///  AI = 2 | Länge_Bis = 8 
                /// </summary>
                public const string AI = "37";
                public const int AI_Length = 2;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int Length_Bis = 8;
            }

            /// <summary>
            /// NATO_STOCK_NUMBER - Anbruch + Lager
            /// </summary>
            public struct NATO_STOCK_NUMBER
            {
                /// <summary>
                ///  AI = 2 | Länge = 13 
                /// </summary>
                public const string AI = "70";

                /// <summary>
                ///  Volles AI und Länge = 4 
                /// </summary>
                public const string AI_FULL = "7001";
                /// <summary>
                /// Only the two-character prefix is matched first. ParseString then compares the
                /// four-character AI_FULL and skips AI_Full_Length characters.
                /// </summary>
                public const int AI_Length = 2;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int AI_Full_Length = 4;

                /// <summary>
                ///  Anbruch 
                /// </summary>
                public const string Anbruch = "01";
                public const int Anbruch_Length = 2;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int Length = 13;
            }

            /// <summary>
            /// Anschrift des Absenders oder Empfängers
            /// </summary>
            public struct GRAI
            {
                /// <summary>
                /// AI = 4
                /// </summary>
                public const string AI = "80";

                /// <summary>
                /// Volles AI und Länge = 4
                /// </summary>
                public const string AI_FULL = "8003";

                /// <summary>
                /// Matched as the prefix. The full identifier 8003 and its length of 4 decide what
                /// is actually read.
                /// </summary>
                public const int AI_Length = 2;

                /// <summary>
                /// Länge
                /// </summary>
                public const int AI_FULL_Length = 4;

                /// <summary>
                /// Länge
                /// </summary>
                public const int GTIN_Nummer_der_Verpackungsausfuhrung_Length = 14;

                /// <summary>
                /// Länge
                /// </summary>
                public const int Seriennummer_Length_Bis = 16;

                /// <summary>
                /// Länge
                /// </summary>
                public const int Length_Bis = 30;
            }

            /// <summary>
            /// G17543 Artikelnummer Artikelnummer des Empfängers 
            /// </summary>
            public struct ARTIKELNUMMER
            {
                /// <summary>
                /// AI = 2
                /// </summary>
                public const string AI = "93";

                /// <summary>
                /// ParseString has no case for "93", so a barcode containing it stops at that
                /// point.
                /// </summary>
                public const int AI_Length = 2;

                /// <summary>
                ///  Länge 
                /// </summary>
                public const int Length_Bis = 30;
            }

        }


        /// <summary>
        /// Namespace-like container for structured results that do not fit into one string field.
        /// </summary>
        public struct Data
        {
            /// <summary>
            /// Both strings stay null until an 8003 field is parsed, because DefaultInit resets
            /// this struct to its default.
            /// </summary>
            public struct GRAI
            {
                /// <summary>
                /// The 14 characters directly after 8003.
                /// </summary>
                public string GTIN_Nummer_der_Verpackungsausfuhrung;
                /// <summary>
                /// The variable-length remainder after those 14 characters, ending at the next
                /// separator or the end of input.
                /// </summary>
                public string Seriennummer;
            }
        }

        #endregion
    }
}
