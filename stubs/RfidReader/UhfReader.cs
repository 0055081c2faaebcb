// Stand-in for the RFID reader hardware: an EPC Gen2 UHF reader speaking the text protocol of 055's DeskID_UHF.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace RfidReaderSimulator
{
    /// <summary>
    /// A tag operation (INV, RDT, WDT, LCK, KIL)
    /// answers per tag (data or OK!, then the EPC if EPC reporting is on, then the RSSI if TRS is on, or an error code)
    /// and ends with IVF and the number of tags. Locked banks need the tag's access password (SET ACP) unless it is zero.
    /// </summary>
    internal class UhfReader : TextSession
    {
        readonly RfidReaderSim _device;
        string _standard;
        bool _reportEpc, _rssi, _field = true;
        string _accessPassword;
        string _maskBank, _mask = "";
        int _maskOffset;

        public UhfReader(RfidReaderSim device, Stream stream) : base(stream) { _device = device; }

        protected override void Command(string[] w)
        {
            switch (w[0])
            {
                case "RST":
                    _standard = null; _reportEpc = _rssi = false; _field = true; _accessPassword = null; _maskBank = null;
                    Answer("OK!");
                    break;
                case "CON":
                case "VBL":
                    Answer("OK!");
                    break;
                case "REV":
                    Answer("DESKID_UHF " + _device.Serial);
                    break;
                case "MOD":
                    if (w.Length == 3 && w[1] == "STD" && (w[2] == "ETSI" || w[2] == "FCC")) { _standard = w[2]; Answer("OK!"); }
                    else Answer("UPA");
                    break;
                case "SET":
                    Set(w);
                    break;
                case "SRI":
                    if (w.Length == 2 && (w[1] == "ON" || w[1] == "OFF")) { _field = w[1] == "ON"; Answer("OK!"); }
                    else if (w.Length == 3 && w[1] == "PWR" && int.TryParse(w[2], out int p)) Answer(p >= 0 && p <= 17 ? "OK!" : "NOR");
                    else if (w.Length == 3 && w[1] == "TIM" && int.TryParse(w[2], out _)) Answer("OK!");
                    else Answer("UPA");
                    break;
                case "INV":
                case "RDT":
                case "WDT":
                case "LCK":
                case "KIL":
                    Pass(w, 0);
                    break;
                case "CNR":
                    bool breakAtRead = w.Length > 1 && w[1] == "BAR";
                    int at = breakAtRead ? 2 : 1;
                    if (w.Length <= at || !new[] { "INV", "RDT", "WDT", "LCK", "KIL" }.Contains(w[at])) { Answer("UPA"); break; }
                    StartContinuous(() =>
                    {
                        if (Pass(w, at) == 0 || !breakAtRead) return true;
                        Answer("BRA");
                        return false;
                    });
                    break;
                case "BRK":
                    Answer("NCM");
                    break;
                default:
                    Answer("UCO");
                    break;
            }
        }

        void Set(string[] w)
        {
            string value = w.Length > 2 ? w[2] : "";
            switch (w.Length > 1 ? w[1] : "")
            {
                case "EPC": _reportEpc = value == "ON"; break;
                case "TRS": _rssi = value == "ON"; break;
                case "OPS": break;
                case "ACP":
                    if (value == "OFF") _accessPassword = null;
                    else if (value.Length == 8 && Hex.IsHex(value)) _accessPassword = value;
                    else { Answer("EHX"); return; }
                    break;
                case "MSK":
                    if (value == "OFF") { _maskBank = null; break; }
                    if (!new[] { "EPC", "TID", "USR", "RES" }.Contains(value) || w.Length < 4 || !Hex.IsHex(w[3])) { Answer("UPA"); return; }
                    _maskBank = value; _mask = w[3];
                    _maskOffset = w.Length > 4 ? int.Parse(w[4]) : 0;
                    break;
                default: Answer("UPA"); return;
            }
            Answer("OK!");
        }

        static string Bits(IEnumerable<ushort> words) => string.Concat(words.Select(x => Convert.ToString(x, 2).PadLeft(16, '0')));

        bool Selected(UhfTag t)
        {
            if (_maskBank == null) return true;
            var bank = t.Bank(_maskBank).AsEnumerable();
            if (_maskBank == "EPC") bank = bank.Skip(2);
            string bits = Bits(bank), mask = string.Concat(_mask.Select(c => Convert.ToString(Convert.ToInt32(c.ToString(), 16), 2).PadLeft(4, '0')));
            return _maskOffset + mask.Length <= bits.Length && bits.Substring(_maskOffset, mask.Length) == mask;
        }

        bool Secured(UhfTag t) => t.Password(2) == 0 || (_accessPassword != null && Convert.ToUInt32(_accessPassword, 16) == t.Password(2));

        /// <summary>Runs one tag operation over the tags in the field; returns how many tags it succeeded on.</summary>
        int Pass(string[] w, int at)
        {
            var args = w.Skip(at + 1).ToList();
            bool singleSlot = args.Count > 0 && args[0] == "SSL";
            if (singleSlot) args.RemoveAt(0);
            if (_standard == null) { Answer("NSS"); return 0; }
            if (!_field) { Answer("NRF"); return 0; }
            var tags = _device.UhfTags.Where(t => !t.Killed && Selected(t)).ToList();
            if (singleSlot && tags.Count > 1) { Answer("TMT"); return 0; }
            int done = 0;
            foreach (var t in tags)
            {
                string error = null, data = null;
                try { error = Operate(w[at], args, t, out data); }
                catch (FormatException) { error = "EHX"; }
                catch (ArgumentOutOfRangeException) { error = "EDX"; }
                if (error != null) { Answer(error); continue; }
                done++;
                Answer(data ?? "OK!");
                if (_reportEpc) Answer(t.Epc);
                if (_rssi) Answer(t.Rssi.ToString("D3"));
            }
            Answer("IVF " + tags.Count.ToString("D2"));
            return done;
        }

        static string LockName(string bank, int word) => bank == "RES" ? (word < 2 ? "KLP" : "ACP") : bank;

        bool Writable(UhfTag t, string lockName) => t.LockState[lockName] < 2 || (t.LockState[lockName] == 2 && Secured(t));

        string Operate(string op, List<string> a, UhfTag t, out string data)
        {
            data = null;
            switch (op)
            {
                case "INV":
                    data = t.Epc;
                    return null;
                case "RDT":
                {
                    if (a.Count != 3 || !t.Banks.ContainsKey(a[0])) return "UPA";
                    var bank = t.Bank(a[0]);
                    int ofs = int.Parse(a[1]), n = int.Parse(a[2]);
                    if (n == 0) n = bank.Length - ofs;
                    if (ofs < 0 || n < 1 || ofs + n > bank.Length) return "NOR";
                    // In this stub a password word in lock state 3 is still readable once the tag
                    // is secured, because only states 2 and above without the access password give
                    // ACE; under EPC Gen2 a password whose lock is permalocked in the locked state
                    // cannot be read from any state.
                    for (int i = ofs; i < ofs + n; i++)
                        if (a[0] == "RES" && t.LockState[LockName("RES", i)] >= 2 && !Secured(t)) return "ACE";
                    var s = new StringBuilder();
                    for (int i = ofs; i < ofs + n; i++) s.Append(bank[i].ToString("X4"));
                    data = s.ToString();
                    return null;
                }
                case "WDT":
                    return Write(a, t);
                case "LCK":
                {
                    if (a.Count != 2 || !t.LockState.ContainsKey(a[0])) return "UPA";
                    int mode = int.Parse(a[1]);
                    if (mode < 0 || mode > 3) return "NOR";
                    int now = t.LockState[a[0]];
                    if (!Secured(t) || ((now == 1 || now == 3) && now != mode)) return "ACE";
                    t.LockState[a[0]] = mode;
                    return null;
                }
                case "KIL":
                    if (a.Count != 1 || a[0].Length != 8) return "UPA";
                    if (t.Password(0) == 0 || t.Password(0) != Convert.ToUInt32(a[0], 16)) return "ACE";
                    t.Killed = true;
                    return null;
            }
            return "UCO";
        }

        string Write(List<string> a, UhfTag t)
        {
            if (a.Count < 2) return "UPA";
            var epc = t.Banks["EPC"];
            switch (a[0])
            {
                case "LEN":
                {
                    int words = int.Parse(a[1]);
                    if (words < 1 || words > epc.Length - 2) return "NOR";
                    if (!Writable(t, "EPC")) return "ACE";
                    epc[1] = (ushort)((epc[1] & 0x07FF) | (words << 11));
                    return null;
                }
                case "NSI":
                {
                    if (a[1].Length != 3) return "WDL";
                    if (!Writable(t, "EPC")) return "ACE";
                    epc[1] = (ushort)((epc[1] & 0xFE00) | (Convert.ToUInt16(a[1], 16) & 0x01FF));
                    return null;
                }
            }
            if (a.Count != 3 || !t.Banks.ContainsKey(a[0])) return "UPA";
            var bank = t.Banks[a[0]];
            int ofs = int.Parse(a[1]);
            string hex = a[2];
            if (hex.Length == 0 || hex.Length % 4 != 0) return "WDL";
            if (a[0] != "EPC" && a[0] != "RES" && hex.Length != 4) return "WDL";
            int n = hex.Length / 4;
            if (ofs < (a[0] == "EPC" ? 1 : 0) || ofs + n > bank.Length) return "NOR";
            for (int i = ofs; i < ofs + n; i++)
                if (!Writable(t, LockName(a[0], i))) return "ACE";
            for (int i = 0; i < n; i++) bank[ofs + i] = Convert.ToUInt16(hex.Substring(i * 4, 4), 16);
            return null;
        }
    }
}
