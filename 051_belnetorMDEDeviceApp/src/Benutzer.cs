using System;
using System.Text.RegularExpressions;


namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Klasse für den Benutzer
    /// </summary>
    class Benutzer 
    {
        #region IstBarcode prüft, ob barcode einen Benutzernamen hält
        /// <summary>
        /// Prüft, ob der übergebene Barcode Benutzername und Passwort enthält
        /// </summary>
        public static bool IstBarcode(string barcode)
        {
            bool bRück = false; // Rückgabe vorbelegen, anzeigen, ob es sich um erkannten Barcode handelt

            if (string.IsNullOrEmpty(barcode))
            {
                return false;
            }
            // Aus Sendungsgründen ist der Barcode in Base64 gewandelt und muss erst wieder dafür wieder verwendet werden
            string base64Barcode = Tools.FromBase64String(barcode);

            // Überprüfen, ob der Barcode bekannt ist
            if (base64Barcode != string.Empty && base64Barcode.IndexOf("}{")>0)
            {
                bRück = true;
            }            
            return bRück;
        }
        #endregion

        #region GetBenutzer liefert den Benutzernamen aus dem Barcode
        /// <summary>
        /// Benutzername aus dem übergebenen Barcode
        /// </summary>
        public static string GetBenutzer(string barcode)
        {
            string sRückTemp = string.Empty;
            // Aus Sendungsgründen ist der Barcode in Base64 gewandelt und muss erst wieder dafür wieder verwendet werden
            barcode = Tools.FromBase64String(barcode);
            Regex regulärerAusdruck =
                new Regex(@"^\{(?<user>[\w\.\-\/\\\s]+)\}\{(?<password>[\w\.\s]*)\}$");
            Match match = regulärerAusdruck.Match(barcode);
            if (match.Success)
            {
                sRückTemp = match.Groups["user"].ToString();
            }
            return sRückTemp;
        }
        #endregion

        #region GetPassword liefert das Passwort aus dem Barcode
        /// <summary>
        /// Passwort aus dem übergebenen Barcode
        /// </summary>
        public static string GetPassword(string barcode)
        {
            string sRückTemp = string.Empty;
            // Aus Sendungsgründen ist der Barcode in Base64 gewandelt und muss erst wieder dafür wieder verwendet werden
            barcode = Tools.FromBase64String(barcode);
            Regex regulärerAusdruck =
                new Regex(@"^\{(?<user>[\w\.\-\/\\\s]+)\}\{(?<password>[\w\.\s]*)\}$");
            Match match = regulärerAusdruck.Match(barcode);
            if (match.Success)
            {
                sRückTemp = match.Groups["password"].ToString();
            }
            return sRückTemp;
        }
        #endregion

    }

}
