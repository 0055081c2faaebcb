-- Resource list of an article for direct production on the device: its bill of materials, level by level
-- (@Ebene is the article's own level: its components are on the next level, theirs on the one below, ...), one row per component
-- (BelPosID numbers the rows) with its quantity per one unit of its parent, stock unit and conversion factor,
-- the decimals of the quantity and the component's default bin. @Belegart is the device's document type code.
IF OBJECT_ID('abaMdeGetRessourcenliste') IS NOT NULL
    DROP FUNCTION abaMdeGetRessourcenliste
GO
CREATE FUNCTION abaMdeGetRessourcenliste (@Mandant smallint, @Artikelnummer varchar(20), @AuspraegungID int, @Ebene int, @Belegart nvarchar(50))
RETURNS TABLE
AS
RETURN
    WITH r (Ebene, Artikelnummer, AuspraegungID, Ressourcenummer, AuspraegungIDRessource, Menge, Sortierung) AS (
        SELECT @Ebene + 1, s.Stueckliste, @AuspraegungID, s.Element, s.AuspraegungID, s.Menge, s.Sortierung
        FROM KHKArtikelStueckliste s
        WHERE s.Mandant = @Mandant AND s.Stueckliste = @Artikelnummer
        UNION ALL
        SELECT r.Ebene + 1, s.Stueckliste, r.AuspraegungIDRessource, s.Element, s.AuspraegungID, s.Menge, s.Sortierung
        FROM KHKArtikelStueckliste s
        JOIN r ON s.Stueckliste = r.Ressourcenummer
        WHERE s.Mandant = @Mandant
    )
    SELECT CONVERT(smallint, @Mandant) AS Mandant, r.Ebene,
        CONVERT(int, ROW_NUMBER() OVER (ORDER BY r.Ebene, r.Artikelnummer, r.Sortierung, r.Ressourcenummer)) AS BelPosID,
        r.Artikelnummer, r.AuspraegungID, r.Ressourcenummer, r.AuspraegungIDRessource, a.Matchcode,
        CONVERT(float, r.Menge) AS MengePro1Dbl, CONVERT(smallint, 6) AS MengeNKS,
        CONVERT(decimal(21, 6), ISNULL(me.Umrechnungsfaktor, 1)) AS Umrechnungsfaktor, a.Lagermengeneinheit, a.PlatzID
    FROM r
    LEFT JOIN KHKArtikel a ON a.Mandant = @Mandant AND a.Artikelnummer = r.Ressourcenummer
    LEFT JOIN KHKArtikelMengeneinheiten me ON me.Mandant = @Mandant AND me.Artikelnummer = r.Ressourcenummer AND me.Mengeneinheit = a.Lagermengeneinheit
GO
