-- A target position this device held is free again (051 SollBeleg.PositionEntschperren); returns its lock state.
IF OBJECT_ID('abaMDEsp_SollBelegPositionEntschperren') IS NOT NULL
    DROP PROCEDURE abaMDEsp_SollBelegPositionEntschperren
GO
CREATE PROCEDURE abaMDEsp_SollBelegPositionEntschperren @ScannerMachineID nvarchar(50), @Mandant smallint, @MachineID nvarchar(50), @SessionID int,
    @MdeBelID bigint, @MdeBelPosID int, @MdeBelPosStID int
AS
BEGIN
    UPDATE abaMdeBelegePositionen SET SperrStatus = 0, InBearbeitung = NULL
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
      AND MdeBelPosID = @MdeBelPosID AND ISNULL(MdeBelPosStID, 0) = @MdeBelPosStID AND InBearbeitung = @ScannerMachineID

    SELECT SperrStatus FROM abaMdeBelegePositionen
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
      AND MdeBelPosID = @MdeBelPosID AND ISNULL(MdeBelPosStID, 0) = @MdeBelPosStID
END
GO
