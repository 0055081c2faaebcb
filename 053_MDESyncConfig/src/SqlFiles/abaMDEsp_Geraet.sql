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
