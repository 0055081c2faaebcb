-- Stock of an article (variant) on one bin, with the same three result sets as abaMDEsp_getArtikelBestand.
IF OBJECT_ID('abaMDEsp_getArtikelLagerBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getArtikelLagerBestand
GO
CREATE PROCEDURE abaMDEsp_getArtikelLagerBestand @Mandant smallint, @Artikelnummer varchar(20), @AuspraegungID int, @LagerPlatzID int
AS
BEGIN
    EXEC abaMDEsp_getArtikelBestand @Mandant, @Artikelnummer, @AuspraegungID, @LagerPlatzID
END
GO
