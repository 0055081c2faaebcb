-- One target document locked by @ScanerMachineID (the operator) is free again (051 SollBeleg.BelegEntsperren).
IF OBJECT_ID('abaMDEsp_SollBelegEntschperren') IS NOT NULL
    DROP PROCEDURE abaMDEsp_SollBelegEntschperren
GO
CREATE PROCEDURE abaMDEsp_SollBelegEntschperren @ScanerMachineID nvarchar(50), @Mandant smallint, @MachineID nvarchar(50), @SessionID int, @MdeBelID bigint
AS
BEGIN
    UPDATE abaMdeBelege SET SperrStatus = 0, InBearbeitung = NULL
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
      AND SperrStatus = 1 AND InBearbeitung = @ScanerMachineID
END
GO
