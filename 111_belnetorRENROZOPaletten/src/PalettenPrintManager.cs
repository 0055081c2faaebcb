using System;
using System.Collections.Generic;
using Dapper;
using Sagede.OfficeLine.Engine;

namespace belnetor.RENROZO.Paletten
{
    /// <summary>
    /// Pallet label print: the print jobs (abaPalettenDruck) of the pallets added, printed by Print,
    /// which stamps the pallets' print date.
    /// </summary>
    public class PalettenPrintManager
    {
        readonly List<PaletteItem> _paletten = new List<PaletteItem>();
        readonly List<int> _druckIds = new List<int>();

        public bool Sofort { get; private set; }

        public void AddPaletten(Mandant man, List<PaletteItem> paletten, bool sofort)
        {
            _paletten.AddRange(paletten);
            Sofort = sofort;
        }

        /// <summary>
        /// Writes one print job per pallet.
        /// </summary>
        public void Execute(Mandant man, string mitarbeiternummer)
        {
            var con = man.MainDevice.GenericConnection;
            foreach (var pal in _paletten)
                _druckIds.Add(con.Connection.ExecuteScalar<int>("insert into abaPalettenDruck (Mandant, PalID, Mitarbeiternummer, Erstellt) values (@Mandant, @PalID, @mitarbeiternummer, @now); select convert(int, SCOPE_IDENTITY())",
                    new { Mandant = man.Id, pal.PalID, mitarbeiternummer, now = DateTime.Now }, con.Transaction));
        }

        /// <summary>
        /// Prints the jobs (the preview prints nothing).
        /// </summary>
        public void Print(Mandant man, bool vorschau)
        {
            if (vorschau) return;
            var con = man.MainDevice.GenericConnection;
            var now = DateTime.Now;
            foreach (var id in _druckIds)
                con.Connection.Execute("update abaPalettenDruck set Gedruckt = @now where Mandant = @Mandant and DruckID = @id; update abaPaletten set GedrucktDatum = @now where Mandant = @Mandant and PalID = (select PalID from abaPalettenDruck where Mandant = @Mandant and DruckID = @id)",
                    new { now, Mandant = man.Id, id }, con.Transaction);
            foreach (var pal in _paletten) pal.GedrucktDatum = now;
        }
    }
}
