/*
 * Holds one position's values as public mutable fields with no behaviour, so any caller can read
 * or change them directly.
 */
using System;

namespace belnetor.MDE.Device.App
{
    public class PositionVector
    {
        public int ID;
        public int MdeBelPosID;
        public int ReferenzBelPosID;

        public int AuspraegungID;

        public decimal SollMenge;
        public decimal SollMengeBasis;

        public decimal IstMenge;
        public decimal IstMengeBasis;

        /// <summary>
        /// Strings start as empty rather than null, so callers can use them before assignment; the
        /// two other string fields do the same.
        /// </summary>
        public String Artikelnummer = string.Empty;
        public String Mengeneinheit = string.Empty;

        public Int16 Mengeart;
        public decimal Einzelpreis;
        public decimal Umrechnung;

        public int FarbeID;

        public int ReferenzBelID;
        public String Referenznummer = string.Empty;
        public String ReferenzTyp = string.Empty;
        public int StuecklistenTyp;
        public int MdeBelPosStID;
        public decimal MengeVerarbeitet;

    }
}
