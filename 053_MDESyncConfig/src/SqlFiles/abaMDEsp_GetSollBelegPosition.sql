-- A target position a device proposes next (051 SollBeleg.getBelegPosition, lock per position): the position is
-- locked for @ScannerMachineID when free and returned when this device holds it; no row when another device does.
IF OBJECT_ID('abaMDEsp_GetSollBelegPosition') IS NOT NULL
    DROP PROCEDURE abaMDEsp_GetSollBelegPosition
GO
CREATE PROCEDURE abaMDEsp_GetSollBelegPosition @ScannerMachineID nvarchar(50), @Mandant smallint, @MachineID nvarchar(50), @SessionID int,
    @MdeBelID bigint, @MdeBelPosID int, @MdeBelPosStID int
AS
BEGIN
    UPDATE abaMdeBelegePositionen SET SperrStatus = 1, InBearbeitung = @ScannerMachineID
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
      AND MdeBelPosID = @MdeBelPosID AND ISNULL(MdeBelPosStID, 0) = @MdeBelPosStID AND SperrStatus = 0

    SELECT * FROM abaMdeBelegePositionen
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
      AND MdeBelPosID = @MdeBelPosID AND ISNULL(MdeBelPosStID, 0) = @MdeBelPosStID AND InBearbeitung = @ScannerMachineID
END
GO
