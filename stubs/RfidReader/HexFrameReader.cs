// Stand-in for the RFID reader hardware: an HF reader speaking the hex frame protocol of 054's QuasarMR1 and QuasarSR.
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace RfidReaderSimulator
{
    /// <summary>
    /// Frames are hex text between CRs: control byte, command byte, arguments, checksum (Crc.Frame).
    /// Control byte: 0x40 tag addressed by UID, 0x10 AFI follows, 0x08 field stays on, 0x04 lock instead of write,
    /// low two bits the inventory mode (0 one tag, 1 continuous, 2 each tag once, 3 each tag once, continuous).
    /// Answers start with the command byte; a failed command answers with its command byte | 0x80,
    /// a frame with a wrong checksum with FF. Any frame received during a continuous inventory ends it (answer 9C).
    /// </summary>
    internal class HexFrameReader : ReaderSession
    {
        readonly RfidReaderSim _device;
        readonly Dictionary<byte, byte> _registers = new Dictionary<byte, byte>();

        public HexFrameReader(RfidReaderSim device, Stream stream) : base(stream, "\r\n") { _device = device; }

        void Answer(string hex) => Reply(hex + Crc.Frame(hex));

        protected override void Handle(string frame)
        {
            if (Continuous) { StopContinuous(); Answer("9C"); return; }
            if (frame.Length < 6 || !Hex.IsHex(frame) || frame.Length % 2 != 0
                || Crc.Frame(frame.Substring(0, frame.Length - 4)) != frame.Substring(frame.Length - 4)) { Answer("FF"); return; }
            string body = frame.Substring(0, frame.Length - 4);
            byte control = Hex.Bytes(body.Substring(0, 2))[0];
            if (body.Length == 2) { Answer(control == 0x9C ? "9C" : "FF"); return; }
            string cmd = body.Substring(2, 2), args = body.Substring(4);
            string failed = (Hex.Bytes(cmd)[0] | 0x80).ToString("X2");
            switch (cmd)
            {
                case "21":
                    Answer("21" + _device.Serial);
                    break;
                case "42":
                    // write registers: address, count, values
                    var w = Hex.Bytes(args);
                    if (w.Length < 2 || w.Length != 2 + w[1]) { Answer(failed); break; }
                    for (int i = 0; i < w[1]; i++) _registers[(byte)(w[0] + i)] = w[2 + i];
                    Answer("42");
                    break;
                case "22":
                    var r = Hex.Bytes(args);
                    if (r.Length != 2) { Answer(failed); break; }
                    string values = "";
                    for (int i = 0; i < r[1]; i++) values += (_registers.TryGetValue((byte)(r[0] + i), out byte v) ? v : (byte)0).ToString("X2");
                    Answer("22" + values);
                    break;
                case "14":
                    Inventory(control, args);
                    break;
                case "24":
                case "44":
                    TagMemory(control, cmd, args, failed);
                    break;
                default:
                    Answer(failed);
                    break;
            }
        }

        void Inventory(byte control, string args)
        {
            if (args.Length < 2) { Answer("94"); return; }
            byte type = Hex.Bytes(args.Substring(0, 2))[0];
            bool withAfi = (control & 0x10) != 0;
            byte afi = withAfi && args.Length >= 4 ? Hex.Bytes(args.Substring(2, 2))[0] : (byte)0;
            List<HfTag> Found() => _device.HfTags.Where(t => (type == 0 || t.TypeCode == type) && (afi == 0 || t.Afi == afi)).ToList();
            string Line(HfTag t) => "14" + (type == 0 ? t.TypeCode.ToString("X2") : "") + t.Uid;
            switch (control & 0x03)
            {
                case 0:
                    var first = Found().FirstOrDefault();
                    Answer(first == null ? "94" : Line(first));
                    break;
                case 1:
                    Answer("1C");
                    StartContinuous(() => { foreach (var t in Found()) Answer(Line(t)); return true; });
                    break;
                case 2:
                    foreach (var t in Found()) Answer(Line(t));
                    Answer("94");
                    break;
                default:
                    Answer("1C");
                    var reported = new HashSet<string>();
                    StartContinuous(() => { foreach (var t in Found().Where(t => reported.Add(t.Uid))) Answer(Line(t)); return true; });
                    break;
            }
        }

        /// <summary>24: read blocks (type, UID, first block, count); 44: write blocks (type, UID, block, count, data) or, with 0x04, lock them.</summary>
        void TagMemory(byte control, string cmd, string args, string failed)
        {
            byte type = args.Length >= 2 ? Hex.Bytes(args.Substring(0, 2))[0] : (byte)0xFF;
            string rest = args.Length >= 2 ? args.Substring(2) : "";
            var tag = (control & 0x40) == 0 ? null
                : _device.HfTags.FirstOrDefault(t => rest.StartsWith(t.Uid) && (type == 0 || t.TypeCode == type));
            if (tag == null || rest.Length < tag.Uid.Length + 4) { Answer(failed); return; }
            var p = Hex.Bytes(rest.Substring(tag.Uid.Length, 4));
            int block = p[0], count = p[1];
            string data = rest.Substring(tag.Uid.Length + 4);
            if (count < 1 || block + count > tag.Blocks.Length) { Answer(failed); return; }
            if (cmd == "24")
            {
                string read = "";
                for (int i = 0; i < count; i++) read += Hex.Of(tag.Blocks[block + i]);
                Answer("24" + read);
                return;
            }
            bool lockBlocks = (control & 0x04) != 0;
            if ((lockBlocks ? data.Length != 0 : data.Length != count * tag.BlockSize * 2)
                || Enumerable.Range(block, count).Any(i => tag.Locked[i])) { Answer(failed); return; }
            for (int i = 0; i < count; i++)
            {
                if (lockBlocks) tag.Locked[block + i] = true;
                else tag.Blocks[block + i] = Hex.Bytes(data.Substring(i * tag.BlockSize * 2, tag.BlockSize * 2));
            }
            Answer("44");
        }
    }
}
