IF OBJECT_ID('abaMDEsp_getVaterPalettenBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getVaterPalettenBestand
GO
-- Stock of an article on the active pallets in stock per bin and parent pallet (Versandeinheit: the parent's NVE, NULL for a
-- pallet without parent), with the bin's short name, in the given quantity kind, as the device's stock dialog lists it.
CREATE PROCEDURE abaMDEsp_getVaterPalettenBestand @artikelnummer nvarchar(50), @mandant smallint, @mengeArt smallint, @auspraegungID int
AS
BEGIN
    SELECT p.LagerplatzID, p.VaterVersandeinheit AS Versandeinheit, l.Kurzbezeichnung, CONVERT(decimal(21,6), SUM(pp.Menge)) AS Menge
    FROM abaPaletten p
    JOIN abaPalettenPos pp ON pp.Mandant = p.Mandant AND pp.Versandeinheit = p.Versandeinheit AND pp.Belegjahr = p.Belegjahr
    LEFT JOIN KHKLagerplaetze l ON l.Mandant = p.Mandant AND l.PlatzID = p.LagerplatzID
    WHERE p.Mandant = @mandant AND p.Aktiv = -1 AND p.IstInBestand = -1 AND pp.Artikelnummer = @artikelnummer
      AND pp.AuspraegungID = @auspraegungID AND pp.Mengeart = @mengeArt
    GROUP BY p.LagerplatzID, p.VaterVersandeinheit, l.Kurzbezeichnung
    ORDER BY p.LagerplatzID
END
GO
