// Stand-in for the RFID reader hardware (054 ZensaLix, 055 UHFdevices): the checksums the readers and tags use.
using System;
using System.Text;

namespace RfidReaderSimulator
{
    internal static class Crc
    {
        static ushort Reflected(byte[] data, ushort init)
        {
            ushort crc = init;
            foreach (byte b in data)
            {
                crc ^= b;
                for (int i = 0; i < 8; i++)
                    crc = (ushort)((crc & 1) != 0 ? (crc >> 1) ^ 0x8408 : crc >> 1);
            }
            return crc;
        }

        /// <summary>Checksum of the hex frame protocol: over the frame's bytes, start 0x0000.</summary>
        public static string Frame(string hex) => Reflected(Hex.Bytes(hex), 0).ToString("X4");

        /// <summary>Checksum of the text protocol: over the ASCII text including its trailing blank, start 0xFFFF.</summary>
        public static string Text(string text) => Reflected(Encoding.ASCII.GetBytes(text), 0xFFFF).ToString("X4");

        /// <summary>ISO 15693 air checksum, as the two bytes a tag sends after its reply (low byte first).</summary>
        public static byte[] Iso15693(byte[] data)
        {
            ushort crc = (ushort)~Reflected(data, 0xFFFF);
            return new[] { (byte)crc, (byte)(crc >> 8) };
        }

        /// <summary>EPC Gen2 StoredCRC over PC and EPC words (CRC-16/CCITT, start 0xFFFF, inverted).</summary>
        public static ushort Gen2(ushort[] words, int from, int count)
        {
            ushort crc = 0xFFFF;
            for (int w = from; w < from + count; w++)
                for (int bit = 15; bit >= 0; bit--)
                {
                    bool top = ((crc >> 15) & 1) != (((words[w] >> bit) & 1));
                    crc = (ushort)(crc << 1);
                    if (top) crc ^= 0x1021;
                }
            return (ushort)~crc;
        }
    }

    internal static class Hex
    {
        public static byte[] Bytes(string hex)
        {
            if (hex.Length % 2 != 0) throw new FormatException("odd number of hex digits");
            var b = new byte[hex.Length / 2];
            for (int i = 0; i < b.Length; i++) b[i] = Convert.ToByte(hex.Substring(i * 2, 2), 16);
            return b;
        }

        public static string Of(byte[] b) => BitConverter.ToString(b).Replace("-", "");

        public static bool IsHex(string s)
        {
            foreach (char c in s) if (!Uri.IsHexDigit(c)) return false;
            return s.Length > 0;
        }
    }
}
