-- Batch stock of an article (variant) as the device's stock lookup lists it (bin, batch, quantity, best-before date,
-- release status), or on bin @LagerPlatzID only; then the order number at the main supplier.
-- The host keeps a batch's stock per batch (KHKChargen.Bestand): it is listed on the article's main bin.
IF OBJECT_ID('abaMDEsp_getChargenBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getChargenBestand
GO
CREATE PROCEDURE abaMDEsp_getChargenBestand @Mandant smallint, @Artikelnummer varchar(20), @AuspraegungID int, @LagerPlatzID int = 0
AS
BEGIN
    SELECT a.PlatzID, p.Kurzbezeichnung, c.Charge, c.Bestand AS Menge, c.Verfallsdatum, c.FreigabeStatus AS abaFreigabeStatus
    FROM KHKChargen c
    INNER JOIN KHKArtikel a ON a.Mandant = c.Mandant AND a.Artikelnummer = c.Artikel
    LEFT JOIN KHKLagerplaetze p ON p.Mandant = a.Mandant AND p.PlatzID = a.PlatzID
    WHERE c.Mandant = @Mandant AND c.Artikel = @Artikelnummer AND c.AuspraegungID = @AuspraegungID AND c.Bestand <> 0
      AND (@LagerPlatzID = 0 OR a.PlatzID = @LagerPlatzID)
    ORDER BY c.Verfallsdatum, c.Charge

    SELECT l.Lieferant, l.Bestellnummer
    FROM KHKArtikelLieferant l
    LEFT JOIN KHKArtikelVarianten v ON v.Mandant = l.Mandant AND v.Artikelnummer = l.Artikelnummer AND v.AuspraegungID = l.AuspraegungID
    WHERE l.Mandant = @Mandant AND l.Artikelnummer = @Artikelnummer AND l.AuspraegungID = @AuspraegungID
    ORDER BY CASE WHEN l.Lieferant = v.Hauptlieferant THEN 0 ELSE 1 END, l.Lieferant
END
GO
