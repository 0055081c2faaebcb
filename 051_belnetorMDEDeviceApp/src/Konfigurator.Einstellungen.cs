namespace belnetor.MDE.Device.App
{
    public partial class Konfigurator
    {
        // Values of document type (Belegart) settings, as stored in the columns of abaMDEBelegarten.
        public enum EinstellungMengeAenderbarModus { Aenderbar = 0, PalettenMenge = 1, mitmengenbegrenzungnachoben = 2, mitmengenbegrenzungnachunten = 3 }
        public enum EinstellungChargenAnalysenModus { Keine = 0, BisherigeChargen = 1, NeueCharge = 2 }
        public enum EinstellungEtikettierung { KeinErstellen = 0 }
        public enum EinstellungArtikelZuLagerplatzModus { Artikel = 1, Palette = 2 }
    }
}
