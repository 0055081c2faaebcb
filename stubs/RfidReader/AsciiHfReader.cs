// Stand-in for the RFID reader hardware: an ISO 15693 reader speaking the text protocol of 054's QuasarMX, QR15 and DeskID_ISO.
using System;
using System.IO;
using System.Linq;

namespace RfidReaderSimulator
{
    /// <summary>
    /// An unknown command answers UCO, a bad argument UPA.
    /// REQ passes an ISO 15693 request to the tag: TDT (tag answered), the tag's reply with its air checksum,
    /// COK (checksum fine), NCL (no collision); no tag answers TOR, several unaddressed tags CLD.
    /// </summary>
    internal class AsciiHfReader : TextSession
    {
        readonly RfidReaderSim _device;
        byte[] _register = new byte[13];
        bool FieldOn => _register[0] != 0;

        public AsciiHfReader(RfidReaderSim device, Stream stream) : base(stream) { _device = device; }

        protected override void Command(string[] words)
        {
            switch (words[0])
            {
                case "CON":
                case "MOD":
                case "STT":
                    Answer("OK!");
                    break;
                case "RSN":
                    Answer(_device.Serial);
                    break;
                case "WRR":
                    if (words.Length != 2 || words[1].Length != 26 || !Hex.IsHex(words[1])) { Answer("UPA"); break; }
                    _register = Hex.Bytes(words[1]);
                    // the field is switched anew: tags told to stay quiet wake up
                    foreach (var t in _device.HfTags) t.Quiet = false;
                    Answer("OK!");
                    break;
                case "WOP":
                    Answer(words.Length == 3 && (words[2] == "HI" || words[2] == "LOW") ? "OK!" : "UPA");
                    break;
                case "RIP":
                    // no input is wired to the simulated reader
                    Answer(words.Length == 2 ? "LOW" : "UPA");
                    break;
                case "INV":
                case "REQ":
                    Execute(words, 0);
                    break;
                case "CNR":
                    if (words.Length < 2 || (words[1] != "INV" && words[1] != "REQ")) { Answer("UPA"); break; }
                    StartContinuous(() => { Execute(words, 1); return true; });
                    break;
                case "BRK":
                    Answer("NCM");
                    break;
                default:
                    Answer("UCO");
                    break;
            }
        }

        void Execute(string[] words, int at)
        {
            if (words[at] == "INV") Inventory(words, at + 1);
            else Request(words, at + 1);
        }

        void Inventory(string[] words, int at)
        {
            bool singleSlot = false;
            int afi = -1;
            for (int i = at; i < words.Length; i++)
            {
                if (words[i] == "SSL") singleSlot = true;
                else if (words[i] == "AFI" && i + 1 < words.Length && words[i + 1].Length == 2 && Hex.IsHex(words[i + 1])) afi = Convert.ToByte(words[++i], 16);
                else if (words[i] != "ss") { Answer("UPA"); return; }
            }
            var found = FieldOn ? _device.HfTags.Where(t => !t.Quiet && (afi <= 0 || t.Afi == afi)).ToList() : new System.Collections.Generic.List<HfTag>();
            if (singleSlot)
            {
                Answer(found.Count == 0 ? "TOR" : found.Count > 1 ? "CLD" : found[0].Uid);
                return;
            }
            foreach (var t in found) Answer(t.Uid);
            Answer("IVF " + found.Count.ToString("D2"));
        }

        void Request(string[] words, int at)
        {
            if (words.Length <= at || words[at].Length < 4 || words[at].Length % 2 != 0 || !Hex.IsHex(words[at])) { Answer("UPA"); return; }
            byte[] req = Hex.Bytes(words[at]);
            // Of the request flags, only 0x20, the ISO 15693 address flag, is read. The option
            // flag is ignored, so read single block never puts the block's security status before
            // the data, as an ISO 15693 tag does when that flag is set.
            byte flags = req[0], cmd = req[1];
            int pos = 2;
            HfTag tag;
            if ((flags & 0x20) != 0)
            {
                if (req.Length < 10) { Answer("UPA"); return; }
                // The UID is compared as the hex text stands, in the order the tag's Uid string
                // holds it, whereas an ISO 15693 frame carries the UID least significant byte
                // first.
                string uid = words[at].Substring(4, 16);
                pos = 10;
                tag = FieldOn ? _device.HfTags.FirstOrDefault(t => t.Uid == uid) : null;
            }
            else
            {
                var found = FieldOn ? _device.HfTags.Where(t => !t.Quiet).ToList() : new System.Collections.Generic.List<HfTag>();
                if (found.Count > 1) { Answer("CLD"); return; }
                tag = found.FirstOrDefault();
            }
            if (tag == null) { Answer("TOR"); return; }
            // Stay quiet is also taken unaddressed here, from the single tag in the field; ISO
            // 15693 defines it only in addressed mode.
            if (cmd == 0x02)
            {
                // stay quiet: the tag does not answer
                tag.Quiet = true;
                Answer("TNR");
                return;
            }
            byte[] reply = Iso15693(tag, cmd, req, pos);
            Answer("TDT");
            Answer(Hex.Of(reply) + Hex.Of(Crc.Iso15693(reply)));
            Answer("COK");
            Answer("NCL");
        }

        /// <summary>The tag's side of an ISO 15693 request: 00 and data, or 01 and an error code.</summary>
        static byte[] Iso15693(HfTag tag, byte cmd, byte[] req, int pos)
        {
            int arg = req.Length > pos ? req[pos] : -1;
            switch (cmd)
            {
                case 0x20: // read single block
                    if (arg < 0 || arg >= tag.Blocks.Length) return new byte[] { 0x01, 0x10 };
                    return new byte[] { 0x00 }.Concat(tag.Blocks[arg]).ToArray();
                case 0x21: // write single block
                    if (arg < 0 || arg >= tag.Blocks.Length) return new byte[] { 0x01, 0x10 };
                    if (req.Length - pos - 1 != tag.BlockSize) return new byte[] { 0x01, 0x02 };
                    if (tag.Locked[arg]) return new byte[] { 0x01, 0x12 };
                    tag.Blocks[arg] = req.Skip(pos + 1).ToArray();
                    return new byte[] { 0x00 };
                case 0x22: // lock block
                    if (arg < 0 || arg >= tag.Blocks.Length) return new byte[] { 0x01, 0x10 };
                    if (tag.Locked[arg]) return new byte[] { 0x01, 0x11 };
                    tag.Locked[arg] = true;
                    return new byte[] { 0x00 };
                case 0x27: // write AFI
                    if (arg < 0) return new byte[] { 0x01, 0x02 };
                    if (tag.AfiLocked) return new byte[] { 0x01, 0x12 };
                    tag.Afi = (byte)arg;
                    return new byte[] { 0x00 };
                case 0x28: // lock AFI
                    if (tag.AfiLocked) return new byte[] { 0x01, 0x11 };
                    tag.AfiLocked = true;
                    return new byte[] { 0x00 };
                default:
                    return new byte[] { 0x01, 0x01 };
            }
        }
    }
}
