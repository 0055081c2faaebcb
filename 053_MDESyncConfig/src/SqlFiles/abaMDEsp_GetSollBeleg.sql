-- The target document a device picks (051 SollBeleg.GetSollbeleg): first the lock state it had when picked
-- (the device refuses a document already locked, edited or processed), then the document itself.
-- A free document of a type with a lock mode (abaMDEBelegarten.SollbelegSperrModus <> 0) is locked for @MdeUser.
IF OBJECT_ID('abaMDEsp_GetSollBeleg') IS NOT NULL
    DROP PROCEDURE abaMDEsp_GetSollBeleg
GO
CREATE PROCEDURE abaMDEsp_GetSollBeleg @MdeUser nvarchar(50), @Mandant smallint, @MachineID nvarchar(50), @SessionID int, @MdeBelID bigint
AS
BEGIN
    SELECT SperrStatus, IstBearbeitet, IstVerarbeitet, InBearbeitung FROM abaMdeBelege
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID

    UPDATE abaMdeBelege SET SperrStatus = 1, InBearbeitung = @MdeUser
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
      AND SperrStatus = 0 AND IstBearbeitet = 0 AND IstVerarbeitet = 0
      AND MdeBelegKennzeichen IN (SELECT Kennzeichen FROM abaMDEBelegarten WHERE ISNULL(SollbelegSperrModus, 0) <> 0)

    SELECT * FROM abaMdeBelege
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
END
GO
