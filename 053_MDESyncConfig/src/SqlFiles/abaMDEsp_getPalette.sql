IF OBJECT_ID('abaMDEsp_getPalette') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getPalette
GO
-- A scanned pallet (NVE) read live from the server: the pallet rows of every document year with their load carrier,
-- then its lines, the lines' batches with their best-before date and the lines' serial numbers (the four tables the
-- device reads from its own database offline).
CREATE PROCEDURE abaMDEsp_getPalette @Mandant smallint, @VE bigint
AS
BEGIN
    SELECT p.Mandant, p.Versandeinheit, p.Belegjahr, p.PalID, p.Herstellungsdatum, p.IstFreigegeben, p.FreigabeStatus, p.Nettogewicht,
        p.Bruttogewicht, p.Sperrgrund, p.ZielLagerplatzID, p.IstAnbruchPalette, p.IstScanVerarbeitet, p.IstGeloescht, p.IstInBestand,
        p.LagerplatzID, p.Aktiv, p.AktuelleInventurBelegID, p.ProdAuftragNr, l.Ladungstraeger, p.VaterVersandeinheit, p.VaterBelegjahr
    FROM abaPaletten p
    LEFT JOIN abaPalettenLadungstraeger l ON l.Mandant = p.Mandant AND l.Versandeinheit = p.Versandeinheit AND l.BelegJahr = p.Belegjahr
    WHERE p.Mandant = @Mandant AND p.Versandeinheit = @VE
    SELECT Mandant, Versandeinheit, Belegjahr, StID, ReferenzStID, StuecklistenTyp, StuecklistenAndruck, Artikelnummer, AuspraegungID,
        Bezeichnung1, Bezeichnung2, MengeBasis, MengeBasisEinheit, MengeBasisNKS, MengeHandelseinheiten, MEHandelseinheit,
        MengeartHandelseinheit, MengeHandelseinheitUmrechnung, MengeVKNKS, MengeEKNKS, MengeLagerNKS, MengeVPNKS, ReferenzBelPosStID,
        MengeVKUmrechnung, MengeEKUmrechnung, MengeVPUmrechnung, MengeLagerUmrechnung
    FROM abaPalettenPos WHERE Mandant = @Mandant AND Versandeinheit = @VE
    ORDER BY Belegjahr, ReferenzBelPosStID
    SELECT c.Mandant, c.Versandeinheit, c.Belegjahr, c.StID, pp.Artikelnummer, c.Charge, ch.Verfallsdatum, c.Menge
    FROM abaPalettenPosChargen c
    LEFT JOIN abaPalettenPos pp ON pp.Mandant = c.Mandant AND pp.Versandeinheit = c.Versandeinheit AND pp.Belegjahr = c.Belegjahr AND pp.StID = c.StID
    LEFT JOIN KHKChargen ch ON ch.Mandant = c.Mandant AND ch.Artikel = pp.Artikelnummer AND ch.AuspraegungID = pp.AuspraegungID AND ch.Charge = c.Charge
    WHERE c.Mandant = @Mandant AND c.Versandeinheit = @VE
    SELECT Mandant, Versandeinheit, BelegJahr, StID, Seriennummer
    FROM abaPalettenPosSerienNr WHERE Mandant = @Mandant AND Versandeinheit = @VE
END
GO
