-- Serial numbers of an article (variant) in stock on one bin, as abaMDEsp_getSeriennummernBestand lists them.
IF OBJECT_ID('abaMDEsp_getSeriennummernLagerBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getSeriennummernLagerBestand
GO
CREATE PROCEDURE abaMDEsp_getSeriennummernLagerBestand @Mandant smallint, @Artikelnummer varchar(20), @AuspraegungID int, @LagerPlatzID int
AS
BEGIN
    EXEC abaMDEsp_getSeriennummernBestand @Mandant, @Artikelnummer, @AuspraegungID, @LagerPlatzID
END
GO
