/*
 * Gives the message numbers the app refers to readable constant names, and adds two- and
 * three-text overloads of ZeigeMeldung that forward to its array overload.
 */
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    public partial class Messages
    {
        /// <summary>Message numbers (abaSysMessages, rows in 053's abaSync_Texte.sql) the app names.</summary>
        public static class MessagesEnum
        {
            /// <summary>
            /// Values run consecutively from 5800 to 5810 and must stay unique, since two names
            /// sharing one number would show the same message.
            /// </summary>
            public const int Mengenbestaetigung_keine_Null_erlaubt = 5800;
            public const int Sicherheitsabfrage_10_mio = 5801;
            public const int ean_anlegen_ja_nein2 = 5802;
            public const int fehler_schreiben_publisher = 5803;
            public const int max_menge_mit_obergrenze = 5804;
            public const int max_menge_mit_untergrenze = 5805;
            public const int maximum_belegart_ueberschritten = 5806;
            public const int mischpalette_nur_palletenmenge_vetxabel = 5807;
            public const int suche_artikel = 5808;
            public const int wollen_sie_menge_als_menge_nehmen_abweichung = 5809;
            public const int wollen_sie_platzid_als_menge_nehmen = 5810;
        }

        /// <summary>
        /// Packs the texts into an array in argument order, so Replace1 becomes element 0, and
        /// returns that overload's result.
        /// </summary>
        public static DialogResult ZeigeMeldung(int MessageID, string Replace1, string Replace2)
        {
            return ZeigeMeldung(MessageID, new string[] { Replace1, Replace2 });
        }

        /// <summary>
        /// Same as the two-text overload, with Replace3 as element 2.
        /// </summary>
        public static DialogResult ZeigeMeldung(int MessageID, string Replace1, string Replace2, string Replace3)
        {
            return ZeigeMeldung(MessageID, new string[] { Replace1, Replace2, Replace3 });
        }
    }
}
