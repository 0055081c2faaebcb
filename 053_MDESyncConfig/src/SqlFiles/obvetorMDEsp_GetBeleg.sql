-- One MDE document as the device continues it live (051 Beleg.GetBeleg, e.g. a parked document picked in frmBelegeLive):
-- header, positions, position references, batch, serial-number and pallet references.
IF OBJECT_ID('obvetorMDEsp_GetBeleg') IS NOT NULL
    DROP PROCEDURE obvetorMDEsp_GetBeleg
GO
CREATE PROCEDURE obvetorMDEsp_GetBeleg @Mandant smallint, @MachineID nvarchar(50), @SessionID int, @MdeBelID bigint
AS
BEGIN
    SELECT * FROM abaMdeBelege
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
    SELECT * FROM abaMdeBelegePositionen
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID ORDER BY MdeBelPosID
    SELECT * FROM abaMdeBelegePositionenReferenz
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
    SELECT * FROM abaMdeBelegePositionenReferenzCh
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
    SELECT * FROM abaMdeBelegePositionenReferenzSN
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
    SELECT * FROM abaMdeBelegePositionenReferenzPal
    WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID
END
GO
