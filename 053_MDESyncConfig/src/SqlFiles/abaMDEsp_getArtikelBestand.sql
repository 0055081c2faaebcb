-- Stock of an article (variant) on all bins (or on bin @LagerPlatzID), as the device's stock lookup (frmLagerBestand) lists it:
-- bins with stock, the order number at the main supplier, the variant's values.
IF OBJECT_ID('abaMDEsp_getArtikelBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getArtikelBestand
GO
CREATE PROCEDURE abaMDEsp_getArtikelBestand @Mandant smallint, @Artikelnummer varchar(20), @AuspraegungID int, @LagerPlatzID int = 0
AS
BEGIN
    SELECT b.PlatzID, p.Kurzbezeichnung, p.Lagerkennung, b.Bestand
    FROM KHKLagerplatzbestaende b
    LEFT JOIN KHKLagerplaetze p ON p.Mandant = b.Mandant AND p.PlatzID = b.PlatzID
    WHERE b.Mandant = @Mandant AND b.Artikelnummer = @Artikelnummer AND b.AuspraegungID = @AuspraegungID AND (@LagerPlatzID = 0 OR b.PlatzID = @LagerPlatzID) AND b.Bestand <> 0
    ORDER BY b.PlatzID

    SELECT l.Lieferant, l.Bestellnummer
    FROM KHKArtikelLieferant l
    LEFT JOIN KHKArtikelVarianten v ON v.Mandant = l.Mandant AND v.Artikelnummer = l.Artikelnummer AND v.AuspraegungID = l.AuspraegungID
    WHERE l.Mandant = @Mandant AND l.Artikelnummer = @Artikelnummer AND l.AuspraegungID = @AuspraegungID
    ORDER BY CASE WHEN l.Lieferant = v.Hauptlieferant THEN 0 ELSE 1 END, l.Lieferant

    SELECT AuspraegungID, Auspraegung1, Auspraegung2
    FROM KHKVariantenAuspraegungen
    WHERE Mandant = @Mandant AND AuspraegungID = @AuspraegungID AND @AuspraegungID <> 0
END
GO
