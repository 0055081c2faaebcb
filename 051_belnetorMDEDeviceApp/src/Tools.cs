/*
 * Gathers helper routines for the device app: settings rows read from abaMdeGrundlagen and cached
 * per instance, setting the device clock from the publisher server's time, building SQL literals,
 * parsing and checking input, generating number series, a static progress dialog and an error log
 * file. Instance members share the DBManager and Mandant ID given to the constructor, while the
 * static helpers stand alone. Native calls go through coredll on the device, and several routines
 * first check for Win32NT so the desktop skips calls that only work on the device. Metr keeps
 * static state, so Init must run before MoveBar and Close.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Runtime.InteropServices;
using Microsoft.Win32;

using System.Data;
using System.Data.SqlServerCe;
using System.Data.SqlClient;

using System.Collections;
using System.Collections.Generic;

using System.Reflection;
using System.Globalization;

namespace belnetor.MDE.Device.App
{
	public partial class Tools
    {
        #region TrennSymbol

        private const string TrennSymbol = "-";

        #endregion

        private DBManager _dbManager;
        private Lager _lagerpltz;
        private Int16 _mandantID;
        /// <summary>
        /// Created on the first Grundlage call and keyed by Eigenschaft. Entries are never removed,
        /// so each setting is read from the database at most once per Tools instance.
        /// </summary>
        private Hashtable _htGrundlage;

        private string AplicationName = "belnetor MDE";

        internal string AppName
        {
            get { return AplicationName; }
        }

        internal Lager Lagerplatz
        {
            // Created on first access with an empty string argument and this Tools instance, then
            // the same object is returned on every later call.
            get
            {
                if (_lagerpltz == null)
                {
                    _lagerpltz = new Lager(_dbManager, this, this._mandantID, "");
                }
                return _lagerpltz;
            }
        }

        public Tools(DBManager dbManager, Int16 mandantID)
        {
            this._dbManager = dbManager;
            this._mandantID = mandantID;
        }
        /// <summary>
        /// Looks up the cache first and queries only on a miss. The result of a miss is cached
        /// whether or not a row was found or the query threw, so a missing or failing setting is
        /// not retried for this instance.
        /// </summary>
        public Structurs.Grundlage Grundlage(Int32 Eigenschaft)
        {
            // This is the not-found result: Eigenschaft 0, empty texts, type 0 and a false flag.
            // It is returned when there is no row or when reading fails.
            Structurs.Grundlage eReturn = new Structurs.Grundlage(0, "", "", 0, false);

            if (_htGrundlage == null)
            {
                _htGrundlage = new Hashtable();
            }

            if (_htGrundlage.ContainsKey(Eigenschaft))
            {
                eReturn = (Structurs.Grundlage)_htGrundlage[Eigenschaft];
            }
            else
            {
                // Eigenschaft is an Int32, so its ToString yields only digits and an optional
                // minus sign, and the SQL text needs no quoting.
                string sSql = "SELECT Bezeichnung,Wert,Typ FROM abaMdeGrundlagen WHERE Eigenschaft = " + Eigenschaft.ToString();

                    try
                    {
                        using (SqlCeDataReader oReader = _dbManager.ExecuteReader(sSql))
                        {
                            try
                            {
                                if (oReader.Read())
                                {
                                    string Bezeichnung = string.Empty;
                                    string Wert = string.Empty;
                                    Int16 Typ = 0;

                                    // Each column is checked for DBNull separately, so a NULL
                                    // keeps the empty or zero default instead of making Get*
                                    // throw.
                                    if (!oReader.IsDBNull(0))
                                    {
                                        Bezeichnung = oReader.GetString(0);
                                    }
                                    if (!oReader.IsDBNull(1))
                                    {
                                        Wert = oReader.GetString(1);
                                    }
                                    if (!oReader.IsDBNull(2))
                                    {
                                        Typ = oReader.GetInt16(2);
                                    }

                                    // The final true sets the found flag, which is how callers can
                                    // tell a real row from the default.
                                    eReturn = new Structurs.Grundlage(Eigenschaft, Bezeichnung, Wert, Typ, true);
                                }
                            }
                            catch
                            {
                            }
                            finally
                            {
                                // Closes the reader even when Read or Get* throws. The catch above
                                // swallows that error, and the default result is kept.
                                if (!oReader.IsClosed)
                                {
                                    oReader.Close();
                                }
                            }
                        }
                    }
                    catch { }
                // Add runs only on the miss path, where ContainsKey was false, so it cannot hit a
                // duplicate key.
                _htGrundlage.Add(Eigenschaft, eReturn);
            }
            return eReturn;
        }

        /// <summary>
        /// Returns DateTime(0) when the publisher returns no rows. A NULL column gives an empty
        /// string, which makes DateTime.Parse throw a FormatException, so callers must handle
        /// exceptions.
        /// </summary>
        public DateTime GetPublisherDateTime()
        {
            string cmdText;
            DateTime dt = new DateTime(0);
            DateTime test = new DateTime(0);
            DataTable dtTmp = null;

			// SET LANGUAGE english makes CONVERT style 100 produce English month abbreviations in
			// the form "mon dd yyyy hh:miAM". Those can be parsed with en-US. The format carries
			// no seconds, so the result always has seconds set to zero.
			cmdText = "SET LANGUAGE english SELECT CONVERT(varchar,GETDATE(),100) as DataZeit";			
            dtTmp = _dbManager.GetDataTableFromPublisher(cmdText, "DataZeit");

            if (dtTmp != null && dtTmp.Rows.Count > 0 && dtTmp.Rows.Count > 0)
            {
                IFormatProvider format = new System.Globalization.CultureInfo("en-US");
                IFormatProvider ci = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat;

                string sExp = (dtTmp.Rows[0].IsNull("DataZeit") ? "" : (string)dtTmp.Rows[0]["DataZeit"]);
                // Parses with en-US regardless of the device culture, because the text comes from
                // the server in English form.
                dt = DateTime.Parse(sExp, format);
                // The value is formatted with the current culture's default pattern and parsed
                // back with the same provider, and that result is what gets returned.
                string tmp = dt.ToString(ci);
                test = DateTime.Parse(tmp, ci);
            }
            return test;       
        }

        /// <summary>
        /// Does nothing on desktop Windows. On the device it fetches the server time and shows any
        /// error in a message box, then sets the local clock only when a non-zero time was
        /// obtained.
        /// </summary>
        public void SetPublischerDateTime()
        {
            // on a PC just return
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                return;
            }

            DateTime tmp = new DateTime(0);

            Cursor.Current = Cursors.WaitCursor;
            try
            {
                tmp = GetPublisherDateTime();
            }
            catch (Exception ex)
            {
                // Restores the default cursor before showing the message box, so the box does not
                // appear under a wait cursor.
                Cursor.Current = Cursors.Default;
                MessageBox.Show(ex.Message, AppName);
                tmp = new DateTime(0);
            }
            Cursor.Current = Cursors.Default;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                // DateTime(0) stands for "no time", whether the fetch failed or returned no rows,
                // so the clock is left unchanged in either case.
                if (tmp != new DateTime(0))
                {
                    Tools.SystemDateTime.SetDateTime(tmp);
                }
            }
            catch (Exception exs)
            {
                Cursor.Current = Cursors.Default;
                MessageBox.Show(exs.Message);
            }
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Only AP and SS have real codes. Every other value, including values not listed, gives
        /// "?".
        /// </summary>
        public static string PPSRueckmeldungstypKennzeichen(Enumerations.PPS_RUECK_TYPEN typ)
        {
            string tmp = "";

            switch (typ)
            {
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_AP: tmp = "AP"; break;
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_AR: tmp = "?"; break;
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_KO: tmp = "?"; break;
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_FF: tmp = "?"; break;
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_SS: tmp = "SS"; break;
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_FM: tmp = "?"; break;
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_GFM: tmp = "?"; break;
                case Enumerations.PPS_RUECK_TYPEN.PPS_RUECK_TYP_GFM2: tmp = "?"; break;
                default: tmp = "?"; break;
            }
            return tmp;
        }

        #region ComboBox

        /// <summary>
        /// Compares each item's ToString output with an exact, case-sensitive string equality and
        /// stops at the first match. An empty list returns false.
        /// </summary>
        public static bool ComboboxCompareItemWithTextValue(ComboBox cbo, string text)
        {
            bool ret = false;

            //go through all combobox items and check if the text is identical
            for (int i = 0; i < cbo.Items.Count; i++)
            {
                if (cbo.Items[i].ToString() == text)
                {
                    ret = true;
                    break;
                }
            }

            return ret;
        }
        #endregion

        #region PowerVervaltung

        /// <summary>
        /// On the device this resets the system idle timer so the device does not go idle while
        /// work is running.
        /// </summary>
        public static void SystemIdleTimerReset()
        {
            // on pc return. No stop need
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                return;
            }

            Tools.PowerVervaltung.SystemIdleTimerReset();
        }

        public class PowerVervaltung
        {
            /// <summary>
            /// Both entry points come from coredll, so they exist only on the device. Callers use
            /// the platform check first.
            /// </summary>
            [DllImport("coredll")]
            public extern static bool StopPowerNotifications();

            [DllImport("coredll")]
            public extern static void SystemIdleTimerReset();
        }

        #endregion

        #region Sound


        public class Sound
        {
            [Flags]
            public enum PlaySoundFlags : int
            {
                SND_SYNC = 0x0000,  /* play synchronously (default) */
                SND_ASYNC = 0x0000,  /* play asynchronously */
                SND_NODEFAULT = 0x0002,  /* silence (!default) if sound not found */
                SND_MEMORY = 0x0004,  /* pszSound points to a memory file */
                SND_LOOP = 0x0008,  /* loop the sound until next sndPlaySound */
                SND_NOSTOP = 0x0010,  /* don't stop any currently playing sound */
                SND_NOWAIT = 0x00002000, /* don't wait if the driver is busy */
                SND_ALIAS = 0x00010000, /* name is a WIN.INI [sounds] entry */
                SND_ALIAS_ID = 0x00110000, /* name is a WIN.INI [sounds] entry identifier */
                /// <summary>
                /// Play passes only SND_FILENAME, so the string is taken as a file path and the
                /// call returns after the sound has played.
                /// </summary>
                SND_FILENAME = 0x00020000, /* name is a file name */
                SND_RESOURCE = 0x00040004  /* name is a resource name or atom */
            }

            private static class PlaySoundCE
            {
                [DllImport("coredll")]
                public extern static bool PlaySound(
                    string szSound,
                    IntPtr hMod,
                    PlaySoundFlags flags);
            }

            private static class PlaySoundWin32
            {
                [DllImport("Winmm.dll")]
                public extern static bool PlaySound(
                    string szSound,
                    IntPtr hMod,
                    PlaySoundFlags flags);
            }

            /// <summary>
            /// Chooses the coredll or the Winmm entry point by platform. Exceptions are swallowed
            /// and the bool result is ignored, so a missing file or library fails silently.
            /// </summary>
            public static void Play(string strFileName)
            {
                try
                {
                    if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                    {
                        PlaySoundWin32.PlaySound(strFileName, IntPtr.Zero, PlaySoundFlags.SND_FILENAME);
                    }
                    else
                    {
                        PlaySoundCE.PlaySound(strFileName, IntPtr.Zero, PlaySoundFlags.SND_FILENAME);
                    }
                }
                catch (Exception)
                {
                    // ignore error
                }
            }
        }
        #endregion

        #region MemoryStatus

        public class MemoryStatus
        {
            /// <summary>
            /// Eight 32-bit fields in the order GlobalMemoryStatus fills them. The struct is passed
            /// by ref so the native call writes into it.
            /// </summary>
            public struct _MEMORYSTATUS
            {
                public int dwLength;
                public int dwMemoryLoad;
                public int dwTotalPhys;
                public int dwAvailPhys;
                public int dwTotalPageFile;
                public int dwAvailPageFile;
                public int dwTotalVirtual;
                public int dwAvailVirtual;
            }

            [DllImport("coredll")]
            private static extern void GlobalMemoryStatus(ref _MEMORYSTATUS memoryStatus);

            /// <summary>
            /// If the native call throws, for example where coredll is absent, the struct comes
            /// back with every field zero.
            /// </summary>
            public static _MEMORYSTATUS GetGlobalMemoryStatus()
            {
                _MEMORYSTATUS ms = new _MEMORYSTATUS();
                try
                {
                    GlobalMemoryStatus(ref ms);
                }
                catch { }
                return ms;
            }
        }

        #endregion

        #region SystemDateTime

        public class SystemDateTime
        {
            /// <summary>
            /// The field order and the ushort sizes follow the native SYSTEMTIME layout, which the
            /// by-ref calls below rely on.
            /// </summary>
            struct SYSTEMTIME
            {
                public ushort wYear;
                public ushort wMonth;
                public ushort wDayOfWeek;
                public ushort wDay;
                public ushort wHour;
                public ushort wMinute;
                public ushort wSecond;
                public ushort wMilliseconds;
            }

            [DllImport("coredll.dll")]
            private extern static void GetSystemTime(ref SYSTEMTIME lpSystemTime);

            [DllImport("coredll.dll")]
            private extern static uint SetSystemTime(ref SYSTEMTIME lpSystemTime);

            [DllImport("coredll.dll")]
            private extern static uint SetLocalTime(ref SYSTEMTIME lpSystemTime);

            /// <summary>
            /// Copies each component and calls SetLocalTime, so the value is taken as local time.
            /// For 14:05:30.250 the fields become wHour 14, wMinute 5, wSecond 30 and wMilliseconds
            /// 250. DayOfWeek counts from Sunday = 0, as SYSTEMTIME does. The native return value
            /// is ignored.
            /// </summary>
            public static void SetDateTime(DateTime dtUserDateTime)
            {
                SYSTEMTIME lpUTCSystemTime = new SYSTEMTIME();

                lpUTCSystemTime.wYear = (ushort)dtUserDateTime.Date.Year;
                lpUTCSystemTime.wMonth = (ushort)dtUserDateTime.Date.Month;
                lpUTCSystemTime.wDayOfWeek = (ushort)dtUserDateTime.Date.DayOfWeek;
                lpUTCSystemTime.wDay = (ushort)dtUserDateTime.Date.Day;
                lpUTCSystemTime.wHour = (ushort)dtUserDateTime.Hour;
                lpUTCSystemTime.wMinute = (ushort)dtUserDateTime.Minute;
                lpUTCSystemTime.wSecond = (ushort)dtUserDateTime.Second;
                lpUTCSystemTime.wMilliseconds = (ushort)dtUserDateTime.Millisecond;

                SetLocalTime(ref lpUTCSystemTime);
            }
        }


        #endregion

        public static string CurrentDateFormat
        {
            // Follows the current culture. Under German settings, for example, this yields
            // "dd.MM.yyyy".
            get { return System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToString(); }
        }

        /// <summary>
        /// Replaces every "{0}", not just the first. An empty sExp returns "" at once, and a null
        /// sExp throws.
        /// </summary>
        public static string Replace(string sExp, string Replace)
        {
            if (sExp == "")
            {
                return "";
            }
            string tmp = sExp.Replace("{0}", Replace);
            return tmp;
        }

        /// <summary>
        /// Replaces the positional tokens $1, $2 and so on with the array entries in order. "Lager
        /// $1 von $2" with {"A","B"} becomes "Lager A von B". A null array returns sExp unchanged.
        /// </summary>
        public static string Replace(string sExp, string[] avntReplace)
        {
            if (avntReplace != null)
            {
                if (!sExp.Equals(""))
                {
                    for (int i = 0; i < avntReplace.Length; i++)
                    {
                        sExp = sExp.Replace("$" + (i + 1), avntReplace[i]);
                    }
                }
                else
                {
                    return "";
                }
            }
            else
            {
                return sExp;
            }
            return sExp;
        }

        public static string Decimal2SqlString(string Expression)
        {
            // Turns every comma into a dot for SQL numeric literals, so "12,5" becomes "12.5".
            return Expression.Replace(",", ".");
        }

        public static string ChangeDecimalSeparator(string Expression)
        {
            // Both ',' and '.' are turned into the current currency decimal separator. Under a
            // culture that uses a comma, "12.5" becomes "12,5".
            string sNext = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator;
            Expression = Expression.Replace(",", sNext);
            Expression = Expression.Replace(".", sNext);
            return Expression;
        }

        /// <summary>
        /// Reads a smallint flag where 0 is false and any other value is true. The unboxing cast
        /// needs a boxed Int16, so an int, a long or DBNull throws InvalidCastException. Null
        /// returns false.
        /// </summary>
        public static bool KHKBooleanToBool(object khk)
        {
            if (khk == null)
            {
                return false;
            }
            Int16 val = (Int16)khk;
            if (val == 0)
            { return false; }
            else
            { return true; }
        }

        /// <summary>
        /// Writes true as -1 and false or null as 0. A stored 1 therefore reads as true but is
        /// written back as -1.
        /// </summary>
        internal static Int16 BoolToKHKbool(Nullable<bool> khk)
        {
            if (!khk.HasValue)
            {
                return 0;
            }

            if (khk == true)
            {
                return -1;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Doubles single quotes and wraps the text in quotes, so O'Neil becomes 'O''Neil'. Null
        /// gives an empty string, not NULL.
        /// </summary>
        public static string Str2Sql(string Value)
        {
            if (Value == null)
            {
                return string.Empty;
            }
            Value = Value.Replace("'", "''");
            Value = "'" + Value + "'";
            return Value;
        }

        public static string Str2Sql(string Value, bool bNull)
        {
            // An empty string always gives NULL. A null string gives NULL only when bNull is set;
            // otherwise it falls through to the overload above and yields an empty string.
            if ((Value == "") | ((Value == null) && (bNull == true)))
            {
                return "NULL";
            }
            else
            {
                return Tools.Str2Sql(Value);
            }
        }

        /// <summary>
        /// DateTime(0) counts as "no date" and gives NULL when bNull is set. Any other value
        /// becomes CONVERT(DATETIME, '...', 101), where style 101 reads month first. Under en-US,
        /// 14:05:30 is written as 02:05:30 PM because of the hh and tt pattern.
        /// </summary>
        public static string DateTime2SQl(DateTime dt, string Format, IFormatProvider DateFormat, bool bNull)
        {
            DateTime nullDate = new DateTime(0);

            if ((dt == nullDate) && (bNull == true))
            {
                return "NULL";
            }
            else if (dt != nullDate)
            {
                return "CONVERT(DATETIME, " + Str2Sql(dt.ToString("MM/dd/yyyy hh:mm:ss tt", DateFormat)) + ",101)";
            }
            else if (bNull == false)
            {
                // A zero date with bNull false is still written out, as 01/01/0001 12:00:00 AM.
                return "CONVERT(DATETIME, " + Str2Sql(dt.ToString("MM/dd/yyyy hh:mm:ss tt", DateFormat)) + ",101)";
            }
            else
            {
                return "NULL";
            }
        }

        /// <summary>
        /// First normalizes both separators to the culture's separator, then treats any exception
        /// from Convert.ToDecimal as false. A null Value throws inside the try and so also returns
        /// false.
        /// </summary>
        public static bool IsDecimal(string Value)
        {
            bool Wert = true;
            try
            {
                Convert.ToDecimal(Tools.ChangeDecimalSeparator(Value));
            }
            catch
            {
                Wert = false;
            }
            return Wert;
        }

        public static bool IsDate(string Value)
        {
            bool Wert = true;
            try
            {
                // Parses with the current culture, so whether a given text counts as a date
                // depends on the device settings.
                DateTime.Parse(Value);
            }
            catch
            {
                Wert = false;
            }
            return Wert;
        }

        /// <summary>
        /// An empty string is false. Char.IsNumber accepts any Unicode numeric character, not just
        /// 0 to 9, and rejects signs and separators, so "-1" and "1.5" are false. A null argument
        /// throws.
        /// </summary>
        public static bool IsNumber(string eingabe)
        {
            bool isZahl = true;

            if (eingabe.Equals(""))
            {
                isZahl = false;
            }
            for (Int16 zaehler = 0; zaehler <= eingabe.Length - 1; zaehler++)
            {
                isZahl = Char.IsNumber(eingabe, zaehler);
                if (isZahl == false) break;
            }
            return isZahl;

        }

        public static string ChangeKHKSeparotorSymbol(string String)
        {
            // Turns '|' into newline and '~' into tab, one character at a time.
            String = String.Replace('|', '\n');
            String = String.Replace('~', '\t');
            return String;
        }

        /// <summary>
        /// A factor of 0 returns menge unchanged and unrounded. If istBasis is set the method
        /// multiplies, otherwise it divides, then rounds with decimal.Round's default banker's
        /// rounding: 10 / 3 with 2 places gives 3.33, and 2.5 × 1 with 0 places gives 2.
        /// </summary>
        public static decimal MengeUmrechnen(decimal menge, decimal umrechnungsfaktor, int Nachkommastellen, bool istBasis)
        {
            decimal meng = 0;

            if (umrechnungsfaktor == 0)
            {
                return menge;
            }

            try
            {
                if (istBasis)
                {
                    meng = menge * umrechnungsfaktor;
                }
                else
                {
                    meng = menge / umrechnungsfaktor;
                }
                meng = decimal.Round(meng, Nachkommastellen);
            }
            catch { }
            return meng;
        }

        /// <summary>
        /// Has three cases. An all-digit start that contains no '0' simply counts up, so "19" with
        /// 3 gives 20, 21, 22. A start ending in a non-digit gets a suffix appended, so "AB" gives
        /// AB1, AB2. Anything else increments its trailing digit block. An empty nummerStart throws
        /// on the last-character check.
        /// </summary>
        public static List<string> NummerVergabe(string nummerStart, Int32 anzahl)
        {
            List<string> nummerliste = new List<string>();

            if (IsNumber(nummerStart) && (nummerStart.IndexOf("0") == -1))
            {
                long num = 0;
                try
                {
                    // If the parse fails, for example because the digits overflow a long, num
                    // stays 0 and the series starts at 1.
                    num = long.Parse(nummerStart);
                }
                catch
                {
                }

                for (int i = 0; i < anzahl; i++)
                {
                    num++;
                    nummerliste.Add(num.ToString());
                }
            }
            else
            {
                string sNummer = String.Empty;
                Int32 iLaenge = 0;

                if (!IsNumber(nummerStart[nummerStart.Length - 1].ToString()))
                {
                    for (int i = 0; i < anzahl; i++)
                    {
                        nummerliste.Add(nummerStart + (i + 1));
                    }
                }
                else
                {
                    // Walks suffixes from shortest to longest. For "AB0099" the suffixes 9, 99,
                    // 099 and 0099 are numeric and "B0099" is not, so iLaenge stops at 2 and the
                    // prefix is "AB".
                    for (Int32 n = nummerStart.Length; n > -1; n--)
                    {
                        if (n - 1 >= 0)
                        {
                            string Nr = nummerStart.Substring(n - 1);
                            if (IsNumber(Nr))
                            {
                                iLaenge = n;
                            }
                            else
                            {
                                iLaenge = n;
                                break;
                            }
                        }
                    }

                    if (IsNumber(nummerStart))
                    {
                        // For an all-digit start the loop ends with iLaenge 1, so it is reset to 0
                        // to make the whole string the digit block.
                        iLaenge = 0;
                    }
                    sNummer = nummerStart.Substring(0, iLaenge);
                    string q = nummerStart.Substring(iLaenge);
                    Int64 t = Int64.Parse(q);
                    for (Int32 i = 0; i < anzahl; i++)
                    {
                        t++;
                        string tmp = t.ToString();
                        // Padding keeps the block width, so "AB0099" with 2 gives AB0100, AB0101.
                        // An all-digit start has no prefix and counts as one block, so "190"
                        // gives 191, 192, and later 200.
                        tmp = tmp.PadLeft(q.Length, '0');
                        nummerliste.Add(sNummer + tmp);
                    }
                }
            }
            return nummerliste;
        }

        /// <summary>
        /// Holds one progress dialog in static fields shared by the whole app.
        /// </summary>
        public class Metr
        {
            static ProgressBar frmProgressBar;
            static Int64 Max;
            static Int64 CurrentCount;

            /// <summary>
            /// Closes any dialog still open, shows the new one, and pumps messages so it is painted
            /// at once. Max at or below 0 becomes 1, which keeps MoveBar from dividing by zero.
            /// </summary>
            public static void Init(string Info, Int64 Max)
            {
                if (Tools.Metr.frmProgressBar != null)
                {
                    Tools.Metr.frmProgressBar.Close();
                    Tools.Metr.frmProgressBar.Dispose();
                }

                Tools.Metr.frmProgressBar = new ProgressBar(Info);
                Tools.Metr.frmProgressBar.Show();
                System.Windows.Forms.Application.DoEvents();

                if (Max <= 0)
                {
                    Max = 1;
                }

                Tools.Metr.Max = Max;
                Tools.Metr.CurrentCount = 0;
            }

            /// <summary>
            /// Uses the count before incrementing it. With Max 4, five calls show 0, 25, 50, 75 and
            /// 100. The Int64 division truncates before the conversion to decimal, so with Max 3
            /// the second call shows 33. Calling it before Init has no effect.
            /// </summary>
            public static void MoveBar()
            {
                if (Tools.Metr.frmProgressBar == null)
                {
                    return;
                }

                decimal Nummer;
                Nummer = (Tools.Metr.CurrentCount * 100) / Max;
                Int32 i = Int32.Parse(decimal.Round(Nummer, 0).ToString());
                Tools.Metr.frmProgressBar.UpdateProgressBar(i);
                Tools.Metr.CurrentCount++;
            }

            public static void Close()
            {
                if (Tools.Metr.frmProgressBar == null)
                {
                    return;
                }
                Tools.Metr.frmProgressBar.Dispose();
                Tools.Metr.frmProgressBar.Close();
            }
        }

        /// <summary>
        /// With a non-zero delay the text is typed out in text.Length+1 steps, from "" to the full
        /// text. Each step pumps messages and then sleeps, so "OK" with 50 blocks the UI thread for
        /// about 150 ms.
        /// </summary>
        public static void SetLabelText(Label lblAny, string text, Int32 deleyInterval)
        {
            if (deleyInterval == 0)
            {
                lblAny.Text = text;
                return;
            }
            for (Int32 c = 0; c <= text.Length; c++)
            {
                lblAny.Text = text.Substring(0, c);
                System.Windows.Forms.Application.DoEvents();
                System.Threading.Thread.Sleep(deleyInterval);
            }
        }

        public static int ScaleWidth(System.Windows.Forms.Form form, int width)
        {
            // The integer division happens first, so the factor is truncated. A 480-wide form
            // gives 2 × width, a 300-wide form gives 1 × width, and anything under 240 gives 0.
            return form.Width / 240 * width;
        }

        /// <summary>
        /// Splits a packed value laid out as blue, green, red from high byte to low. For 0xFF8040
        /// this gives blue 255, green 128 and red 64. Zero or negative input leaves all three at 0.
        /// </summary>
        public static void ParseRgb(int rgb, out int red, out int green, out int blue)
        {

            red = 0;
            green = 0;
            blue = 0;
            try
            {
                if (rgb > 0)
                {
                    blue = (int)decimal.Divide((decimal)rgb, (decimal)Math.Pow(2, 16));
                    green = (int)decimal.Divide((decimal)rgb - (decimal)(blue * Math.Pow(2, 16)), (decimal)Math.Pow(2, 8));
                    red = (int)decimal.Divide((decimal)rgb - (decimal)(blue * Math.Pow(2, 16) + green * Math.Pow(2, 8)), (decimal)Math.Pow(2, 0));

                }
            }
            catch
            {
                red = 0;
                green = 0;
                blue = 0;
            }
        }

        /// <summary>
        /// Writes a new file for each call, named MdeErr-yyyyMMdd-HHmmss.log, in a LOG folder next
        /// to the assembly, creating the folder if needed. It holds the time, the assembly name and
        /// version, and the message. A second call in the same second replaces the file, and any
        /// failure is shown in a message box.
        /// </summary>
        public static void SaveErrLog(string message)
        {
            try
            {
                string AnwendungsName;
                string AnwendungsVersion;
                Assembly oAsm = System.Reflection.Assembly.GetExecutingAssembly();
                AssemblyName oAsmName = oAsm.GetName();
                AnwendungsName = oAsmName.Name;
                AnwendungsVersion = oAsmName.Version.Major.ToString() + "." + oAsmName.Version.Minor.ToString() + "." + oAsmName.Version.Build.ToString() + "." + oAsmName.Version.Revision.ToString();
                string TimeofCreation = DateTime.Now.ToString("yyyyMMdd-HHmmss");
                string currentdir = Path.GetDirectoryName(oAsm.GetName().CodeBase) + "\\";
                string fileName = "";
                if (currentdir != "")
                {
                    if (!Directory.Exists((currentdir + "LOG")))
                    {
                        Directory.CreateDirectory((currentdir + "LOG"));
                    }
                    currentdir = currentdir + "LOG";
                }
                if (currentdir == "")
                {
                    fileName = "MdeErr-" + TimeofCreation + ".log";
                }
                else
                {
                    fileName = currentdir + "\\MdeErr-" + TimeofCreation + ".log";
                }
                using (StreamWriter writer = File.CreateText(fileName))
                {
                    writer.WriteLine(DateTime.Now.ToString("F"));
                    writer.WriteLine(AnwendungsName + " Version " + AnwendungsVersion);
                    writer.WriteLine(message.ToString());
                    writer.Close();
                }
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

        public static void ShowPanel(Panel panel, Form form)
        {
            // Looks only at the form's direct children. Panels inside other containers are
            // untouched, and if the given panel is not a direct child, every direct-child panel is
            // hidden.
            foreach (Control ctrl in form.Controls)
            {
                if (ctrl is Panel)
                {
                    if (ctrl == panel)
                    {
                        ctrl.Visible = true;
                    }
                    else
                    {
                        ctrl.Visible = false;
                    }
                }
            }
        }

        public static string ToBase64String(string str)
        {
            // Encodes as UTF-8 before Base64, which FromBase64String reverses. A null argument
            // throws.
            byte[] encbuff = Encoding.UTF8.GetBytes(str);
            string text = Convert.ToBase64String(encbuff);
            return text;
        }

        public static string FromBase64String(string base64string)
        {
            string retStr = string.Empty;

            try
            {
                // Input that is not valid Base64 gives an empty string instead of an exception.
                byte[] decbuff = Convert.FromBase64String(base64string);
                retStr = System.Text.Encoding.UTF8.GetString(decbuff, 0, decbuff.Length);
            }
            catch (System.Exception)
            {
                retStr = string.Empty;
            }

            return retStr;
        }

        /// <summary>
        /// preprocesses the Freigabestatus of an object (means that one wants the object to be displayed, deleted, added even though it is not Freigegeben
        /// </summary>
        public static bool ValidateFreigabeStatus(Enumerations.FreigabeStatus FreigabeStatusObject, Enumerations.FreigabeStatusZulaessigModus FreigabeStatusBelegart)
        {
            // Returns true only when the object's status has its matching bit set in the allowed
            // mask. A mask of Freigegeben|Sonderfreigabe accepts those two statuses and rejects
            // Gesperrt and Ungeprueft, and any status value not checked here returns false.
            if (FreigabeStatusObject == Enumerations.FreigabeStatus.Gesperrt && 
                (FreigabeStatusBelegart & Enumerations.FreigabeStatusZulaessigModus.Gesperrt) == Enumerations.FreigabeStatusZulaessigModus.Gesperrt)
            {
                return true;
            }
            if (FreigabeStatusObject == Enumerations.FreigabeStatus.Ungeprueft &&
                (FreigabeStatusBelegart & Enumerations.FreigabeStatusZulaessigModus.Ungeprueft) == Enumerations.FreigabeStatusZulaessigModus.Ungeprueft)
            {
                return true;
            }
            if (FreigabeStatusObject == Enumerations.FreigabeStatus.Freigegeben &&
                (FreigabeStatusBelegart & Enumerations.FreigabeStatusZulaessigModus.Freigegeben) == Enumerations.FreigabeStatusZulaessigModus.Freigegeben)
            {
                return true;
            }
            if (FreigabeStatusObject == Enumerations.FreigabeStatus.Sonderfreigabe &&
                (FreigabeStatusBelegart & Enumerations.FreigabeStatusZulaessigModus.Sonderfreigabe) == Enumerations.FreigabeStatusZulaessigModus.Sonderfreigabe)
            {
                return true;
            }
            return false;
        }

        public static void HideKeybord()
        {
            // Only writes the DWORD value 1 under the Sip key. It does not touch the input panel
            // directly, so any effect depends on the system reading this value.
            Microsoft.Win32.Registry.SetValue(
              @"HKEY_CURRENT_USER\ControlPanel\Sip",
              "TurnOffAutoDeploy",
              1,
              RegistryValueKind.DWord);
        }
	}
}
