-- Procedures and functions of the MDE database that the handheld app 051 calls on the server.
IF OBJECT_ID('abaMDEsp_GetTan') IS NOT NULL
    DROP PROCEDURE abaMDEsp_GetTan
GO
-- The server's counter of @table for the device: the device goes on above it after a rebuild of its database.
CREATE PROCEDURE abaMDEsp_GetTan @table nvarchar(128), @machineID nvarchar(50)
AS
BEGIN
    SELECT ISNULL(MAX(Tan), 0) AS TAN FROM abaMdeTan WHERE Tabelle = @table AND MachineID = @machineID
END
GO
IF OBJECT_ID('abaMDEsp_GetAktuelleGeschaeftsjahr') IS NOT NULL
    DROP PROCEDURE abaMDEsp_GetAktuelleGeschaeftsjahr
GO
-- The company's current business year (the calendar year of today).
CREATE PROCEDURE abaMDEsp_GetAktuelleGeschaeftsjahr @Mandant smallint
AS
BEGIN
    SELECT CONVERT(smallint, YEAR(GETDATE())) AS Geschaeftsjahr
END
GO
IF OBJECT_ID('abaMDEsp_entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege') IS NOT NULL
    DROP PROCEDURE abaMDEsp_entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege
GO
-- Scanned quantities the device noted for documents it never saved are dropped.
CREATE PROCEDURE abaMDEsp_entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege @Mandant smallint, @MachineID nvarchar(50)
AS
BEGIN
    DELETE FROM abaTmpMDEGescanntePositionen
    WHERE Mandant = @Mandant AND MachineID = @MachineID
      AND NOT EXISTS (SELECT * FROM abaMdeBelege b WHERE b.Mandant = abaTmpMDEGescanntePositionen.Mandant
                      AND b.MachineID = abaTmpMDEGescanntePositionen.MachineID AND b.MdeBelID = abaTmpMDEGescanntePositionen.MdeBelID)
END
GO
IF OBJECT_ID('abaMDEsp_getArtikelByEAN') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getArtikelByEAN
GO
-- The article (with its variant) of an EAN number: the variants' EAN or a further EAN of abaArtikelEAN; then the articles' variants.
CREATE PROCEDURE abaMDEsp_getArtikelByEAN @Mandant smallint, @EANNummer nvarchar(50)
AS
BEGIN
    SELECT a.*, v.AuspraegungID FROM KHKArtikel a
        JOIN KHKArtikelVarianten v ON v.Mandant = a.Mandant AND v.Artikelnummer = a.Artikelnummer
        WHERE a.Mandant = @Mandant AND v.EANNummer = @EANNummer
    UNION ALL
    SELECT a.*, e.AuspraegungID FROM KHKArtikel a
        JOIN abaArtikelEAN e ON e.Mandant = a.Mandant AND e.Artikel = a.Artikelnummer
        WHERE a.Mandant = @Mandant AND e.EANNummer = @EANNummer
    -- second result: the variants of the articles found
    SELECT v.* FROM KHKArtikelVarianten v WHERE v.Mandant = @Mandant AND v.Artikelnummer IN (SELECT x.Artikelnummer FROM KHKArtikelVarianten x WHERE x.Mandant = @Mandant AND x.EANNummer = @EANNummer UNION SELECT e.Artikel FROM abaArtikelEAN e WHERE e.Mandant = @Mandant AND e.EANNummer = @EANNummer)
END
GO
IF OBJECT_ID('abaMDEsp_getArtikelByArtikelnummer') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getArtikelByArtikelnummer
GO
CREATE PROCEDURE abaMDEsp_getArtikelByArtikelnummer @Mandant smallint, @Artikelnummer nvarchar(50)
AS
BEGIN
    SELECT a.*, 0 AS AuspraegungID FROM KHKArtikel a WHERE a.Mandant = @Mandant AND a.Artikelnummer = @Artikelnummer
    -- second result: the variants of the articles found
    SELECT v.* FROM KHKArtikelVarianten v WHERE v.Mandant = @Mandant AND v.Artikelnummer IN (@Artikelnummer)
END
GO
IF OBJECT_ID('abaMDEsp_getArtikelByMatchcode') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getArtikelByMatchcode
GO
-- @Matchcode comes with its wildcard (prefix search).
CREATE PROCEDURE abaMDEsp_getArtikelByMatchcode @Mandant smallint, @Matchcode nvarchar(50)
AS
BEGIN
    SELECT a.*, 0 AS AuspraegungID FROM KHKArtikel a WHERE a.Mandant = @Mandant AND a.Matchcode LIKE @Matchcode ORDER BY a.Artikelnummer
    -- second result: the variants of the articles found
    SELECT v.* FROM KHKArtikelVarianten v WHERE v.Mandant = @Mandant AND v.Artikelnummer IN (SELECT m.Artikelnummer FROM KHKArtikel m WHERE m.Mandant = @Mandant AND m.Matchcode LIKE @Matchcode)
END
GO
IF OBJECT_ID('abaMDEsp_getPalettenBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getPalettenBestand
GO
-- Stock of an article on the active pallets in stock, per bin (LagerplatzID, its Kurzbezeichnung, Menge as the
-- device's stock dialog lists them) in the given quantity kind.
CREATE PROCEDURE abaMDEsp_getPalettenBestand @artikelnummer nvarchar(50), @mandant smallint, @mengeArt smallint, @auspraegungID int
AS
BEGIN
    SELECT p.LagerplatzID, l.Kurzbezeichnung, CONVERT(decimal(21,6), SUM(pp.Menge)) AS Menge
    FROM abaPaletten p
    JOIN abaPalettenPos pp ON pp.Mandant = p.Mandant AND pp.Versandeinheit = p.Versandeinheit AND pp.Belegjahr = p.Belegjahr
    LEFT JOIN KHKLagerplaetze l ON l.Mandant = p.Mandant AND l.PlatzID = p.LagerplatzID
    WHERE p.Mandant = @mandant AND p.Aktiv = -1 AND p.IstInBestand = -1 AND pp.Artikelnummer = @artikelnummer
      AND pp.AuspraegungID = @auspraegungID AND pp.Mengeart = @mengeArt
    GROUP BY p.LagerplatzID, l.Kurzbezeichnung
    ORDER BY p.LagerplatzID
END
GO
IF OBJECT_ID('abaMDEsp_setBelegLivePosiIndex') IS NOT NULL
    DROP PROCEDURE abaMDEsp_setBelegLivePosiIndex
GO
-- A position saved live is numbered after the positions the document already holds on the server.
CREATE PROCEDURE abaMDEsp_setBelegLivePosiIndex @Mandant smallint, @MachineID nvarchar(50), @SessionID int, @MdeBelID bigint, @MdeBelPosID int
AS
BEGIN
    DECLARE @index int
    SELECT @index = COUNT(*) FROM abaMdeBelegePositionen
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND MdeBelPosID <> @MdeBelPosID
    UPDATE abaMdeBelegePositionen SET PosIndex = @index
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND MdeBelPosID = @MdeBelPosID
END
GO
IF OBJECT_ID('abaMDEsp_SaveGescanntePositionen') IS NOT NULL
    DROP PROCEDURE abaMDEsp_SaveGescanntePositionen
GO
-- The quantity a device has scanned for a position (read by other devices working on the same target document).
CREATE PROCEDURE abaMDEsp_SaveGescanntePositionen @Mandant smallint, @MachineID nvarchar(50), @MdeBelID bigint, @MdeBelPosID int,
    @Artikelnummer nvarchar(50), @MengeBasis money, @LagerPlatzId int, @SollBelegMachineId nvarchar(50), @SollBelegMdeBelId bigint,
    @SollBelegMdeBelPosId int, @Versandeinheit bigint, @Belegjahr smallint, @Charge nvarchar(50), @MdeBelegKennzeichen nvarchar(50),
    @Bestandswirkung smallint, @IstLagerUmbuchung smallint, @AuspraegungID int, @StID int
AS
BEGIN
    IF EXISTS (SELECT * FROM abaTmpMDEGescanntePositionen WHERE Mandant = @Mandant AND MachineID = @MachineID AND MdeBelID = @MdeBelID AND MdeBelPosID = @MdeBelPosID)
        UPDATE abaTmpMDEGescanntePositionen SET Artikelnummer = @Artikelnummer, MengeBasis = @MengeBasis, LagerPlatzId = @LagerPlatzId,
            SollBelegMachineId = @SollBelegMachineId, SollBelegMdeBelId = @SollBelegMdeBelId, SollBelegMdeBelPosId = @SollBelegMdeBelPosId,
            Versandeinheit = @Versandeinheit, Belegjahr = @Belegjahr, Charge = @Charge, MdeBelegKennzeichen = @MdeBelegKennzeichen,
            Bestandswirkung = @Bestandswirkung, IstLagerUmbuchung = @IstLagerUmbuchung, AuspraegungID = @AuspraegungID, StID = @StID
        WHERE Mandant = @Mandant AND MachineID = @MachineID AND MdeBelID = @MdeBelID AND MdeBelPosID = @MdeBelPosID
    ELSE
        INSERT INTO abaTmpMDEGescanntePositionen (Mandant, MachineID, MdeBelID, MdeBelPosID, Artikelnummer, MengeBasis, LagerPlatzId,
            SollBelegMachineId, SollBelegMdeBelId, SollBelegMdeBelPosId, Versandeinheit, Belegjahr, Charge, MdeBelegKennzeichen,
            Bestandswirkung, IstLagerUmbuchung, AuspraegungID, StID)
        VALUES (@Mandant, @MachineID, @MdeBelID, @MdeBelPosID, @Artikelnummer, @MengeBasis, @LagerPlatzId, @SollBelegMachineId,
            @SollBelegMdeBelId, @SollBelegMdeBelPosId, @Versandeinheit, @Belegjahr, @Charge, @MdeBelegKennzeichen, @Bestandswirkung,
            @IstLagerUmbuchung, @AuspraegungID, @StID)
END
GO
IF OBJECT_ID('abaMDEsp_InsertCharge') IS NOT NULL
    DROP PROCEDURE abaMDEsp_InsertCharge
GO
-- A batch the device created (replayed from its DML file): added to the article's batches with its best-before date
-- unless the article already has it (the host's batch table keeps no external batch number).
CREATE PROCEDURE abaMDEsp_InsertCharge @Mandant smallint, @Artikel nvarchar(50), @AuspraegungID int, @Charge nvarchar(50),
    @ChargeExtern nvarchar(50), @Verfallsdatum datetime
AS
BEGIN
    IF NOT EXISTS (SELECT * FROM KHKChargen WHERE Mandant = @Mandant AND Artikel = @Artikel AND AuspraegungID = @AuspraegungID AND Charge = @Charge)
        INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, Verfallsdatum) VALUES (@Mandant, @Artikel, @AuspraegungID, @Charge, @Verfallsdatum)
END
GO
