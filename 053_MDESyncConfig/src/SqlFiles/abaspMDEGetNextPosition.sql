-- The next target position a device is proposed online (051 SollBeleg.mdeGetNextPosition): the first position of
-- target document @SollBelegMachineId/@SollBelegMdeBelId, in position order, whose quantity is not yet covered by the
-- quantities devices scanned against it (abaTmpMDEGescanntePositionen) and that no other device holds.
-- @SollBelegMdeBelPosId <> 0 asks for that position; with @IgnorePos = -1 for the one after it.
-- Returns MdeBelPosId, its bin (LagerplatzID) and its target reference (ReferenzBelPosID).
IF OBJECT_ID('abaspMDEGetNextPosition') IS NOT NULL
    DROP PROCEDURE abaspMDEGetNextPosition
GO
CREATE PROCEDURE abaspMDEGetNextPosition @Mandant smallint, @MachineID nvarchar(50), @MdeBelID bigint, @MdeBelPosID int,
    @Artikelnummer nvarchar(50), @AuspraegungID int, @MengeBasis money, @LagerPlatzId int, @SollBelegMachineId nvarchar(50),
    @SollBelegMdeBelId bigint, @SollBelegMdeBelPosId int, @Versandeinheit bigint, @Belegjahr smallint, @Charge nvarchar(50),
    @IgnorePos smallint, @IgnoreArtikelLager smallint, @MdeBelPosStId int, @MdeErfasser nvarchar(50), @MdeKennzeichen nvarchar(50)
AS
BEGIN
    DECLARE @abIndex int
    SET @abIndex = -1
    IF @SollBelegMdeBelPosId <> 0
        SELECT @abIndex = ISNULL(PosIndex, MdeBelPosID) FROM abaMdeBelegePositionen
        WHERE Mandant = @Mandant AND MachineID = @SollBelegMachineId AND MdeBelID = @SollBelegMdeBelId AND MdeBelPosID = @SollBelegMdeBelPosId
    IF @IgnorePos <> -1 AND @SollBelegMdeBelPosId <> 0
        SET @abIndex = @abIndex - 1

    SELECT TOP 1 p.MdeBelPosID AS MdeBelPosId, ISNULL(p.LagerplatzID, 0) AS LagerplatzID,
        ISNULL((SELECT MIN(r.ReferenzBelPosID) FROM abaMdeBelegePositionenReferenz r
                WHERE r.Mandant = p.Mandant AND r.MachineID = p.MachineID AND r.SessionID = p.SessionID
                  AND r.MdeBelID = p.MdeBelID AND r.MdeBelPosID = p.MdeBelPosID), 0) AS ReferenzBelPosID
    FROM abaMdeBelegePositionen p
    WHERE p.Mandant = @Mandant AND p.MachineID = @SollBelegMachineId AND p.MdeBelID = @SollBelegMdeBelId
      AND ISNULL(p.PosIndex, p.MdeBelPosID) > @abIndex
      AND (p.InBearbeitung IS NULL OR p.InBearbeitung = @MachineID)
      AND (@MdeBelPosStId < 0 OR ISNULL(p.MdeBelPosStID, 0) = @MdeBelPosStId)
      AND p.MengeBasis > ISNULL((SELECT SUM(g.MengeBasis) FROM abaTmpMDEGescanntePositionen g
                WHERE g.Mandant = p.Mandant AND g.SollBelegMachineId = p.MachineID AND g.SollBelegMdeBelId = p.MdeBelID
                  AND g.SollBelegMdeBelPosId = p.MdeBelPosID), 0)
    ORDER BY ISNULL(p.PosIndex, p.MdeBelPosID), p.MdeBelPosID
END
GO
