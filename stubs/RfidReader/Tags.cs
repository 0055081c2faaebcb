// Stand-in for the RFID reader hardware (054 ZensaLix, 055 UHFdevices): the transponders lying in the simulated reader's field.
using System;
using System.Collections.Generic;

namespace RfidReaderSimulator
{
    /// <summary>An HF transponder (ISO 15693 and the other 13.56 MHz types of the hex frame protocol).</summary>
    public class HfTag
    {
        public string Uid;
        /// <summary>Type code of the hex frame protocol: 01 ISO 15693, 02 I-Code SL1, 03 Tag-it HF, 04 ISO 14443A, 06 PicoTag.</summary>
        public byte TypeCode;
        public int BlockSize;
        public byte[][] Blocks;
        public bool[] Locked;
        public byte Afi;
        public bool AfiLocked;
        internal bool Quiet;

        public HfTag(string uid, int blockSize = 4, int blockCount = 28, byte typeCode = 0x01)
        {
            Uid = uid.ToUpperInvariant();
            TypeCode = typeCode;
            BlockSize = blockSize;
            Blocks = new byte[blockCount][];
            for (int i = 0; i < blockCount; i++) Blocks[i] = new byte[blockSize];
            Locked = new bool[blockCount];
        }
    }

    /// <summary>An EPC Gen2 UHF transponder with its four memory banks (16-bit words).</summary>
    public class UhfTag
    {
        public readonly Dictionary<string, ushort[]> Banks = new Dictionary<string, ushort[]>();
        /// <summary>Lock action per bank (EPC, TID, USR, ACP, KLP): 0 open, 1 permanently open, 2 locked, 3 permanently locked.</summary>
        public readonly Dictionary<string, int> LockState = new Dictionary<string, int> { { "EPC", 0 }, { "TID", 0 }, { "USR", 0 }, { "ACP", 0 }, { "KLP", 0 } };
        public int Rssi = 60;
        public bool Killed;

        public UhfTag(string epc, string tid, int userWords = 32)
        {
            // EPC memory: StoredCRC, PC and room for a 256-bit EPC
            var e = new ushort[18];
            e[1] = (ushort)((epc.Length / 4) << 11);
            for (int i = 0; i < epc.Length / 4; i++) e[2 + i] = Convert.ToUInt16(epc.Substring(i * 4, 4), 16);
            Banks["EPC"] = e;
            var t = new ushort[tid.Length / 4];
            for (int i = 0; i < t.Length; i++) t[i] = Convert.ToUInt16(tid.Substring(i * 4, 4), 16);
            Banks["TID"] = t;
            Banks["USR"] = new ushort[userWords];
            Banks["RES"] = new ushort[4];
        }

        /// <summary>Words of a bank; the EPC bank's StoredCRC word is kept current over PC and EPC.</summary>
        public ushort[] Bank(string name)
        {
            var b = Banks[name];
            if (name == "EPC") b[0] = Crc.Gen2(b, 1, Math.Min(b.Length - 1, 1 + (b[1] >> 11)));
            return b;
        }

        /// <summary>The EPC as the tag backscatters it: as many words as the PC's length field gives.</summary>
        public string Epc
        {
            get
            {
                var b = Banks["EPC"];
                int n = Math.Min(b[1] >> 11, b.Length - 2);
                var s = new System.Text.StringBuilder();
                for (int i = 0; i < n; i++) s.Append(b[2 + i].ToString("X4"));
                return s.ToString();
            }
        }

        public uint Password(int word) => ((uint)Banks["RES"][word] << 16) | Banks["RES"][word + 1];
    }
}
