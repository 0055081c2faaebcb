using System;
using System.Collections.Generic;
using System.Linq;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// An MDE document (abaMdeBelege) with its positions; positions of a parts list hang under their
    /// main position (Unterpositionen).
    /// </summary>
    public class MdeBeleg
    {
        public short Mandant { get; set; }
        public string MachineID { get; set; }
        public int SessionID { get; set; }
        public long MdeBelID { get; set; }
        public string MdeBelegKennzeichen { get; set; }
        public string MdeBelegart { get; set; }
        public string BelegKennzeichen { get; set; }
        public string Belegart { get; set; }
        public string Empfaenger { get; set; }
        public DateTime? Belegdatum { get; set; }
        public short Belegjahr { get; set; }
        public string MdeErfasser { get; set; }
        public string Referenznummer { get; set; }
        public long? ReferenzBelID { get; set; }
        public string Matchcode { get; set; }
        public string Memo { get; set; }
        public short IstSollBeleg { get; set; }
        public short IstVerarbeitet { get; set; }
        public short SperrStatus { get; set; }
        public string InBearbeitung { get; set; }
        public int AnzahlPositionen { get; set; }

        public List<MdeBelegPosition> Positionen { get; set; } = new List<MdeBelegPosition>();

        /// <summary>
        /// Every position of the document, each followed by its sub-positions (depth first).
        /// </summary>
        public IEnumerable<MdeBelegPosition> PositionenFlattern()
        {
            return Positionen.SelectMany(p => p.Flattern());
        }
    }
}
