using System;
using System.Linq;
using System.Text;
using System.Globalization;

namespace UHFdevices
{
    /// <summary>
    /// Offers methods to convert ASCII strings to their hexadecimal representation and vice versa
    /// </summary>
    public class AlroTorStringConverter
    {
        /// <summary>Constructor of the AlroTorStringConverter class</summary>
        public AlroTorStringConverter()
        {

        }

        /// <summary>converts an string from ASCII to a hexadecimal representation</summary>
        /// <param name="ASCIIstring">the String to be converted</param>
        public string StringToHexstring(string ASCIIstring)
        {
            Byte[] ASCIIBytes = new Byte[ASCIIstring.Length];
            // Non-ASCII characters become '?' (0x3F); one byte per char, so "AB" gives "4142".
            int padChars = ASCIIEncoding.ASCII.GetBytes(ASCIIstring, 0, ASCIIstring.Length, ASCIIBytes, 0);

            StringBuilder hexstring = new StringBuilder();
            for (int i = 0; i < ASCIIstring.Length; i++)
            {
                hexstring.Append(ASCIIBytes[i].ToString("X2"));
            }
            return hexstring.ToString();
        }

        /// <summary>converts an string from hexadecimal to a ASCII representation</summary>
        /// <param name="Hexstring">the String to be converted</param>
        public string HexstringToString(string Hexstring)
        {
            StringBuilder sb = new StringBuilder();
            Byte[] bText = new Byte[1];
            // Works on pairs of digits; an odd trailing digit is dropped, so "414" gives "A".
            // Non-hex pairs throw FormatException.
            for (int i = 0; i < (Hexstring.Length / 2); i++)
            {
                bText[0] = byte.Parse(Hexstring.Substring(i * 2, 2), System.Globalization.NumberStyles.HexNumber);
                sb.Append(ASCIIEncoding.ASCII.GetString(bText));
            }
            return sb.ToString();

        }

    }
}
