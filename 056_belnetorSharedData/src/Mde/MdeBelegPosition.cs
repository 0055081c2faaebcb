/*
 * One MDE document position with its references and its nested sub-positions. Flattern walks this
 * tree recursively, and MdeBeleg.PositionenFlattern calls it for each top-level position to list
 * every position in document order.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// A position of an MDE document (abaMdeBelegePositionen) with its references to the target
    /// document's positions; a position whose MdeBelPosStID names another position is a sub-position
    /// of that one.
    /// </summary>
    public class MdeBelegPosition
    {
        public MdeBeleg Parent { get; set; }

        public short Mandant { get; set; }
        public string MachineID { get; set; }
        public int SessionID { get; set; }
        public long MdeBelID { get; set; }
        public int MdeBelPosID { get; set; }
        public int PosIndex { get; set; }
        public int? MdeBelPosStID { get; set; }
        public string Artikelnummer { get; set; }
        public int AuspraegungID { get; set; }
        public string Bezeichnung1 { get; set; }
        public string Bezeichnung2 { get; set; }
        public string EANNummer { get; set; }
        public decimal Menge { get; set; }
        public decimal MengeBasis { get; set; }
        public string Mengeneinheit { get; set; }
        public short MengeArt { get; set; }
        public int LagerplatzID { get; set; }
        public int? SollbelegBelPosId { get; set; }
        public short PosType { get; set; }

        public List<MdeBelegPositionReferenz> Referenzen { get; set; } = new List<MdeBelegPositionReferenz>();
        public List<MdeBelegPosition> Unterpositionen { get; set; } = new List<MdeBelegPosition>();

        internal IEnumerable<MdeBelegPosition> Flattern()
        {
            // Pre-order walk: a position A with sub-positions B (which holds C) and D yields A, B,
            // C, D. The sequence is lazy, so it reflects Unterpositionen as they are when
            // enumerated, and each nesting level adds one recursion depth.
            return new[] { this }.Concat(Unterpositionen.SelectMany(p => p.Flattern()));
        }
    }
}
