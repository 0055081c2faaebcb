/*
 * Holds the device program's configuration in a key/value table. The table is filled from an
 * appSettings-style XML file in the program's current directory, and Init turns it into typed
 * setting structs. Callers edit those structs and the string properties, and Save writes
 * everything back as XML. Each string property reads or writes one key with a fixed fallback;
 * password entries are encrypted, and booleans are stored as -1 and 0. Static helpers detect the
 * Windows platform, derive a machine identifier (remote session client name, host name, processor
 * and MAC data, or the Windows CE hardware ID), and report things such as the program directory, a
 * second running instance or the host's IPv4 address. The constructor seeds the table and builds
 * the machine ID before calling Init, which loads the file.
 */
using System;
using System.Net;
using System.Text;
using System.Net.Sockets; 
using System.Data;
using System.Reflection;
using System.IO;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using System.Data.SqlServerCe;
using System.Threading;
using Process = belnetor.MDE.InstallCAB.Process;
  
[assembly: CLSCompliant(true)]

namespace belnetor.MDE.Device.App
{
    public partial class Konfigurator
    {
        #region Defines
        public static bool IstTestVersion = false;

        public static int GlobalMemoryStatusProgramStart;

        // DefaultDataBaseName
        private const string DefaultDataBaseName = "quateLixBelegeCe35.sdf";

        // SQLServerCEServerAgentDll
        private const string SQLServerCEServerAgentDll = @"sqlcesa35.dll";

        // WebServiceAsmx
        private const string WebServiceAsmx = @"MDEZentrale.asmx";

        /// <summary>
        /// These three are plain static fields, not constants, so their values come from
        /// initializers that run in textual order. They must stay above IOCTL_HAL_GET_DEVICEID,
        /// whose initializer reads them; otherwise FILE_DEVICE_HAL would still read 0 at that
        /// point.
        /// </summary>
        private static int METHOD_BUFFERED = 0;
        private static int FILE_ANY_ACCESS = 0;
        /// <summary>
        /// With the CTL_CODE layout shown below, FILE_DEVICE_HAL 0x101 shifted left by 16 gives
        /// 0x01010000. Access 0 adds nothing, function 21 shifted left by 2 adds 0x54, and method 0
        /// adds nothing, so IOCTL_HAL_GET_DEVICEID evaluates to 0x01010054.
        /// </summary>
        private static int FILE_DEVICE_HAL = 0x00000101;

        // #define CTL_CODE(DeviceType, Function, Method, Access) (((DeviceType) << 16) | ((Access) << 14) | ((Function) << 2) | (Method))
        // CTL_CODE(FILE_DEVICE_HAL, 21, METHOD_BUFFERED, FILE_ANY_ACCESS )
        private static int IOCTL_HAL_GET_DEVICEID = (FILE_DEVICE_HAL << 16) | (FILE_ANY_ACCESS << 14) | (21 << 2) | (METHOD_BUFFERED);

        // ERROR_NOT_SUPPORTED   50
        private const Int32 ERROR_NOT_SUPPORTED = 50;

        // ERROR_INSUFFICIENT_BUFFER  122
        private const Int32 ERROR_INSUFFICIENT_BUFFER = 122;

        #endregion

        #region Native

        [DllImport("user32.dll")]
        public static extern int GetWindowThreadProcessId(int hWnd, out int lpdwProcessId);

        /// <summary>
        /// KernelIoControl is exported by coredll.dll, the Windows CE system library, so it can
        /// only be called on a device. SetLastError = true is what lets getDeviceID fetch the
        /// failure code with Marshal.GetLastWin32Error after a false return.
        /// </summary>
        [DllImport("coredll.dll", SetLastError = true)]
        private static extern bool KernelIoControl(int dwIoControlCode, IntPtr lpInBuf, int nInBufSize, byte[] lpOutBuf, int nOutBufSize, ref int lpBytesReturned);

        /// <summary>
        /// Also taken from coredll.dll and called by IsNordicRfid. On a desktop that library is
        /// absent, so the call throws there and that method's catch turns the failure into false.
        /// LoadLibrary itself returns a zero handle when the named library cannot be loaded.
        /// </summary>
        [DllImport("coredll.dll", SetLastError = true)]
        internal static extern IntPtr LoadLibrary(string lpFileName);

        #endregion

        #region Klasse MDESecurity
        /// <summary>
        /// Helpers for registration keys: RepareKey normalises a dash-separated key so that every
        /// group has at least two characters, and complete inserts two fixed letters into a string.
        /// Neither method reads or writes any field, so one instance can serve any number of calls.
        /// </summary>
        public class MDESecurity
        {
            /// <summary>
            /// Inserts "a" at index 2 and then "s" at index 5 of the already lengthened string.
            /// Example: "abcdef" becomes "abacdef" and then "abacdsef". The input needs at least
            /// four characters, because the second insert needs a length of five; shorter input
            /// makes Insert throw ArgumentOutOfRangeException.
            /// </summary>
            private string complete(string s)
            {
                s = s.Insert(2, "a");
                s = s.Insert(5, "s");
                return s;
            }

            public MDESecurity()
            {
            }
             

            /// <summary>
            /// Repariert den registrationkey
            /// </summary>
            /// <param name="Key">registrationkey 00-00-00-00-00-01</param>
            /// <returns> Reparierte Key 00-00-00-00-00-01</returns>
            public string RepareKey(string Key)
            {
                // Walks the key group by group, using each dash as a separator. Groups of length 0
                // or 1 get a "0" prefix, and the groups are joined again with dashes. Example:
                // "1-2-a-bc" gives "01-02-0a-bc". Groups longer than two characters are copied
                // unchanged, so "123-4" becomes "123-04".
                bool goon = true;
                int startIndex = 0;
                int posIndex;
                string Guid = String.Empty;
                string ReparierteKey = String.Empty;

                // 47 characters is the length of sixteen two-character groups plus fifteen dashes.
                // A key of exactly that length is treated as already repaired and returned
                // untouched, whatever it contains.
                if (Key.Length == 47)
                {
                    return Key;
                }
                // Keys shorter than four characters are returned as given. Key.Length is read
                // before any other check, so a null key throws NullReferenceException instead.
                if (Key.Length < 4)
                {
                    return Key;
                }

                while (goon)
                {

                    Guid = String.Empty;
                    // posIndex is the next dash at or after startIndex, or -1 when the rest of the
                    // key has no more dashes.
                    posIndex = Key.IndexOf("-", startIndex);
                    if (posIndex == -1)
                    {
                        // With posIndex at -1 this test holds, so the group becomes everything
                        // from startIndex to the end of the key. That is the final group, and the
                        // loop stops after appending it.
                        if ((posIndex - startIndex) < Key.Length)
                        {
                            Guid = Key.Substring(startIndex, Key.Length - startIndex);
                        }
                        else
                        {
                            Guid = Key.Substring(startIndex, posIndex - startIndex);
                        }

                        // Padding adds at most one zero: an empty last group, as in a key ending
                        // with a dash, turns into "0", and a single character such as "7" turns
                        // into "07".
                        if (Guid.Length < 2)
                        {
                            Guid = "0" + Guid;
                        }

                        if (ReparierteKey.Length == 0)
                        {
                            ReparierteKey = Guid;
                        }
                        else
                        {
                            ReparierteKey = ReparierteKey + "-" + Guid;
                        }
                        goon = false;
                    }
                    else
                    {

                        // The group is the text between startIndex and the dash. Two dashes in a
                        // row give an empty group, which the padding below turns into "0".
                        Guid = Key.Substring(startIndex, posIndex - startIndex);
                        if (Guid.Length < 2)
                        {
                            Guid = "0" + Guid;
                        }

                        if (ReparierteKey.Length == 0)
                        {
                            ReparierteKey = Guid;
                        }
                        else
                        {
                            ReparierteKey = ReparierteKey + "-" + Guid;
                        }

                        // Moves the start one character past the dash just consumed, so the next
                        // IndexOf begins at the following group.
                        startIndex = posIndex;
                        startIndex++;

                        // Stops once the rebuilt key reaches 47 characters or more; any groups
                        // still left in the input are dropped rather than appended. This check
                        // runs only after a group that ended at a dash, never after the final
                        // group.
                        if ((ReparierteKey.Length == 47) || (ReparierteKey.Length > 47))
                        {
                            goon = false;
                        }
                    }

                }

                return ReparierteKey;
            }


        }
        #endregion

        #region PlatformDetector
        /// <summary>
        /// Maps Environment.OSVersion.Platform onto the Konfigurator.Platform values, and on
        /// Windows CE also reads the platform type string from SystemParametersInfo.
        /// GetCurrentDirectory, GetDeviceID, buildMachineID and the other static helpers branch on
        /// its result.
        /// </summary>
        public class PlatformDetector
        {

            [DllImport("coredll.dll")]
            static extern bool SystemParametersInfo(uint uiAction, uint uiParam, StringBuilder pvParam, uint fWinIni);

            /// <summary>
            /// Action code for SystemParametersInfo that asks for the platform type as text written
            /// into the pvParam buffer.
            /// </summary>
            static uint SPI_GETPLATFORMTYPE = 257;


            /// <summary>Returns the current platform.</summary>
            /// <returns>One of the Platform fields.</returns>
            /// <remarks></remarks>
            public static Konfigurator.Platform GetPlatform()
            {
                // Nothing is cached: each call re-reads the OS version and, on Windows CE, calls
                // SystemParametersInfo again. Several helpers in this class call it up to four
                // times in one method.
                Platform platform = Platform.Unknown;
                // Test on PlatformID
                switch (Environment.OSVersion.Platform)
                {
                    // Only these PlatformID values are mapped; a desktop under Mono (Unix) runs
                    // in the Win32NT desktop mode. Any other value leaves Platform.Unknown, and
                    // then GetCurrentDirectory returns "" and GetDeviceID keeps its "nicht
                    // definiert" text before hashing.
                    case PlatformID.Unix:
                    case PlatformID.Win32NT:
                        // version is Windows 2000 or XP
                        platform = Platform.Win32NT;
                        break;
                    case PlatformID.Win32S:
                        platform = Platform.Win32S;
                        break;
                    case PlatformID.Win32Windows:
                        // version is Windows 98 or ME
                        platform = Platform.Win32Windows;
                        break;
                    case PlatformID.WinCE:
                        // All Smart Device platforms have a PlatformID of WinCE
                        platform = CheckWinCEPlatform();
                        break;
                }

                return platform;

            }


            /// <summary>Returns the specific Smart Device platform (Pocket PC or SmartPhone)</summary>
            /// <returns>One of the Platform fields or Platform.WindowsCE if the platform is not Pocket PC or SmartPhone</returns>
            /// <remarks></remarks>
            private static Konfigurator.Platform CheckWinCEPlatform()
            {
                // WindowsCE is the answer whenever the returned text is neither of the two names
                // matched below, including when the call left the buffer empty.
                Platform platform = Platform.WindowsCE;
                StringBuilder sbPlatform = new StringBuilder(200);
                // The 200-character StringBuilder is the receive buffer, and its size is passed as
                // uiParam. The bool result is not checked, so a failed call leaves an empty string
                // and the WindowsCE default.
                SystemParametersInfo
                    (SPI_GETPLATFORMTYPE, (uint)200, sbPlatform, 0);
                string strPlatform = sbPlatform.ToString();
                // The switch compares exactly and case-sensitively, so "PocketPC" and "SmartPhone"
                // must match letter for letter; any other text keeps WindowsCE.
                switch (strPlatform)
                {
                    case "PocketPC":
                        platform = Platform.PocketPC;
                        break;
                    case "SmartPhone":
                        platform = Platform.Smartphone;
                        break;
                }
                return platform;
            }


        }
        #endregion

        /// <summary>
        /// Static window state shared by every Konfigurator instance. Save writes the window
        /// position from FormLocation, so code that moves the main form must keep FormLocation
        /// current for the position to survive a restart.
        /// </summary>
        public static Size FormSize = new Size();
        public static FormWindowState WindowState = new FormWindowState();
        public static Point FormLocation = new Point();
        public static Form FormParent = null;

        public bool IstDatenWurdeRepliziert = false;

        public bool IstMeldungMitBelegJahrAnzeigen = true;

        /// <summary>
        /// Nullable handle cache for mhl_srv.dll. Null means LoadLibrary has not returned yet,
        /// IntPtr.Zero means it returned and failed, and any other value is the loaded module.
        /// IsNordicRfid calls LoadLibrary only while the cache is null.
        /// </summary>
        private IntPtr? _mhl_srv_dll = null;

        #region Klasse Request

        /// <summary>
        /// Flags for the data areas requested on replication. Init and Save map each flag to a key
        /// named "Request" plus the field name, stored as -1 for true and 0 for false.
        /// </summary>
        public struct RequestData
        {
            public bool Palette;
            public bool Artikel;
            public bool Kunden;
            public bool Lieferant;
            public bool Lagerplatz;
            public bool DateZeit;
            public bool ArtikelLagerbestand;
        }

        /// <summary>
        /// Request and the other setting structs are held in public fields of Konfigurator, so
        /// writes such as ReplRequest.Data.Palette = true change the stored value in place. If
        /// these were turned into properties, reads would return copies and such nested assignments
        /// would no longer compile.
        /// </summary>
        public struct Request
        {
            public RequestData Data;
        }
        #endregion

        #region Klasse Lizenz
        public struct Lizenz
        {
            public bool Valid;
            public string Key;
        }
        #endregion

        #region Klasse ArtikelSuchenBereich|Settings
        /// <summary>
        /// One set of search areas. ArtikelSucheSettings holds two copies, one for the local
        /// database and one for the publisher database. IsEANSearch reads the EANNummer flag of
        /// whichever copy matches the caller's choice.
        /// </summary>
        public struct ArtikelSucheBereich
        {
            public bool EANNummer;
            public bool Artikelnummer;
            public bool Matchcode;
            public bool Bestellnummer;
            public bool Charge;
            public bool NveNummer;
        }

        /// <summary>
        /// Persisted under keys of the form "ArtikelSucheEinstellungen." plus the field path, for
        /// example "ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer", each as -1
        /// or 0.
        /// </summary>
        public struct ArtikelSucheSettings
        {
            public bool ArtikelSuchenInLocalDB;
            public bool ArtikelSuchenInPublisherDB;
            public bool NichtVorhandeneArtikelZulaessig;
            public ArtikelSucheBereich ArtikelSucheBereichInLocalDB;
            public ArtikelSucheBereich ArtikelSucheBereichInPublisherDB;
        }
        #endregion

        #region Klasse PaletteSucheBereich|Settings
        /// <summary>
        /// Persisted under "PaletteSucheEinstellungen." plus the field name.
        /// InitDeviceSettingsDefault sets only PaletteSucheByCharge and PaletteSucheByPalID, so the
        /// other two start as false on a new instance unless the file sets them.
        /// </summary>
        public struct PalettesucheSettings
        {
            public bool PaletteSucheByArtikelnummer;
            public bool PaletteSucheByCharge;
            public bool PaletteSucheBenutzerdefinierteSuche;
            public bool PaletteSucheByPalID;
        }
        #endregion

        #region Klasse ProgramSettings 
        /// <summary>
        /// General program settings. Most fields use keys named "Settings." plus the field name.
        /// Mandant, Erfasser, BelegJahr, PalettenMode, Online and DatenaktualisierungNachAnmeldung
        /// use bare keys instead, and Online is stored under "AutoRepl".
        /// </summary>
        public struct ProgramSettings
        {
            public string Mandant;
            public string Erfasser;

            /// <summary>
            /// Parsed with Int16.Parse in Init, so a stored year must fit in a short; Save writes
            /// it back as the short value.
            /// </summary>
            public short BelegJahr;
            public bool PalettenMode;

            public bool Online;
            public bool DatenaktualisierungNachAnmeldung;
            public bool DatabaseModeOnline;

            public string PasswortZuEinstellungen;

            public bool InMengeFeldEAN128Erlauben;
            public bool InArtikelFeldEAN128Erlauben;
            public bool InChargeFeldEAN128Erlauben;
            public bool InArtikelFeldSonderBarcodeErlauben;
            public bool InMengeFeldAI30Erlauben;
            public bool InMengeFeldAI37Erlauben;

            public int MengeGegenPlatzID;
            public int MaxAbweichung;
            public int InventurMengeMaxProzentuelleAbweichung;
            public bool InventurVEMengeAnzeigen;
            public bool LagerAusBestandauskunftUbernemen;

            public bool AnzeigenBezeichnung2;

            /// <summary>
            /// Parsed with Int32.Parse from "Settings.AiSchema" rather than treated as a -1/0 flag;
            /// InitDeviceSettingsDefault sets it to 1.
            /// </summary>
            public int AiSchema;

            public bool WarnungBeiNichtGenuegendSpeicher;
            public bool AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher;

            /// <summary>
            /// Window geometry: height and width default to 320 and 240, and the scale factor to
            /// 1.0. Init loads the location pair into these fields, but Save writes the location
            /// from the static FormLocation instead.
            /// </summary>
            public int Form_Size_Height;
            public int Form_Size_Width;
            public float Form_Scale_Factor;
            public int Form_Location_X;
            public int Form_Location_Y;
            public int Form_Farbe;
            public string Form_Kuerzel;

        }
        #endregion 

        #region Klasse ProgrammSprache
        /// <summary>
        /// Programmiersprachenkennung
        /// </summary>
        public struct ProgramLanguage
        {

            /// <summary>
            /// Deutsch|Englisch
            /// </summary>
            public string Language;
        }
        #endregion

        #region Klasse Chargeneinstellung
        public struct ChargeSettings
        {
            public bool DialogAltesteVerfalsdatum;
            public bool PruefungAlterstesVerfalsdatum;
        }
        #endregion

        #region Klasse Netzwerkverbindung
        /// <summary>
        /// Persisted as "NetworkConnection.AutoNetworkConnection" in -1/0 form and
        /// "NetworkConnection.NetworkName" as plain text; the defaults are false and an empty name.
        /// </summary>
        public struct NetworkConnectionSettings
        {
            public bool AutoNetworkConnection;
            public string NetworkName;
        }
        #endregion

        #region Chargenwareneinsatz

        /// <summary>
        /// Persisted as "Chargenwareneinsatz.VerwendungNeuesteCharge" in -1/0 form; the default is
        /// false.
        /// </summary>
        public struct ChargenwareneinsatzSettings
        {
            public bool VerwendungNeuesteCharge;
        }

        #endregion 

        #region RFID

        /// <summary>
        /// Persisted as "RFID.Aktivieren" in -1/0 form with false as default. IsNordicRfid checks
        /// the device libraries without looking at this flag.
        /// </summary>
        public struct RFIDSettings
        {
            public bool Aktivieren;
        }

        #endregion

        #region Konfiguratoren
        /// <summary>
        /// Full path of the settings file, rebuilt on every access from GetCurrentDirectory. On
        /// Windows CE platforms that is the assembly's folder; on the desktop it is the process
        /// working directory. On an Unknown platform the directory part is empty, so the path
        /// becomes "\MDE Belege.exe.config".
        /// </summary>
        public string Config
        {
            get
            {
                return Konfigurator.GetCurrentDirectory() + "\\MDE Belege.exe.config"; 

            }
        }

        /// <summary>
        /// Single store behind everything persisted: read fills it from the file, the string
        /// properties read and write single keys, Init copies values into the typed fields, and
        /// Save copies them back before write dumps every entry. Save and the
        /// MdeHttpClientCredentialType setter put boxed numbers into it. Init calls ToString before
        /// parsing, so it accepts either form.
        /// </summary>
        public myHashtable HTSettings;

        // ReplRequest
        public Request ReplRequest;

        // Settings
        public ProgramSettings Settings;

        // Artikelsuche
        public ArtikelSucheSettings ArtikelSucheEinstellungen;

        // Palettensuche
        public PalettesucheSettings PaletteSucheEinstellungen;

        // Programmsprache
        public ProgramLanguage ProgrammSprache;

        // Charge
        public ChargeSettings Charge;

        // NetworkConnection
        public NetworkConnectionSettings NetworkConnection;

        // Chargenwareneinsatz
        public ChargenwareneinsatzSettings Chargenwareneinsatz;

        // RFID
        public RFIDSettings RFID;
        #endregion

        #region Get/Set Einstellungen
        /// <summary>
        /// Becomes true only at the end of an Init pass that parsed every present key without
        /// throwing. Nothing in Init resets it to false, and the catch path leaves it as it was.
        /// </summary>
        public bool _isInitialize;
        public bool IsInitialize
        {
            get
            {
                return _isInitialize;
            }
        }

        private static string _machineID;
        /// <summary>
        /// The ID lives in the static _machineID, so all instances share one value. When that value
        /// is null or empty, the getter builds it on the spot through buildMachineID. The thread
        /// started by StartProcessInitDeviceID may be building it at the same time; whichever
        /// finishes last leaves its value.
        /// </summary>
        public string MachineID
        {
            get
            {
                if (string.IsNullOrEmpty(_machineID))
                {
                    buildMachineID();
                }
                return _machineID;
            }
            set
            {
            }
        }
        /// <summary>
        /// Path of the local database file. Init takes it from the "DataBasePath" key. Save writes
        /// it back only if it contains ".sdf"; otherwise it stores an empty string.
        /// </summary>
        public string DataBasePath = string.Empty;

        /// <summary>
        /// Each string property follows the same pattern. The getter returns the stored value for
        /// its key, or a fixed fallback when the key is absent. The setter removes any existing
        /// entry before adding the new one, so Add never meets a key that is already present.
        /// Changes live only in HTSettings until Save writes the file. The admin password is kept
        /// as plain text.
        /// </summary>
        public string adminPasswort
        {
            get
            {
                if (this.HTSettings.ContainsKey("adminPasswort"))
                {
                    return (string)this.HTSettings.getItem("adminPasswort");
                }
                else
                {
                    return string.Empty;
                }
                
            }
            set
            {
                if (this.HTSettings.Contains("adminPasswort"))
                {
                    this.HTSettings.Remove("adminPasswort");
                    this.HTSettings.Add("adminPasswort", value);
                }
                else
                {
                    this.HTSettings.Add("adminPasswort", value);
                }
            }
        }

        /// <summary>
        /// Falls back to an empty string, although the constructor seeds the placeholder "(SQL
        /// Server)". That seed is lost whenever a settings file exists, because read clears the
        /// table before loading.
        /// </summary>
        public string Publisher
        {
            get
            {

                if (this.HTSettings.ContainsKey("Publisher"))
                {
                    return (string)this.HTSettings.getItem("Publisher");
                }
                else
                {
                    return string.Empty;
                }

            }
            set
            {

                if (this.HTSettings.Contains("Publisher"))
                {
                    this.HTSettings.Remove("Publisher");
                    this.HTSettings.Add("Publisher", value);
                }
                else
                {
                    this.HTSettings.Add("Publisher", value);
                }
            }

        }

        public string PublisherDatabase
        {
            get
            {
                if (this.HTSettings.ContainsKey("PublisherDatabase"))
                {
                    return (string)this.HTSettings.getItem("PublisherDatabase");
                }
                else
                {
                    return string.Empty;
                }
                
            }
            set
            {

                if (this.HTSettings.Contains("PublisherDatabase"))
                {
                    this.HTSettings.Remove("PublisherDatabase");
                    this.HTSettings.Add("PublisherDatabase", value);
                }
                else
                {
                    this.HTSettings.Add("PublisherDatabase", value);
                }
            }
          
        }

        public string Server
        {
            get
            {
                if (this.HTSettings.ContainsKey("Server"))
                {
                    return (string)this.HTSettings.getItem("Server");
                }
                else
                {
                    return string.Empty;
                }

            }
            set
            {
                if (this.HTSettings.Contains("Server"))
                {
                    this.HTSettings.Remove("Server");
                    this.HTSettings.Add("Server", value);
                }
                else
                {
                    this.HTSettings.Add("Server", value);
                }
            }
           
        }

        /// <summary>
        /// Falls back to "1433", the usual SQL Server TCP port. The value stays a string and is not
        /// checked for being numeric.
        /// </summary>
        public string ServerPort
        {
            get
            {
                if (this.HTSettings.ContainsKey("ServerPort"))
                {
                    return (string)this.HTSettings.getItem("ServerPort");
                }
                else
                {
                    return "1433";
                }
                
            }
            set
            {
                if (this.HTSettings.Contains("ServerPort"))
                {
                    this.HTSettings.Remove("ServerPort");
                    this.HTSettings.Add("ServerPort", value);
                }
                else
                {
                    this.HTSettings.Add("ServerPort", value);
                }
            }
           
        }

        public string ServerDatabase
        {
            get
            {
                if (this.HTSettings.ContainsKey("ServerDatabase"))
                {
                    return (string)this.HTSettings.getItem("ServerDatabase");
                }
                else
                {
                 
                    return string.Empty;

                }

            }
            set
            {
                if (this.HTSettings.Contains("ServerDatabase"))
                {
                    this.HTSettings.Remove("ServerDatabase");
                    this.HTSettings.Add("ServerDatabase", value);
                }
                else
                {
                    this.HTSettings.Add("ServerDatabase", value);
                }
            }
        
        }

        public string ServerLogin
        {
            get
            {
                if (this.HTSettings.ContainsKey("ServerLogin"))
                {
                    return (string)this.HTSettings.getItem("ServerLogin");
                }
                else
                {
                    return string.Empty;
                }

            }
            set
            {
                if (this.HTSettings.Contains("ServerLogin"))
                {
                    this.HTSettings.Remove("ServerLogin");
                    this.HTSettings.Add("ServerLogin", value);
                }
                else
                {
                    this.HTSettings.Add("ServerLogin", value);
                }
            }
            
        }

        /// <summary>
        /// The stored value is encrypted text that TrippleDESCSP.DecryptText turns back into the
        /// password. An empty stored value returns empty without decrypting. Any exception, such as
        /// text that does not decrypt, also yields an empty string, so callers cannot tell a
        /// missing password from one that failed to decrypt.
        /// </summary>
        public string ServerPassword
        {
            get
            {
                try
                {
                    if (this.HTSettings.ContainsKey("ServerPassword"))
                    {
                        string EncriptPasswort = (string)this.HTSettings.getItem("ServerPassword");
                        string Password = string.Empty;
                        if (EncriptPasswort != string.Empty)
                        {
                            Password = TrippleDESCSP.DecryptText(EncriptPasswort);
                        }

                        return Password;
                    }
                    else
                    {
                        return string.Empty;
                    }
                }
                catch
                {
                    return string.Empty;
                }

            }
            set
            {

                // Non-empty input is encrypted before storing; an empty string is stored as is. If
                // encryption throws, an empty string is stored instead, so the previous password
                // is replaced with nothing rather than kept.
                string EncriptPasswort = value;
                try
                {
                    if (EncriptPasswort != string.Empty)
                    {
                        EncriptPasswort = TrippleDESCSP.EncryptText(EncriptPasswort);
                    }

                }
                catch
                {
                    EncriptPasswort = string.Empty;
                }


                if (this.HTSettings.Contains("ServerPassword"))
                {
                    this.HTSettings.Remove("ServerPassword");
                    this.HTSettings.Add("ServerPassword", EncriptPasswort);
                }
                else
                {
                    this.HTSettings.Add("ServerPassword", EncriptPasswort);
                }
            }
           
        }

        /// <summary>
        /// Both timeouts fall back to "60" and are kept as strings. Converting them to numbers is
        /// left to the code that uses them.
        /// </summary>
        public string ServerConnectionTimeout
        {
            get
            {
                if (this.HTSettings.ContainsKey("ServerConnectionTimeout"))
                {
                    return (string)this.HTSettings.getItem("ServerConnectionTimeout");
                }
                else
                {
                    return "60";
                }
               
            }
            set
            {
                if (this.HTSettings.Contains("ServerConnectionTimeout"))
                {
                    this.HTSettings.Remove("ServerConnectionTimeout");
                    this.HTSettings.Add("ServerConnectionTimeout", value);
                }
                else
                {
                    this.HTSettings.Add("ServerConnectionTimeout", value);
                }
            }
           
        }
        public string ServerCommandTimeout
        {
            get
            {
                if (this.HTSettings.ContainsKey("ServerCommandTimeout"))
                {
                    return (string)this.HTSettings.getItem("ServerCommandTimeout");
                }
                else
                {
                    return "60";
                }
                
            }
            set
            {
                if (this.HTSettings.Contains("ServerCommandTimeout"))
                {
                    this.HTSettings.Remove("ServerCommandTimeout");
                    this.HTSettings.Add("ServerCommandTimeout", value);
                }
                else
                {
                    this.HTSettings.Add("ServerCommandTimeout", value);
                }
            }           
        }

        /// <summary>
        /// The fallback is the display placeholder "(Server-IP-Adresse)". InternetUrl inserts
        /// whatever this key holds, placeholder included, into the agent URL.
        /// </summary>
        public string PublisherIPAdresse
        {
            get
            {
                if (this.HTSettings.ContainsKey("PublisherIPAdresse"))
                {
                    return (string)this.HTSettings.getItem("PublisherIPAdresse");
                }
                else
                {
                    return "(Server-IP-Adresse)";
                }
               
            }
            set
            {
                if (this.HTSettings.Contains("PublisherIPAdresse"))
                {
                    this.HTSettings.Remove("PublisherIPAdresse");
                    this.HTSettings.Add("PublisherIPAdresse", value);
                }
                else
                {
                    this.HTSettings.Add("PublisherIPAdresse", value);
                }
            }
            
        }

        /// <summary>
        /// The setter stores value.ToString(), so assigning null throws NullReferenceException
        /// instead of storing null. The same holds for the other WCF string setters below.
        /// </summary>
        public string WCFPublisherIP
        {
            get
            {
                if (this.HTSettings.ContainsKey("WCFPublisherIP"))
                {
                    return (string)this.HTSettings.getItem("WCFPublisherIP");
                }
                else
                {
                    return "(Server-IP-Adresse)";
                }
               

            }
            set
            {
                if (this.HTSettings.Contains("WCFPublisherIP"))
                {
                    this.HTSettings.Remove("WCFPublisherIP");
                    this.HTSettings.Add("WCFPublisherIP", value.ToString());
                }
                else
                {
                    this.HTSettings.Add("WCFPublisherIP", value.ToString());
                }
            }
            

        }

        /// <summary>
        /// Stored as "-1" for true and "0" for false, like the flags in Init. Any stored text other
        /// than "-1", including "1", reads back as false.
        /// </summary>
        public bool WCFProxy
        {
            get
            {
                if (HTSettings.ContainsKey("WCFProxy"))
                {
                    string temp = (string)this.HTSettings.getItem("WCFProxy");
                    if (temp == "-1")
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
              

            }
            set
            {
                if (this.HTSettings.Contains("WCFProxy"))
                {
                    this.HTSettings.Remove("WCFProxy");
                    if (value == true)
                    {
                        this.HTSettings.Add("WCFProxy", "-1");
                    }
                    else
                    {
                        this.HTSettings.Add("WCFProxy", "0");
                    }
                }
                else
                {
                    if (value == true)
                    {
                        this.HTSettings.Add("WCFProxy", "-1");
                    }
                    else
                    {
                        this.HTSettings.Add("WCFProxy", "0");
                    }
                }
            }
           
        }

        public string WCFProxyUser
        {
            get
            {
                if (this.HTSettings.ContainsKey("WCFProxyUser"))
                {
                    return (string)this.HTSettings.getItem("WCFProxyUser");
                }
                else
                {
                    return "";
                }
               
            }
            set
            {
                if (this.HTSettings.Contains("WCFProxyUser"))
                {
                    this.HTSettings.Remove("WCFProxyUser");
                    this.HTSettings.Add("WCFProxyUser", value.ToString());
                }
                else
                {
                    this.HTSettings.Add("WCFProxyUser", value.ToString());
                }
            }
        
        }

        /// <summary>
        /// Same encrypted round trip as ServerPassword: TrippleDESCSP text in the table, plain text
        /// through the property, and an empty string on any failure.
        /// </summary>
        public string WCFProxyPasswort
        {
            get
            {
                try
                {
                    if (this.HTSettings.ContainsKey("WCFProxyPasswort"))
                    {
                        string EncriptPasswort = (string)this.HTSettings.getItem("WCFProxyPasswort");
                        string Password = string.Empty;
                        if (EncriptPasswort != string.Empty)
                        {
                            Password = TrippleDESCSP.DecryptText(EncriptPasswort);
                        }

                        return Password;
                    }
                    else
                    {
                        return string.Empty;
                    }
                }
                catch
                {
                    return string.Empty;
                }

            }
            set
            {

                string EncriptPasswort = value;
                try
                {
                    if (EncriptPasswort != string.Empty)
                    {
                        EncriptPasswort = TrippleDESCSP.EncryptText(EncriptPasswort);
                    }

                }
                catch
                {
                    EncriptPasswort = string.Empty;
                }


                if (this.HTSettings.Contains("WCFProxyPasswort"))
                {
                    this.HTSettings.Remove("WCFProxyPasswort");
                    this.HTSettings.Add("WCFProxyPasswort", EncriptPasswort);
                }
                else
                {
                    this.HTSettings.Add("WCFProxyPasswort", EncriptPasswort);
                }
            }
           
        }

        public string WCFProxyIP
        {
            get
            {
                if (this.HTSettings.ContainsKey("WCFProxyIP"))
                {
                    return (string)this.HTSettings.getItem("WCFProxyIP");
                }
                else
                {
                    return "";
                }

            }
            set
            {
                if (this.HTSettings.Contains("WCFProxyIP"))
                {
                    this.HTSettings.Remove("WCFProxyIP");
                    this.HTSettings.Add("WCFProxyIP", value.ToString());
                }
                else
                {
                    this.HTSettings.Add("WCFProxyIP", value.ToString());
                }
            }

        }

        public string WCFProxyPort
        {
            get
            {
                if (this.HTSettings.ContainsKey("WCFProxyPort"))
                {
                    return (string)this.HTSettings.getItem("WCFProxyPort");
                }
                else
                {
                    return "";
                }

            }
            set
            {
                if (this.HTSettings.Contains("WCFProxyPort"))
                {
                    this.HTSettings.Remove("WCFProxyPort");
                    this.HTSettings.Add("WCFProxyPort", value.ToString());
                }
                else
                {
                    this.HTSettings.Add("WCFProxyPort", value.ToString());
                }
            }

        }



        /// <summary>
        /// Falls back to "8002". WCFZentraleServiceUrl and WCFFileServiceUrl read this property, so
        /// the fallback also appears in both URLs.
        /// </summary>
        public string WCFPublisherPort
        {
            get
            {
                if (this.HTSettings.ContainsKey("WCFPublisherPort"))
                {
                    return (string)this.HTSettings.getItem("WCFPublisherPort");
                }
                else
                {
                    return "8002";
                }

            }
            set
            {
                if (this.HTSettings.Contains("WCFPublisherPort"))
                {
                    this.HTSettings.Remove("WCFPublisherPort");
                    this.HTSettings.Add("WCFPublisherPort", value.ToString());
                }
                else
                {
                    this.HTSettings.Add("WCFPublisherPort", value.ToString());
                }
            }

        }

        public string WCFDatabaseName
        {
            get
            {
                if (this.HTSettings.ContainsKey("WCFDatabaseName"))
                {
                    return (string)this.HTSettings.getItem("WCFDatabaseName");
                }
                else
                {
                    return string.Empty;
                }
                

            }
            set
            {
                if (this.HTSettings.Contains("WCFDatabaseName"))
                {
                    this.HTSettings.Remove("WCFDatabaseName");
                    this.HTSettings.Add("WCFDatabaseName", value.ToString());
                }
                else
                {
                    this.HTSettings.Add("WCFDatabaseName", value.ToString());
                }
            }

        }

        /// <summary>
        /// WebService
        /// </summary>
        public string WebServiceIPAdresse
        {
            get
            {
                if (this.HTSettings.ContainsKey("WebServiceIPAdresse"))
                {
                    return (string)this.HTSettings.getItem("WebServiceIPAdresse");
                }
                else
                {
                    return "(Server-IP-Adresse)";
                }
            }
            set
            {
                if (this.HTSettings.Contains("WebServiceIPAdresse"))
                {
                    this.HTSettings.Remove("WebServiceIPAdresse");
                    this.HTSettings.Add("WebServiceIPAdresse", value);
                }
                else
                {
                    this.HTSettings.Add("WebServiceIPAdresse", value);
                }
            }
        }


        /// <summary>
        /// Stored as "1" for NTAuthentication and "0" for DBSecurity. The setter writes "1" for
        /// every value other than DBSecurity, and the getter reads any stored text other than "1"
        /// as DBSecurity, so only those two values survive a round trip.
        /// </summary>
        public SecurityType PublisherSecurityMode
        {
            get
            {
                if (this.HTSettings.ContainsKey("PublisherSecurityMode"))
                {
                    string temp = (string)this.HTSettings.getItem("PublisherSecurityMode");
                    if (temp == "1")
                    {
                        return SecurityType.NTAuthentication;
                    }
                    else
                    {
                        return SecurityType.DBSecurity;
                    }
                }
                else
                {
                    return SecurityType.DBSecurity;
                }
                
            }
            set
            {
                if (this.HTSettings.Contains("PublisherSecurityMode"))
                {
                    this.HTSettings.Remove("PublisherSecurityMode");
                    if (value == SecurityType.DBSecurity)
                    {
                        this.HTSettings.Add("PublisherSecurityMode", "0");
                    }
                    else
                    {
                        this.HTSettings.Add("PublisherSecurityMode", "1");
                    }
                }
                else
                {
                    if (value == SecurityType.DBSecurity)
                    {
                        this.HTSettings.Add("PublisherSecurityMode", "0");
                    }
                    else
                    {
                        this.HTSettings.Add("PublisherSecurityMode", "1");
                    }
                }
            }
           
        }

        public string PublisherLogin
        {
            get
            {
                if (this.HTSettings.ContainsKey("PublisherLogin"))
                {
                    return (string)this.HTSettings.getItem("PublisherLogin");
                }
                else
                {
                    return string.Empty;
                }
              
            }
            set
            {
                if (this.HTSettings.Contains("PublisherLogin"))
                {
                    this.HTSettings.Remove("PublisherLogin");
                    this.HTSettings.Add("PublisherLogin", value);
                }
                else
                {
                    this.HTSettings.Add("PublisherLogin", value);
                }
            }
            
        }

        /// <summary>
        /// Encrypted the same way as ServerPassword. The constructor seeds an empty string, which
        /// the setter stores without encrypting.
        /// </summary>
        public string PublisherPassword
        {
            get
            {
                try
                {
                    if (this.HTSettings.ContainsKey("PublisherPassword"))
                    {
                        string EncriptPasswort = (string)this.HTSettings.getItem("PublisherPassword");
                        string Password = string.Empty;
                        if (EncriptPasswort != string.Empty)
                        {
                            Password = TrippleDESCSP.DecryptText(EncriptPasswort);
                        }

                        return Password;
                    }
                    else
                    {
                        return string.Empty;
                    }
                }
                catch
                {
                    return string.Empty;
                }

            }
            set
            {

                string EncriptPasswort = value;
                try
                {
                    if (EncriptPasswort != string.Empty)
                    {
                        EncriptPasswort = TrippleDESCSP.EncryptText(EncriptPasswort); 
                    }

                }
                catch
                {
                    EncriptPasswort = string.Empty;
                }


                if (this.HTSettings.Contains("PublisherPassword"))
                {
                    this.HTSettings.Remove("PublisherPassword");
                    this.HTSettings.Add("PublisherPassword", EncriptPasswort);
                }
                else
                {
                    this.HTSettings.Add("PublisherPassword", EncriptPasswort);
                }
            }
            
        }
         
        public string InternetLogin
        {
            get
            {
                if (this.HTSettings.ContainsKey("InternetLogin"))
                {
                    return (string)this.HTSettings.getItem("InternetLogin");
                }
                else
                {
                    return string.Empty;
                }
               
            }
            set
            {
                if (this.HTSettings.Contains("InternetLogin"))
                {
                    this.HTSettings.Remove("InternetLogin");
                    this.HTSettings.Add("InternetLogin", value);
                }
                else
                {
                    this.HTSettings.Add("InternetLogin", value);
                }
            }
          
        }

        /// <summary>
        /// Unlike the Server, Publisher and WCF proxy passwords, this value is stored and returned
        /// as given, without a TrippleDESCSP step.
        /// </summary>
        public string InternetPassword
        {
            get
            {
                if (this.HTSettings.ContainsKey("InternetPassword"))
                {
                    return (string)this.HTSettings.getItem("InternetPassword");
                }
                else
                {
                    return string.Empty;
                }
               
            }
            set
            {
                if (this.HTSettings.Contains("InternetPassword"))
                {
                    this.HTSettings.Remove("InternetPassword");
                    this.HTSettings.Add("InternetPassword", value);
                }
                else
                {
                    this.HTSettings.Add("InternetPassword", value);
                }
            }
            
        }

        public string Subscriber
        {
            get
            {
                if (this.HTSettings.ContainsKey("Subscriber"))
                {
                    return (string)this.HTSettings.getItem("Subscriber");
                }
                else
                {
                    return string.Empty;
                }

            }
            set
            {
                if (this.HTSettings.Contains("Subscriber"))
                {
                    this.HTSettings.Remove("Subscriber");
                    this.HTSettings.Add("Subscriber", value);
                }
                else
                {
                    this.HTSettings.Add("Subscriber", value);
                }
            }
          
        }

        /// <summary>
        /// Stored under the key "PublicationName", not "Publication". Both this property and Alias
        /// fall back to "quateLixBelegerfassungCe35".
        /// </summary>
        public string Publication
        {
            get
            {
                if (this.HTSettings.ContainsKey("PublicationName"))
                {
                    return (string)this.HTSettings.getItem("PublicationName");
                }
                else
                {
                    return "quateLixBelegerfassungCe35";
                }
               
            }
            set
            {
                if (this.HTSettings.Contains("PublicationName"))
                {
                    this.HTSettings.Remove("PublicationName");
                    this.HTSettings.Add("PublicationName", value);
                }
                else
                {
                    this.HTSettings.Add("PublicationName", value);
                }
            }
            
        }

        public string Alias
        {
            get
            {
                if (this.HTSettings.ContainsKey("Alias"))
                {
                    return (string)this.HTSettings.getItem("Alias");
                }
                else
                {
                    return "quateLixBelegerfassungCe35";
                }
             
            }
            set
            {
                if (this.HTSettings.Contains("Alias"))
                {
                    this.HTSettings.Remove("Alias");
                    this.HTSettings.Add("Alias", value);
                }
                else
                {
                    this.HTSettings.Add("Alias", value);
                }
            }
            
        }

        /// <summary>
        /// Stored as an Int32 and parsed back from its ToString form. This works both with the
        /// boxed number the setter adds and with the string read from the file: a stored 1 or "1"
        /// becomes (HttpClientCredentialType)1. The number is cast without checking that it names a
        /// defined member.
        /// </summary>
        public System.ServiceModel.HttpClientCredentialType MdeHttpClientCredentialType
        {
            get
            {
                if (this.HTSettings.ContainsKey("MdeHttpClientCredentialType"))
                {
                    string temp = this.HTSettings.getItem("MdeHttpClientCredentialType").ToString();
                    // A stored value that is not an integer makes Int32.Parse throw
                    // FormatException. Nothing here catches it, so it reaches whoever reads the
                    // property, including the two WCF URL properties below.
                    return (System.ServiceModel.HttpClientCredentialType)Int32.Parse(temp);
                }
                else
                {
                    return System.ServiceModel.HttpClientCredentialType.None;
                }
                
            }
            set
            {
                if (this.HTSettings.Contains("MdeHttpClientCredentialType"))
                {
                    this.HTSettings.Remove("MdeHttpClientCredentialType");
                }
                // The boxed Int32 goes into the table unconverted; write later turns it into text
                // with Convert.ToString.
                this.HTSettings.Add("MdeHttpClientCredentialType", ((Int32)value));

            }
        }
       


        public string InternetUrl
        {
            get
            {
                string IpUrl = @"http://";
                if (this.HTSettings.ContainsKey("PublisherIPAdresse"))
                {
                    IpUrl += (string)this.HTSettings.getItem("PublisherIPAdresse");
                }
                else
                {
                    IpUrl += "(Server-IP-Adresse)";
                }

                // Alias comes back empty only when an empty string has been stored, since its own
                // fallback is non-empty. In that case the literal "(Publication Name)" placeholder
                // takes its place in the path.
                if (this.Alias != "")
                {
                    IpUrl = IpUrl + @"/" + this.Alias + @"/" + SQLServerCEServerAgentDll;
                }
                else
                {
                    IpUrl += @"/(Publication Name)/" + SQLServerCEServerAgentDll;
                }
                return IpUrl;
            }
        }

        /// <summary>
        /// Joins scheme, host, port and a fixed path for the central WCF service. Example: with
        /// Basic credentials, host "srv" and no stored port, the parts are https, srv, 8002 and
        /// "/Belnetor/MDE/ZentraleService".
        /// </summary>
        public string WCFZentraleServiceUrl
        {
            get
            {
                string IpUrl;
                // Only Basic switches the scheme to https; every other credential type, including
                // the None fallback, gives http.
                if (MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Basic)
                {
                    IpUrl = @"https://";
                }
                else
                {
                    IpUrl = @"http://";
                }

                if (this.HTSettings.ContainsKey("WCFPublisherIP"))
                {
                    IpUrl += (string)this.HTSettings.getItem("WCFPublisherIP");
                }
                else
                {
                    IpUrl += "(Server-IP-Adresse)";
                }

                IpUrl += @":" + this.WCFPublisherPort;

                IpUrl += @"/Belnetor/MDE/ZentraleService";

                return IpUrl;

            }
        }

        /// <summary>
        /// Built the same way as WCFZentraleServiceUrl and differs only in the
        /// "/Belnetor/MDE/FileService" path, so a change to the scheme or host rules must be made
        /// in both.
        /// </summary>
        public string WCFFileServiceUrl
        {
            get
            {
          
                string IpUrl;
                if (MdeHttpClientCredentialType == System.ServiceModel.HttpClientCredentialType.Basic)
                {
                    IpUrl = @"https://";
                }
                else
                {
                    IpUrl = @"http://";
                }

                if (this.HTSettings.ContainsKey("WCFPublisherIP"))
                {
                    IpUrl += (string)this.HTSettings.getItem("WCFPublisherIP");
                }
                else
                {
                    IpUrl += "(Server-IP-Adresse)";
                }

                IpUrl += @":" + this.WCFPublisherPort;

                IpUrl += @"/Belnetor/MDE/FileService";

                return IpUrl;

            }
        }

        /// <summary>
        /// Kept as plain text with an empty fallback. It reaches the file only through the full
        /// table dump in write.
        /// </summary>
        public string ClientCertThumbprint
        {
            get
            {
                if (this.HTSettings.ContainsKey("ClientCertThumbprint"))
                {
                    string temp = (string)this.HTSettings.getItem("ClientCertThumbprint");
                    return temp;
                }
                else
                {
                    return string.Empty;
                }

            }
            set
            {
                if (this.HTSettings.Contains("ClientCertThumbprint"))
                {
                    this.HTSettings.Remove("ClientCertThumbprint");
                    this.HTSettings.Add("ClientCertThumbprint", value);
                }
                else
                {
                    this.HTSettings.Add("ClientCertThumbprint", value);
                }
            }

        }
 
        
        #endregion

        #region Konstruktor

        /// <summary>
        /// Creates a fresh table, seeds placeholder connection values through the property setters,
        /// computes the shared machine ID, then loads the settings file through Init(null).
        /// Exceptions from buildMachineID or from reading a malformed file are not caught here and
        /// escape from the constructor.
        /// </summary>
        public Konfigurator()
        {
            HTSettings = new myHashtable();

            // These seeds survive only when no settings file exists. read clears the table before
            // loading, after which the getters' own fallbacks apply to any key the file lacks.
            adminPasswort = "";

            Publisher = "(SQL Server)";
            PublisherDatabase = "(Datenbankname)";
            PublisherLogin = "(Login)";
            PublisherPassword = "";
            PublisherIPAdresse = "(Server-IP-Adresse)";
            InternetLogin = string.Empty;

            Server = "(SQL Server)";
            ServerDatabase = "(Datenbankname)";
            ServerLogin = "(Login)";
            ServerPassword = "";
            Subscriber = "MDE1";
            DataBasePath = string.Empty;

            Settings.Mandant = "";
            Settings.Erfasser = "";

            // Runs before Init so that MachineID is ready. On the desktop this queries the session
            // client name and the DNS host name; on every other platform it calls KernelIoControl.
            buildMachineID();

            Init(null);
        }

        #endregion

        #region Init
        /// <summary>
        /// Loads settings in three steps: defaults into the typed fields, then the table from the
        /// file or from ht, then each present key parsed into its field. Keys missing from the
        /// table leave the default in place. Passing ht uses that table and skips the file.
        /// </summary>
        public void Init(myHashtable ht)
        {

            // Defaults come first so that any field without a key in the table still has a defined
            // value. The same call is repeated in the catch below.
            InitDeviceSettingsDefault();

            myHashtable MyConfigHashTable = new myHashtable();

            myHashtable htTemp = new myHashtable();

            // The file is read outside the try block below. A parse error inside read therefore
            // propagates out of Init instead of taking the delete-and-reset path.
            if (ht == null)
            {
                if (File.Exists(this.Config))
                {
                    read(this.Config, this.HTSettings);
                }
            }
            else
            {
                // The caller's table is adopted by reference, not copied; later setter calls and
                // Save change that same object.
                this.HTSettings = ht;
            }



            // Parsing is skipped when the table is empty, for example when a passed ht has no
            // entries; _isInitialize then stays unchanged.
            if (this.HTSettings.Count > 0)
            {
                try
                {
                    // These three keys are read without a Contains check, unlike the keys below.
                    // Save always writes all three, so any file it produced contains them.
                    DataBasePath = (string)this.HTSettings.getItem("DataBasePath");
                    Settings.Mandant = (string)this.HTSettings.getItem("Mandant");
                    Settings.Erfasser = (string)this.HTSettings.getItem("Erfasser");


                    // BelegJahr is parsed only when getItem gives a non-null value. A value
                    // outside the short range, such as "70000", throws OverflowException and sends
                    // Init to its catch.
                    if (this.HTSettings.getItem("BelegJahr") != null)
                    {
                        Settings.BelegJahr = Int16.Parse(this.HTSettings.getItem("BelegJahr").ToString());
                    }

                    // Boolean keys use -1 for true. A stored "-1" gives true, and any other short
                    // such as "0" or "1" gives false. Text that is not a short, like "yes", throws
                    // and aborts the whole load through the catch.
                    if (this.HTSettings.Contains("PalettenMode"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("PalettenMode").ToString()) == -1)
                            Settings.PalettenMode = true;
                        else
                            Settings.PalettenMode = false;
                    }

                    // The key name differs from the field: "AutoRepl" fills Settings.Online.
                    if (this.HTSettings.Contains("AutoRepl"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("AutoRepl").ToString()) == -1)
                            Settings.Online = true;
                        else
                            Settings.Online = false;
                    }

                    if (this.HTSettings.Contains("DatenaktualisierungNachAnmeldung"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("DatenaktualisierungNachAnmeldung").ToString()) == -1)
                            Settings.DatenaktualisierungNachAnmeldung = true;
                        else
                            Settings.DatenaktualisierungNachAnmeldung = false;
                    }


                    // The seven request flags follow the same -1/0 rule. Palette, DateZeit and
                    // ArtikelLagerbestand default to true; the other four keep whatever the struct
                    // held before.
                    if (this.HTSettings.Contains("RequestPalette"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RequestPalette").ToString()) == -1)
                            ReplRequest.Data.Palette = true;
                        else
                            ReplRequest.Data.Palette = false;
                    }

                    if (this.HTSettings.Contains("RequestArtikel"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RequestArtikel").ToString()) == -1)
                            ReplRequest.Data.Artikel = true;
                        else
                            ReplRequest.Data.Artikel = false;
                    }

                    if (this.HTSettings.Contains("RequestKunden"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RequestKunden").ToString()) == -1)
                            ReplRequest.Data.Kunden = true;
                        else
                            ReplRequest.Data.Kunden = false;
                    }

                    if (this.HTSettings.Contains("RequestLieferant"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RequestLieferant").ToString()) == -1)
                            ReplRequest.Data.Lieferant = true;
                        else
                            ReplRequest.Data.Lieferant = false;
                    }

                    if (this.HTSettings.Contains("RequestLagerplatz"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RequestLagerplatz").ToString()) == -1)
                            ReplRequest.Data.Lagerplatz = true;
                        else
                            ReplRequest.Data.Lagerplatz = false;
                    }

                    if (this.HTSettings.Contains("RequestDateZeit"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RequestDateZeit").ToString()) == -1)
                            ReplRequest.Data.DateZeit = true;
                        else
                            ReplRequest.Data.DateZeit = false;
                    }

                    if (this.HTSettings.Contains("RequestArtikelLagerbestand"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RequestArtikelLagerbestand").ToString()) == -1)
                            ReplRequest.Data.ArtikelLagerbestand = true;
                        else
                            ReplRequest.Data.ArtikelLagerbestand = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB = false;
                    }

                    if (this.HTSettings.Contains("PaletteSucheEinstellungen.PaletteSucheByArtikelnummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("PaletteSucheEinstellungen.PaletteSucheByArtikelnummer").ToString()) == -1)
                            PaletteSucheEinstellungen.PaletteSucheByArtikelnummer = true;
                        else
                            PaletteSucheEinstellungen.PaletteSucheByArtikelnummer = false;
                    }

                    if (this.HTSettings.Contains("PaletteSucheEinstellungen.PaletteSucheByCharge"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("PaletteSucheEinstellungen.PaletteSucheByCharge").ToString()) == -1)
                            PaletteSucheEinstellungen.PaletteSucheByCharge = true;
                        else
                            PaletteSucheEinstellungen.PaletteSucheByCharge = false;
                    }

                    if (this.HTSettings.Contains("PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche").ToString()) == -1)
                            PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche = true;
                        else
                            PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche = false;
                    }

                    if (this.HTSettings.Contains("PaletteSucheEinstellungen.PaletteSucheByPalID"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("PaletteSucheEinstellungen.PaletteSucheByPalID").ToString()) == -1)
                            PaletteSucheEinstellungen.PaletteSucheByPalID = true;
                        else
                            PaletteSucheEinstellungen.PaletteSucheByPalID = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer = false;
                    }


                    // A present key with a null value becomes an empty string, so this branch
                    // never leaves Settings.PasswortZuEinstellungen null. The value is kept as
                    // plain text.
                    if (this.HTSettings.Contains("Settings.PasswortZuEinstellungen"))
                    {
                        Settings.PasswortZuEinstellungen = (string)this.HTSettings.getItem("Settings.PasswortZuEinstellungen");
                        if (Settings.PasswortZuEinstellungen == null)
                        {
                            Settings.PasswortZuEinstellungen = "";
                        }
                    }

                    if (this.HTSettings.Contains("Settings.InMengeFeldEAN128Erlauben"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.InMengeFeldEAN128Erlauben").ToString()) == -1)
                            Settings.InMengeFeldEAN128Erlauben = true;
                        else
                            Settings.InMengeFeldEAN128Erlauben = false;
                    }

                    if (this.HTSettings.Contains("Settings.InArtikelFeldEAN128Erlauben"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.InArtikelFeldEAN128Erlauben").ToString()) == -1)
                            Settings.InArtikelFeldEAN128Erlauben = true;
                        else
                            Settings.InArtikelFeldEAN128Erlauben = false;
                    }

                    if (this.HTSettings.Contains("Settings.InChargeFeldEAN128Erlauben"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.InChargeFeldEAN128Erlauben").ToString()) == -1)
                            Settings.InChargeFeldEAN128Erlauben = true;
                        else
                            Settings.InChargeFeldEAN128Erlauben = false;
                    }

                    if (this.HTSettings.Contains("Settings.InArtikelFeldSonderBarcodeErlauben"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.InArtikelFeldSonderBarcodeErlauben").ToString()) == -1)
                            Settings.InArtikelFeldSonderBarcodeErlauben = true;
                        else
                            Settings.InArtikelFeldSonderBarcodeErlauben = false;
                    }

                    if (this.HTSettings.Contains("Settings.InMengeFeldAI30Erlauben"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.InMengeFeldAI30Erlauben").ToString()) == -1)
                            Settings.InMengeFeldAI30Erlauben = true;
                        else
                            Settings.InMengeFeldAI30Erlauben = false;
                    }

                    if (this.HTSettings.Contains("Settings.InMengeFeldAI37Erlauben"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.InMengeFeldAI37Erlauben").ToString()) == -1)
                            Settings.InMengeFeldAI37Erlauben = true;
                        else
                            Settings.InMengeFeldAI37Erlauben = false;
                    }

                    // AiSchema is a plain integer rather than a -1/0 flag; non-numeric text throws
                    // and aborts the load.
                    if (this.HTSettings.Contains("Settings.AiSchema"))
                    {
                        string Temp = this.HTSettings.getItem("Settings.AiSchema").ToString();
                        Settings.AiSchema = Int32.Parse(Temp);

                    }

                    if (this.HTSettings.Contains("Settings.AnzeigenBezeichnung2"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.AnzeigenBezeichnung2").ToString()) == -1)
                            Settings.AnzeigenBezeichnung2 = true;
                        else
                            Settings.AnzeigenBezeichnung2 = false;
                    }



                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer").ToString()) == -1)
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer = true;
                        else
                            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer = false;
                    }

                    if (this.HTSettings.Contains("ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig").ToString()) == -1)
                            ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig = true;
                        else
                            ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig = false;
                    }


                    // The language is copied as text; nothing checks it against the default
                    // "Deutsch" or any other value.
                    if (this.HTSettings.Contains("ProgrammSprache.Language"))
                    {
                        ProgrammSprache.Language = (string)this.HTSettings.getItem("ProgrammSprache.Language");
                    }

                    if (this.HTSettings.Contains("ChargeSettings.DialogAltesteVerfalsdatum"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ChargeSettings.DialogAltesteVerfalsdatum").ToString()) == -1)
                            Charge.DialogAltesteVerfalsdatum = true;
                        else
                            Charge.DialogAltesteVerfalsdatum = false;
                    }

                    // PruefungAlterstesVerfalsdatum
                    if (this.HTSettings.Contains("ChargeSettings.PruefungAlterstesVerfalsdatum"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("ChargeSettings.PruefungAlterstesVerfalsdatum").ToString()) == -1)
                            Charge.PruefungAlterstesVerfalsdatum = true;
                        else
                            Charge.PruefungAlterstesVerfalsdatum = false;
                    }

                    // NetworkConnection
                    if (this.HTSettings.Contains("NetworkConnection.AutoNetworkConnection"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("NetworkConnection.AutoNetworkConnection").ToString()) == -1)
                            NetworkConnection.AutoNetworkConnection = true;
                        else
                            NetworkConnection.AutoNetworkConnection = false;
                    }

                    // Read through the indexer, the same accessor Save uses to write it, rather
                    // than through getItem.
                    if (this.HTSettings.Contains("NetworkConnection.NetworkName"))
                    {
                        NetworkConnection.NetworkName =
                                (string)this.HTSettings["NetworkConnection.NetworkName"];
                    }

                    if (this.HTSettings.Contains("Settings.LagerAusBestandauskunftUbernemen"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.LagerAusBestandauskunftUbernemen").ToString()) == -1)
                            Settings.LagerAusBestandauskunftUbernemen = true;
                        else
                            Settings.LagerAusBestandauskunftUbernemen = false;
                    }

                    if (this.HTSettings.Contains("Settings.InventurVEMengeAnzeigen"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.InventurVEMengeAnzeigen").ToString()) == -1)
                            Settings.InventurVEMengeAnzeigen = true;
                        else
                            Settings.InventurVEMengeAnzeigen = false;
                    }

                    if (this.HTSettings.Contains("Settings.InventurMengeMaxProzentuelleAbweichung"))
                    {
                        if (this.HTSettings.getItem("Settings.InventurMengeMaxProzentuelleAbweichung") != null)
                        {
                            if (this.HTSettings.getItem("Settings.InventurMengeMaxProzentuelleAbweichung") != string.Empty)
                            {
                                // A value that passes the two guards but is not an integer makes
                                // Int32.Parse throw, which aborts the load like any other parse
                                // failure.
                                Settings.InventurMengeMaxProzentuelleAbweichung = Int32.Parse(this.HTSettings.getItem("Settings.InventurMengeMaxProzentuelleAbweichung").ToString());
                            }
                        }
                    }

                    if (this.HTSettings.Contains("Chargenwareneinsatz.VerwendungNeuesteCharge"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Chargenwareneinsatz.VerwendungNeuesteCharge").ToString()) == -1)
                            Chargenwareneinsatz.VerwendungNeuesteCharge = true;
                        else
                            Chargenwareneinsatz.VerwendungNeuesteCharge = false;
                    }

                    // RFID
                    if (this.HTSettings.Contains("RFID.Aktivieren"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("RFID.Aktivieren").ToString()) == -1)
                            this.RFID.Aktivieren = true;
                        else
                            this.RFID.Aktivieren = false;
                    }

                    // Settings.WarnungBeiNichtGenuegendSpeicher
                    if (this.HTSettings.Contains("Settings.WarnungBeiNichtGenuegendSpeicher"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.WarnungBeiNichtGenuegendSpeicher").ToString()) == -1)
                            Settings.WarnungBeiNichtGenuegendSpeicher = true;
                        else
                            Settings.WarnungBeiNichtGenuegendSpeicher = false;
                    }

                    // Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher
                    if (this.HTSettings.Contains("Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher").ToString()) == -1)
                            Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher = true;
                        else
                            Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher = false;
                    }

                    if (this.HTSettings.Contains("Settings.DatabaseModeOnline"))
                    {
                        if (Int16.Parse(this.HTSettings.getItem("Settings.DatabaseModeOnline").ToString()) == -1)
                            Settings.DatabaseModeOnline = true;
                        else
                            Settings.DatabaseModeOnline = false;
                    }


                    // Form_Size_Height
                    if (this.HTSettings.Contains("Settings.Form_Size_Height"))
                    {
                        if (this.HTSettings.getItem("Settings.Form_Size_Height") != null)
                        {
                            if (this.HTSettings.getItem("Settings.Form_Size_Height") != string.Empty)
                            {
                                Settings.Form_Size_Height = Int32.Parse(this.HTSettings.getItem("Settings.Form_Size_Height").ToString());
                            }
                        }
                    }

                    // Form_Size_Width
                    if (this.HTSettings.Contains("Settings.Form_Size_Width"))
                    {
                        if (this.HTSettings.getItem("Settings.Form_Size_Width") != null)
                        {
                            if (this.HTSettings.getItem("Settings.Form_Size_Width") != string.Empty)
                            {
                                Settings.Form_Size_Width = Int32.Parse(this.HTSettings.getItem("Settings.Form_Size_Width").ToString());
                            }
                        }
                    }

                    // Form_Scale_Factor
                    if (this.HTSettings.Contains("Settings.Form_Scale_Factor"))
                    {
                        if (this.HTSettings.getItem("Settings.Form_Scale_Factor") != null)
                        {
                            if (this.HTSettings.getItem("Settings.Form_Scale_Factor") != string.Empty)
                            {
                                // float.Parse uses the current culture, as Convert.ToString in
                                // write does. Under a culture with a comma decimal separator, a
                                // factor of 1.5 is written and read as "1,5". A file written under
                                // one culture and read under another can therefore fail to parse
                                // or give a different number.
                                Settings.Form_Scale_Factor = float.Parse(this.HTSettings.getItem("Settings.Form_Scale_Factor").ToString());
                            }
                        }
                    }

                    // Form_Location_X
                    if (this.HTSettings.Contains("Settings.Form_Location_X"))
                    {
                        if (this.HTSettings.getItem("Settings.Form_Location_X") != null)
                        {
                            if (this.HTSettings.getItem("Settings.Form_Location_X") != string.Empty)
                            {
                                Settings.Form_Location_X = Int32.Parse(this.HTSettings.getItem("Settings.Form_Location_X").ToString());
                            }
                        }
                    }

                    // Form_Location_Y
                    if (this.HTSettings.Contains("Settings.Form_Location_Y"))
                    {
                        if (this.HTSettings.getItem("Settings.Form_Location_Y") != null)
                        {
                            if (this.HTSettings.getItem("Settings.Form_Location_Y") != string.Empty)
                            {
                                Settings.Form_Location_Y = Int32.Parse(this.HTSettings.getItem("Settings.Form_Location_Y").ToString());
                            }
                        }
                    }


                    // Form_Farbe
                    if (this.HTSettings.Contains("Settings.Form_Farbe"))
                    {
                        if (this.HTSettings.getItem("Settings.Form_Farbe") != null)
                        {
                            if (this.HTSettings.getItem("Settings.Form_Farbe") != string.Empty)
                            {
                                Settings.Form_Farbe = Int32.Parse(this.HTSettings.getItem("Settings.Form_Farbe").ToString());
                            }
                        }
                    }

                    // Form_Kuerzel
                    if (this.HTSettings.Contains("Settings.Form_Kuerzel"))
                    {
                        if (this.HTSettings.getItem("Settings.Form_Kuerzel") != null)
                        {
                            if (this.HTSettings.getItem("Settings.Form_Kuerzel") != string.Empty)
                            {
                                Settings.Form_Kuerzel = (string)this.HTSettings.getItem("Settings.Form_Kuerzel");
                            }
                        }
                    }

                    // Reached only when every present key parsed; this is the only place in Init
                    // that sets the flag.
                    _isInitialize = true;

                }
                catch
                {
                    // Any exception during parsing deletes the settings file, even when the table
                    // came from ht, and then reapplies the defaults. The table itself keeps the
                    // values it held, so a later Save writes those back out.
                    File.Delete(this.Config);
                    // InitDeviceSettingsDefault does not cover DataBasePath, Mandant, Erfasser,
                    // BelegJahr, PalettenMode, four of the request flags or the form location.
                    // Those fields keep whatever was parsed before the failure.
                    InitDeviceSettingsDefault();
                }
            }

        }
        #endregion

        #region Save
        /// <summary>
        /// Copies every typed field back into the table under the same keys Init reads, then writes
        /// the whole table. String properties set earlier are saved together with the fields, and
        /// booleans become -1 or 0.
        /// </summary>
        public void Save()
        {
            // Only a path containing ".sdf" is kept. The search is case-sensitive, so "db.SDF" is
            // saved as an empty path, and a null path also becomes empty.
            if ((DataBasePath != null) && (DataBasePath.IndexOf(".sdf", 0) != -1))
            {
                HTSettings["DataBasePath"] = DataBasePath;
            }
            else
            {
                HTSettings["DataBasePath"] = "";
            }
            HTSettings["Mandant"] = Settings.Mandant;
            HTSettings["Erfasser"] = Settings.Erfasser;
            HTSettings["BelegJahr"] = Settings.BelegJahr;


            // Some flags are stored as the strings "-1"/"0" and others as boxed ints. write
            // converts both to the same text, and Init parses through ToString, so the mix does
            // not change what ends up in the file.
            if (Settings.PalettenMode == true)
                HTSettings["PalettenMode"] = "-1";
            else
                HTSettings["PalettenMode"] = "0";

            if (Settings.Online == true)
                HTSettings["AutoRepl"] = -1;
            else
                HTSettings["AutoRepl"] = "0";

            if (Settings.DatenaktualisierungNachAnmeldung == true)
                HTSettings["DatenaktualisierungNachAnmeldung"] = -1;
            else
                HTSettings["DatenaktualisierungNachAnmeldung"] = "0";



            if (ReplRequest.Data.Palette == true)
                HTSettings["RequestPalette"] = -1;
            else
                HTSettings["RequestPalette"] = 0;

            if (ReplRequest.Data.Artikel == true)
                HTSettings["RequestArtikel"] = -1;
            else
                HTSettings["RequestArtikel"] = 0;

            if (ReplRequest.Data.Kunden == true)
                HTSettings["RequestKunden"] = -1;
            else
                HTSettings["RequestKunden"] = 0;

            if (ReplRequest.Data.Lieferant == true)
                HTSettings["RequestLieferant"] = -1;
            else
                HTSettings["RequestLieferant"] = 0;

            if (ReplRequest.Data.Lagerplatz == true)
                HTSettings["RequestLagerplatz"] = -1;
            else
                HTSettings["RequestLagerplatz"] = 0;

            if (ReplRequest.Data.DateZeit == true)
                HTSettings["RequestDateZeit"] = -1;
            else
                HTSettings["RequestDateZeit"] = 0;

            if (ReplRequest.Data.ArtikelLagerbestand == true)
                HTSettings["RequestArtikelLagerbestand"] = -1;
            else
                HTSettings["RequestArtikelLagerbestand"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB"] = 0;

            if (PaletteSucheEinstellungen.PaletteSucheByArtikelnummer == true)
                HTSettings["PaletteSucheEinstellungen.PaletteSucheByArtikelnummer"] = -1;
            else
                HTSettings["PaletteSucheEinstellungen.PaletteSucheByArtikelnummer"] = 0;

            if (PaletteSucheEinstellungen.PaletteSucheByCharge == true)
                HTSettings["PaletteSucheEinstellungen.PaletteSucheByCharge"] = -1;
            else
                HTSettings["PaletteSucheEinstellungen.PaletteSucheByCharge"] = 0;

            if (PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche == true)
                HTSettings["PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche"] = -1;
            else
                HTSettings["PaletteSucheEinstellungen.PaletteSucheBenutzerdefinierteSuche"] = 0;

            if (PaletteSucheEinstellungen.PaletteSucheByPalID == true)
                HTSettings["PaletteSucheEinstellungen.PaletteSucheByPalID"] = -1;
            else
                HTSettings["PaletteSucheEinstellungen.PaletteSucheByPalID"] = 0;

            // The settings password goes into the file as plain text.
            HTSettings["Settings.PasswortZuEinstellungen"] = Settings.PasswortZuEinstellungen;


            if (Settings.InMengeFeldEAN128Erlauben == true)
                HTSettings["Settings.InMengeFeldEAN128Erlauben"] = -1;
            else
                HTSettings["Settings.InMengeFeldEAN128Erlauben"] = 0;

            if (Settings.InArtikelFeldSonderBarcodeErlauben == true)
                HTSettings["Settings.InArtikelFeldSonderBarcodeErlauben"] = -1;
            else
                HTSettings["Settings.InArtikelFeldSonderBarcodeErlauben"] = 0;

            if (Settings.InArtikelFeldEAN128Erlauben == true)
                HTSettings["Settings.InArtikelFeldEAN128Erlauben"] = -1;
            else
                HTSettings["Settings.InArtikelFeldEAN128Erlauben"] = 0;

            if (Settings.InChargeFeldEAN128Erlauben == true)
                HTSettings["Settings.InChargeFeldEAN128Erlauben"] = -1;
            else
                HTSettings["Settings.InChargeFeldEAN128Erlauben"] = 0;

            if (Settings.InMengeFeldAI30Erlauben == true)
                HTSettings["Settings.InMengeFeldAI30Erlauben"] = -1;
            else
                HTSettings["Settings.InMengeFeldAI30Erlauben"] = 0;

            if (Settings.InMengeFeldAI37Erlauben == true)
                HTSettings["Settings.InMengeFeldAI37Erlauben"] = -1;
            else
                HTSettings["Settings.InMengeFeldAI37Erlauben"] = 0;

            if (Settings.AnzeigenBezeichnung2 == true)
                HTSettings["Settings.AnzeigenBezeichnung2"] = -1;
            else
                HTSettings["Settings.AnzeigenBezeichnung2"] = 0;


            // Numbers are stored boxed here and become text only when write converts them.
            HTSettings["Settings.AiSchema"] = Settings.AiSchema;

            // InventurMengeMaxProzentuelleAbweichung
            HTSettings["Settings.InventurMengeMaxProzentuelleAbweichung"] = Settings.InventurMengeMaxProzentuelleAbweichung;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Charge"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer"] = 0;


            if (ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode"] = 0;

            if (ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer == true)
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer"] = 0;

            if (ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig == true)
                HTSettings["ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig"] = -1;
            else
                HTSettings["ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig"] = 0;

            // A null language is written as an empty value, since Convert.ToString and escapeXml
            // both turn null into empty text.
            HTSettings["ProgrammSprache.Language"] = ProgrammSprache.Language;

            // Charge
            if (Charge.DialogAltesteVerfalsdatum == true)
                HTSettings["ChargeSettings.DialogAltesteVerfalsdatum"] = -1;
            else
                HTSettings["ChargeSettings.DialogAltesteVerfalsdatum"] = 0;

            // Charge
            if (Charge.PruefungAlterstesVerfalsdatum == true)
                HTSettings["ChargeSettings.PruefungAlterstesVerfalsdatum"] = -1;
            else
                HTSettings["ChargeSettings.PruefungAlterstesVerfalsdatum"] = 0;

            // NetworkConnection
            if (NetworkConnection.AutoNetworkConnection == true)
                HTSettings["NetworkConnection.AutoNetworkConnection"] = -1;
            else
                HTSettings["NetworkConnection.AutoNetworkConnection"] = 0;

            HTSettings["NetworkConnection.NetworkName"] = NetworkConnection.NetworkName;

            // LagerAusBestandauskunftUbernemen
            if (Settings.LagerAusBestandauskunftUbernemen == true)
                HTSettings["Settings.LagerAusBestandauskunftUbernemen"] = -1;
            else
                HTSettings["Settings.LagerAusBestandauskunftUbernemen"] = 0;

            if (Settings.InventurVEMengeAnzeigen == true)
                HTSettings["Settings.InventurVEMengeAnzeigen"] = -1;
            else
                HTSettings["Settings.InventurVEMengeAnzeigen"] = 0;

            // Chargenwareneinsatz
            if (Chargenwareneinsatz.VerwendungNeuesteCharge == true)
                HTSettings["Chargenwareneinsatz.VerwendungNeuesteCharge"] = -1;
            else
                HTSettings["Chargenwareneinsatz.VerwendungNeuesteCharge"] = 0;

            // RFID
            if (this.RFID.Aktivieren == true)
                HTSettings["RFID.Aktivieren"] = -1;
            else
                HTSettings["RFID.Aktivieren"] = 0;

            // WarnungBeiNichtGenuegendSpeicher
            if (Settings.WarnungBeiNichtGenuegendSpeicher == true)
                HTSettings["Settings.WarnungBeiNichtGenuegendSpeicher"] = -1;
            else
                HTSettings["Settings.WarnungBeiNichtGenuegendSpeicher"] = 0;

            // AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher
            if (Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher == true)
                HTSettings["Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher"] = -1;
            else
                HTSettings["Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher"] = 0;

            // DatabaseModeOnline
            if (Settings.DatabaseModeOnline == true)
                HTSettings["Settings.DatabaseModeOnline"] = -1;
            else
                HTSettings["Settings.DatabaseModeOnline"] = 0;


            //FormScale
            HTSettings["Settings.Form_Scale_Factor"] = Settings.Form_Scale_Factor;
            // Size and scale come from Settings, so form code must copy the current size into
            // Settings before calling Save for it to persist.
            HTSettings["Settings.Form_Size_Height"] = Settings.Form_Size_Height;
            HTSettings["Settings.Form_Size_Width"] = Settings.Form_Size_Width;

            // The position comes from the static FormLocation, not from
            // Settings.Form_Location_X/Y. The values Init loaded into Settings are written back
            // only if they were copied into FormLocation; otherwise the stored point is whatever
            // FormLocation holds, 0,0 by default.
            HTSettings["Settings.Form_Location_X"] = FormLocation.X;
            HTSettings["Settings.Form_Location_Y"] = FormLocation.Y;                                      

            HTSettings["Settings.Form_Farbe"] = Settings.Form_Farbe;
            HTSettings["Settings.Form_Kuerzel"] = Settings.Form_Kuerzel;


            // write catches and drops all errors, so Save returns normally even if the file could
            // not be written.
            write(this.Config, HTSettings);
        }
        #endregion


        #region private Method

        /// <summary>Initialise all device settings with default values</summary>
        /// <remarks></remarks>
        private void InitDeviceSettingsDefault()
        {
            // Only the fields named here are reset. The Artikel, Kunden, Lieferant and Lagerplatz
            // request flags, PalettenMode, two palette search flags, the local Charge and
            // publisher NveNummer search areas and the form location keep their current values.
            // This matters when Init's catch runs this method again.
            ReplRequest.Data.Palette = true;
            ReplRequest.Data.DateZeit = true;
            ReplRequest.Data.ArtikelLagerbestand = true;

            ArtikelSucheEinstellungen.ArtikelSuchenInLocalDB = true;
            ArtikelSucheEinstellungen.ArtikelSuchenInPublisherDB = false;
            ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig = false;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer = true;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Artikelnummer = true;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Matchcode = true;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.Bestellnummer = false;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.NveNummer = false;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer = true;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Artikelnummer = true;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Matchcode = true;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Bestellnummer = false;
            ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.Charge = true;

            PaletteSucheEinstellungen.PaletteSucheByCharge = false;
            PaletteSucheEinstellungen.PaletteSucheByPalID = false;

            ProgrammSprache.Language = "Deutsch";

            Charge.DialogAltesteVerfalsdatum = true;
            Charge.PruefungAlterstesVerfalsdatum = true;

            Settings.Online = true;
            Settings.DatenaktualisierungNachAnmeldung = false;
            Settings.DatabaseModeOnline = true;
            Settings.PasswortZuEinstellungen = "";
            Settings.InMengeFeldEAN128Erlauben = false;
            Settings.InArtikelFeldEAN128Erlauben = false;
            Settings.InChargeFeldEAN128Erlauben = false;
            Settings.InArtikelFeldSonderBarcodeErlauben = false;
            Settings.InMengeFeldAI30Erlauben = true;
            Settings.InMengeFeldAI37Erlauben = false;
            Settings.AnzeigenBezeichnung2 = true;
            Settings.MengeGegenPlatzID = 0;
            Settings.MaxAbweichung = 0;
            Settings.InventurMengeMaxProzentuelleAbweichung = 0;
            Settings.InventurVEMengeAnzeigen = true; 
            
            Settings.AiSchema = 1;

            NetworkConnection.AutoNetworkConnection = false;
            NetworkConnection.NetworkName = "";

            Chargenwareneinsatz.VerwendungNeuesteCharge = false;

            RFID.Aktivieren = false;

            Settings.WarnungBeiNichtGenuegendSpeicher = false;
            Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher = false;


            // Default window: 240 wide and 320 high at scale 1.0, with Form_Farbe 0 and an empty
            // Form_Kuerzel.
            Settings.Form_Scale_Factor = (float) 1.0;
            Settings.Form_Size_Height = 320;
            Settings.Form_Size_Width = 240;

            Settings.Form_Farbe = 0;
            Settings.Form_Kuerzel = string.Empty;
        }
     

        /// <summary>
        /// Writes a minimal configuration document with one add element per table entry, in the
        /// order the table's enumerator yields them, overwriting any existing file.
        /// </summary>
        private void write(string fileName, myHashtable myCollection)
        {
            try
            {
                // File.CreateText creates or truncates the file before the first line is written,
                // so an exception part-way leaves an incomplete file; the catch below drops that
                // exception.
                using (StreamWriter sw = File.CreateText(fileName))
                {
                    sw.WriteLine("<configuration>");
                    sw.WriteLine("\t<appSettings>");

                    IDictionaryEnumerator idE = myCollection.GetEnumerator();
                    while (idE.MoveNext())
                    {
                        // The MachineID key, if present, is left out of the file; the machine ID
                        // itself is kept in the static _machineID, not in this table.
                        if (!(idE.Key.Equals("MachineID")))
                        {
                            // Key and value are escaped for use inside a double-quoted attribute.
                            // Convert.ToString turns null into empty text and uses the current
                            // culture, which matters for the float scale factor.
                            sw.WriteLine("\t\t<add key=\"{0}\" value=\"{1}\" />", escapeXml(idE.Key.ToString()), escapeXml(Convert.ToString(idE.Value)));
                        }
                    }

                    sw.WriteLine("\t</appSettings>");
                    sw.WriteLine("</configuration>");
                    sw.Close();
                }
            }
            catch
            {
            }

        }

        /// <summary>
        /// Replaces &amp; first so the entities added afterwards are not escaped a second time.
        /// Example: a&lt;b&amp;"c" becomes a&amp;lt;b&amp;amp;&amp;quot;c&amp;quot;. Apostrophes
        /// are left alone, which is enough because write wraps every value in double quotes.
        /// </summary>
        private static string escapeXml(string s)
        {
            if (s == null)
            {
                return string.Empty;
            }
            return s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\"", "&quot;");
        }

        /// <summary>
        /// Reads the key and value attributes of every add element into myCollection, replacing its
        /// previous contents. The file is expected in the shape write produces.
        /// </summary>
        private void read(string fileName, myHashtable myCollection)
        {
            if (File.Exists(fileName))
            {
                myCollection.Clear();

                XmlTextReader r = new XmlTextReader(fileName);
                // Setting XmlResolver to null stops the reader from fetching external entities or
                // DTDs that the file refers to.
                r.XmlResolver = null;

                string val = string.Empty;
                string key = string.Empty;
                try
                {

                    while (r.Read())
                    {
                        if (r.NodeType == XmlNodeType.Element)
                        {
                            // Matches add elements at any depth and under any parent, not only
                            // inside appSettings.
                            if (r.Name == "add")
                            {
                                // GetAttribute returns null for a missing attribute, so an add
                                // element without a value stores null. Init guards some keys
                                // against null but casts or parses others directly.
                                val = r.GetAttribute("value");
                                key = r.GetAttribute("key");
                                myCollection.Add(key, val);
                            }
                        }
                    }

                    r.Close();
                }
                catch (Exception ex)
                {
                    // On any failure the table is emptied and the reader closed before the error
                    // is raised again.
                    myCollection.Clear();
                    if (r.ReadState != ReadState.Closed)
                    {
                        r.Close();
                    }
                    // Rethrows as a plain Exception that carries only the message, so the original
                    // exception type and stack trace are not kept. Init calls read outside its
                    // try, so this exception reaches Init's caller.
                    throw new Exception(ex.Message);
                }

            }
        }

        #endregion

        #region public Method

        #region IsDviceSupported() bool

        /// <summary>
        /// On the desktop the answer is always true. Elsewhere the hashed hardware ID is read twice
        /// and the two results are compared. Exceptions other than NotSupportedException are not
        /// caught and propagate to the caller.
        /// </summary>
        public bool IsDviceSupported()
        {
            if (PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                return true;
            }


            // If both reads fall back to the timestamp because the ID query is unsupported, the
            // two strings still match whenever both calls land in the same second, and the result
            // is then true as well.
            string device1 = GetDeviceID();
            string device2 = GetDeviceID();

            if (device1 == device2)
            {
                return true;
            }

            return false;
        }

        #endregion

        #region IsNodricRfid() bool

        /// <summary>
        /// Ist Nodric Rfid aktiv?
        /// </summary>
        /// <returns></returns>
        public bool IsNordicRfid()
        {
            // True only when mhl_srv.dll can be loaded and NORDIC_MHL.dll exists in the executing
            // assembly's folder. Any exception while loading counts as false.
            bool istNr = false;
            

            try
            {
                // LoadLibrary is called only while the cache is null. A zero result is cached as
                // IntPtr.Zero and is not retried. An exception, such as the missing coredll.dll on
                // a desktop, leaves the cache null, so the next call tries again.
                if (_mhl_srv_dll == null)
                {
                    _mhl_srv_dll = LoadLibrary("mhl_srv.dll");
                }

                if (_mhl_srv_dll == null)
                {
                    istNr = false;
                }
                else if (_mhl_srv_dll == IntPtr.Zero)
                {
                    istNr = false;
                }
                else
                {
                    istNr = true;
                }
            }
            catch
            {
                istNr = false;
               
            }


            // Without the loaded library the file check below is skipped.
            if (istNr == false)
                return istNr;

            // Uses the CodeBase folder of the executing assembly, the same folder
            // GetCurrentDirectory uses on Windows CE platforms.
            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);

            string NORDIC_MHLDll = Path.Combine(path, "NORDIC_MHL.dll");

            if (System.IO.File.Exists(NORDIC_MHLDll) == true)
            { 
                istNr = true;
            }
            else
            {
                istNr = false;
            }

            return istNr;
        }        

        #endregion

        #region IsEANSearch(bool isWebserviceArtikel) bool

        /// <summary>
        /// EAN search needs both the global InArtikelFeldEAN128Erlauben switch and the EANNummer
        /// flag of the chosen search area: the publisher database area for web-service articles,
        /// otherwise the local one.
        /// </summary>
        public bool IsEANSearch(bool isWebServiceArtikel)
        {
            bool EAN = false;
            
            if (isWebServiceArtikel)
            {
                if ((this.Settings.InArtikelFeldEAN128Erlauben == true) && (this.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB.EANNummer == true))
                {
                    EAN = true;
                }
            }
            else
            {
                if ((this.Settings.InArtikelFeldEAN128Erlauben == true) && (this.ArtikelSucheEinstellungen.ArtikelSucheBereichInLocalDB.EANNummer == true))
                {
                    EAN = true;
                }
            }

            return EAN;
        }

        #endregion

        #region GetCurrentDirectory() string

        /// <summary>
        /// On the three Windows CE platforms this is the folder of the executing assembly. On the
        /// desktop it is the process working directory, which need not be the program folder. Any
        /// other platform value yields an empty string.
        /// </summary>
        public static string GetCurrentDirectory()
        {
            string CurrentDirectory = "";
            if (PlatformDetector.GetPlatform() == Platform.WindowsCE)
            {
                CurrentDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            }
            else if (PlatformDetector.GetPlatform() == Platform.PocketPC)
            {
                CurrentDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            }
            else if (PlatformDetector.GetPlatform() == Platform.Smartphone)
            {
                CurrentDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            } 
            else if (PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                CurrentDirectory = Directory.GetCurrentDirectory();
            }
            return CurrentDirectory;
        }

        #endregion

        #region GetDeviceID() string

        /// <summary>
        /// Produces the hashed device identity: the raw ID depends on the platform and is passed
        /// through MD5Helper.ComputeHash. Only NotSupportedException from the ID query is caught.
        /// In that case the unhashed Unix-seconds timestamp is returned, so the result has a
        /// different form from normal IDs.
        /// </summary>
        public static string GetDeviceID()
        {


            string id = "nicht definiert";
            try
            {
                if (PlatformDetector.GetPlatform() == Platform.WindowsCE)
                {
                    id = getDeviceID();
                }
                else if (PlatformDetector.GetPlatform() == Platform.PocketPC)
                {
                    id = getDeviceID();
                }
                else if (PlatformDetector.GetPlatform() == Platform.Smartphone)
                {
                    id = getDeviceID();
                }
                else if (PlatformDetector.GetPlatform() == Platform.Win32NT)
                {

                    // On the desktop this hashes whatever _machineID already holds, because
                    // bildDeviceIDDesktop returns a cached value first. When buildMachineID found
                    // a client or host name, that name is what gets hashed, not the processor and
                    // MAC string.
                    id = bildDeviceIDDesktop();
                }

                id = ObveTec.Crypto.MD5Helper.ComputeHash(id);

            }
            catch (NotSupportedException)
            {
                id = getTimeStamp().ToString();
            }

            return id;


        }

        /// <summary>
        /// Counts the seconds from the Unix epoch start built below to DateTime.Now, taking the
        /// local clock time as it is.
        /// </summary>
        private static int getTimeStamp()
        {
            // Unixzeit berechnen: Keine ab- oder umrechnung 
            // von Zeitzonen, etc. notwendig.
            System.DateTime unixStart = new System.DateTime(1970, 1, 1);
            System.DateTime unixNow = DateTime.Now;
            System.TimeSpan timeSpan = new System.TimeSpan(unixNow.Ticks - unixStart.Ticks);
            // Convert.ToInt32 rounds TotalSeconds to the nearest integer, with ties going to the
            // even value, so 12.5 becomes 12 and 13.5 becomes 14.
            return Convert.ToInt32(timeSpan.TotalSeconds);
        }

        /// <summary>
        /// Issues IOCTL_HAL_GET_DEVICEID and grows the buffer whenever the driver asks for more. It
        /// then reads the header fields and writes the preset ID bytes and the platform ID bytes as
        /// hex text joined by a dash.
        /// </summary>
        private static string getDeviceID()
        {
            //https://msdn.microsoft.com/en-us/library/aa448223.aspx            

            byte[] bytesFromDriver = new byte[20];

            Int32 dwOutBytes;
            // 20 bytes hold the five four-byte header fields read below: the size at offset 0,
            // then two offset/length pairs at offsets 4 to 16.
            Int32 nBuffSize = bytesFromDriver.Length;

            bool done = false;

            //Initialize bytes in buffer
            System.BitConverter.GetBytes(nBuffSize).CopyTo(bytesFromDriver, 0);

            dwOutBytes = 0;
            while (!done)
            {
                // The buffer is passed as the output buffer with nBuffSize as its length; no input
                // buffer is passed.
                if (Konfigurator.KernelIoControl(Konfigurator.IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, bytesFromDriver, nBuffSize, ref dwOutBytes))
                {
                    done = true;
                }
                else
                {
                    int error = Marshal.GetLastWin32Error();
                    switch (error)
                    {
                        case ERROR_NOT_SUPPORTED:
                            throw new System.NotSupportedException("IOCTL_HAL_GET_DEVICEID is not supported on this device", new System.ComponentModel.Win32Exception(error));
                        case ERROR_INSUFFICIENT_BUFFER:
                            // After ERROR_INSUFFICIENT_BUFFER, the first four bytes hold the size
                            // the driver needs. A fresh buffer of that size is allocated, its size
                            // field is set again, and the loop retries. Example: a 20-byte call
                            // answered with 52 leads to a second call with a 52-byte buffer.
                            nBuffSize = BitConverter.ToInt32(bytesFromDriver, 0);
                            bytesFromDriver = new byte[nBuffSize];
                            BitConverter.GetBytes(nBuffSize).CopyTo(bytesFromDriver, 0);
                            break;
                        default:
                            // Any other error code ends the loop with a plain Exception, which
                            // GetDeviceID does not catch.
                            throw new System.Exception("Unexpected error: " + error);
                    }
                }
            }

            // The offsets count from the start of the buffer, so they index bytesFromDriver
            // directly. BitConverter reads them in the platform's byte order.
            int presetKey = BitConverter.ToInt32(bytesFromDriver, 4);
            int presetKeySize = BitConverter.ToInt32(bytesFromDriver, 8);
            int platDepOffset = BitConverter.ToInt32(bytesFromDriver, 12);
            int platDepSize = BitConverter.ToInt32(bytesFromDriver, 16);

            // Every byte becomes two uppercase hex digits, so leading zeros are kept. Example:
            // preset bytes 0A 1B and platform bytes 00 FF give "0A1B-00FF".
            StringBuilder deviceName = new StringBuilder();
            for (int i = presetKey; i < presetKey + presetKeySize; i++)
            {
                deviceName.Append(string.Format("{0:X2}", bytesFromDriver[i]));
            }

            deviceName.Append("-");
            for (int i2 = platDepOffset; i2 < platDepOffset + platDepSize; i2++)
            {
                deviceName.Append(string.Format("{0:X2}", bytesFromDriver[i2]));
            }

            return deviceName.ToString();
        }

        #endregion

        #region StartProcessInitDeviceID()

        /// <summary>
        /// Computes the machine ID on a separate thread, on the desktop only. Other platforms
        /// return at once; the constructor builds the ID on every platform anyway.
        /// </summary>
        public static void StartProcessInitDeviceID()
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
                return;

            // The thread is not marked as a background thread, so an unfinished lookup keeps the
            // process alive until it returns. The only state it writes is the static _machineID.
            Thread ProcessInitDeviceID = new Thread(new ThreadStart(initDeviceID));
            ProcessInitDeviceID.Priority = ThreadPriority.Normal;
            ProcessInitDeviceID.Start();


        }

        /// <summary>
        /// DeviceID 
        /// </summary>
        private static void initDeviceID()
        {
            buildMachineID();
        }

        #endregion

        #region buildMachineID()
        /// <summary>
        /// Fills the static _machineID. On the desktop it prefers the remote session client name,
        /// then the DNS host name, then the processor and MAC string. On every other platform it
        /// uses the MD5 hash of the hardware ID.
        /// </summary>
        private static void buildMachineID()
        {
            string deviceName = string.Empty;

            if (PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                // The client name of the current session comes from the Terminal Services API.
                deviceName = GetTerminalServerClientNameWTSAPI();

                if (deviceName.Length > 3)
                {
                    // Client names longer than three characters lose their last two characters, so
                    // "PCNAME12" becomes "PCNAME". A name of three characters or fewer, like
                    // "PC1", is kept whole.
                    deviceName = deviceName.Substring(0, deviceName.Length - 2);
                }

                // Dots become dashes after the trim, so "a.b" turns into "a-b".
                deviceName = deviceName.Replace(".", "-");

                if (deviceName != null)
                {
                    if (deviceName.Length != 0)
                    {
                        // Names over 50 characters are cut to their first 50; the limit is the
                        // value of ERROR_NOT_SUPPORTED.
                        if (deviceName.Length > ERROR_NOT_SUPPORTED)
                        {
                            deviceName = deviceName.Substring(0, ERROR_NOT_SUPPORTED);
                        }
                    }
                }
                
                // Host name from DNS, cut to 50 characters the same way; it is used only when the
                // client name ended up empty.
                string deviceName2 = Dns.GetHostName();

                if (deviceName2 != null)
                {
                    if (deviceName2.Length != 0)
                    {
                        if (deviceName2.Length > ERROR_NOT_SUPPORTED)
                        {
                            deviceName2 = deviceName2.Substring(0, ERROR_NOT_SUPPORTED);
                        }
                    }
                }
               


                // The client name takes priority whenever it is non-empty; the host name is used
                // only when it is not.
                if (!string.IsNullOrEmpty(deviceName))
                {
                    _machineID = deviceName;
                }
                else if (!string.IsNullOrEmpty(deviceName2))
                {
                    _machineID = deviceName2;
                }
                else
                {
                    // With neither name available, bildDeviceIDDesktop builds the processor and
                    // MAC string and stores it in _machineID itself, so its return value is not
                    // needed here.
                    bildDeviceIDDesktop();
                }

            }
            else
            {
                // On every platform other than Win32NT, including Unknown, the hardware ID is
                // hashed the same way GetDeviceID does on Windows CE. A NotSupportedException from
                // getDeviceID is not caught here and reaches the caller, including the
                // constructor.
                string id = getDeviceID();
                id = ObveTec.Crypto.MD5Helper.ComputeHash(id);
                _machineID = id;
            }

        }

        /// <summary>
        /// Returns _machineID when it is already non-empty, without rebuilding. Only otherwise does
        /// it build the processor and MAC string and store it there.
        /// </summary>
        private static string bildDeviceIDDesktop()
        {
            string deviceName = string.Empty;


            if (_machineID != null)
            {
                if (_machineID != string.Empty)
                {
                    return _machineID;
                }
            }

            // Loads belnetor.MDE.Sys by name at run time and creates its Utility type through
            // reflection, then casts the result to IUtility. A failure to load the assembly,
            // create the type or cast it surfaces as an exception to the caller.
            Assembly TempAssemblyUtilityCe = System.Reflection.Assembly.Load("belnetor.MDE.Sys");
            belnetor.MDE.Interface.IUtility ObjTempUtilityCe = (belnetor.MDE.Interface.IUtility)TempAssemblyUtilityCe.CreateInstance("belnetor.MDE.Sys.Utility");


            string CpuID = ObjTempUtilityCe.GetProcessorID();
            List<string> listMac = ObjTempUtilityCe.GetMACAddress();

            // Example: processor ID "P1" and MAC "AA:BB:CC:00:11:22" give "P1.AABBCC001122". Each
            // further MAC adds another dot and its colon-free text, and an empty list leaves the
            // processor ID alone.
            deviceName = CpuID;
            for (int i = 0; i < listMac.Count; i++)
            {
               deviceName = deviceName + "." + listMac[i].Replace(":", "");
            }

            _machineID =  deviceName;
            return deviceName;
        }

        /// <summary>
        /// Asks the Terminal Services API for the client name of the current session and turns the
        /// returned buffer into a string. An empty result makes buildMachineID fall back to the
        /// host name.
        /// </summary>
        private static string GetTerminalServerClientNameWTSAPI()
        {
            IntPtr ptrServerName = IntPtr.Zero;
            uint pBytesReturned = 0;
            string result = "";
            try
            {
                // IntPtr.Zero and -1 are the well-known values for the current server and the
                // current session. The bool result is not checked.
                WTSQuerySessionInformation(IntPtr.Zero, -1, WTS_INFO_CLASS.WTSClientName, out ptrServerName,
                     out pBytesReturned);
                result = Marshal.PtrToStringUni(ptrServerName);

                // Support for german caracters
                byte[] arr = System.Text.Encoding.Unicode.GetBytes(result);
                result = System.Text.Encoding.Unicode.GetString(arr, 0, arr.Length);

            }
            finally
            {
                ptrServerName = IntPtr.Zero;
            }
            return result;
        }

        /// <summary>
        /// Member order must match the native WTS_INFO_CLASS enumeration, because the values are
        /// implicit from 0; WTSClientName is 10 here. Reordering or inserting members would query a
        /// different piece of session data.
        /// </summary>
        private enum WTS_INFO_CLASS : int
        {
            WTSInitialProgram,
            WTSApplicationName,
            WTSWorkingDirectory,
            WTSOEMId,
            WTSSessionId,
            WTSUserName,
            WTSWinStationName,
            WTSDomainName,
            WTSConnectState,
            WTSClientBuildNumber,
            WTSClientName,
            WTSClientDirectory,
            WTSClientProductId,
            WTSClientHardwareId,
            WTSClientAddress,
            WTSClientDisplay,
            WTSClientProtocolType
        }

        /// <summary>
        /// Imported from Wtsapi32.dll on desktop Windows; buildMachineID calls it only on Win32NT.
        /// </summary>
        [DllImport("Wtsapi32.dll")]
        private static extern bool WTSQuerySessionInformation(
            IntPtr hServer, int sessionId, WTS_INFO_CLASS wtsInfoClass, out IntPtr ppBuffer, out uint pBytesReturned);



        #endregion

        #region IsProgrammRuning()
        /// <summary>
        /// Counts processes whose processName is exactly "MDE Belege.exe". The current instance is
        /// one of them, so a count above one means another copy is running. Example: a count of 1
        /// gives false, and 2 gives true.
        /// </summary>
        public static bool IsProgrammRuning()
        {
            Array AryProc = Process.GetProcesses();

            Process PRuning;
            bool bIsRuning = false;
            int Count = 0;
            for (int i = 0; i < AryProc.Length; i++)
            {
                PRuning = (Process)AryProc.GetValue(i);
                // The comparison is case-sensitive and includes the .exe extension.
                if (PRuning.processName == "MDE Belege.exe")
                {
                    Count++;
                }
            }

            if (Count > 1)
            {
                bIsRuning = true;
            }
            return bIsRuning;
        }
        #endregion

        #region HostIP()

        /// <summary>
        /// Gets IP address
        /// </summary>
        /// <returns>An string with the IP address or string.empty in case an error happened</returns>
        public static string HostIP()
        {
            // Resolves the local host name and returns the first IPv4 address in the list,
            // skipping IPv6 entries. No IPv4 entry, or any exception, gives an empty string.
            string strIp = string.Empty;

            try
            {
                string strHostName = Dns.GetHostName();
                IPHostEntry ipHostEntry = Dns.GetHostByName(Dns.GetHostName());
                for (int i = 0; i < ipHostEntry.AddressList.Length; i++)
                {
                    if (ipHostEntry.AddressList[i].AddressFamily == AddressFamily.InterNetwork)
                    {
                        strIp = ipHostEntry.AddressList.GetValue(i).ToString();
                        break;
                    }
                }
            }
            catch
            {
                strIp = string.Empty;
            }

            return strIp;
        }


        #endregion


        #region DeleteTemporaryFiles()

        /// <summary>
        /// Delete temporary files on the device. 
        /// Only under Windows CE.
        /// </summary>
        public static void DeleteTemporaryFiles()
        {
            // Returns at once on the desktop. On the Windows CE platforms and on Unknown, it
            // clears the root \Temp folder if it exists.
            if (PlatformDetector.GetPlatform() == Platform.Win32NT)
            {
                return;
            }

            if (!Directory.Exists(@"\Temp"))
            {
                return;
            }

            // Directory.GetFiles lists only the files directly in \Temp, so subfolders and their
            // contents are left untouched.
            string[] TempFiles = Directory.GetFiles(@"\Temp");
            for (int i = 0; i < TempFiles.Length; i++)
            {
                try
                {
                    // Each delete is tried on its own, and failures such as a file still in use
                    // are ignored, so the remaining files are still removed.
                    File.Delete(TempFiles[i]);
                }
                catch
                {
                }
            }
        }


        #endregion



        #endregion

        #region Enum Platform
        /// <summary> Enumeration with .NET Compact Framework platforms</summary>
        public enum Platform
        {

            /// <summary>Pocket PC running the .NET Compact Framework</summary>
            PocketPC = 0,

            /// <summary>Windows CE device that is neither Pocket PC nor SmartPhone</summary>
            WindowsCE,

            /// <summary>Windows SmartPhone running the .NET Compact Framework</summary>
            Smartphone,

            /// <summary>Win32 (Microsoft® Windows® NT 4.0,  Windows® 2000 oder Windows® XP)</summary>
            Win32NT,

            /// <summary>Win32 (Microsoft® Win32s)</summary>
            Win32S,

            /// <summary>Win32 (Microsoft® Windows® 95 or Windows® 98)</summary>
            Win32Windows,

            /// <summary>Platform could not be detected</summary>
            Unknown

        }
        #endregion



    }
}
