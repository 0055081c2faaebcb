-- Batch stock of an article (variant) on one bin, with the same two result sets as abaMDEsp_getChargenBestand.
IF OBJECT_ID('abaMDEsp_getChargenLagerBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getChargenLagerBestand
GO
CREATE PROCEDURE abaMDEsp_getChargenLagerBestand @Mandant smallint, @Artikelnummer varchar(20), @AuspraegungID int, @LagerPlatzID int
AS
BEGIN
    EXEC abaMDEsp_getChargenBestand @Mandant, @Artikelnummer, @AuspraegungID, @LagerPlatzID
END
GO
