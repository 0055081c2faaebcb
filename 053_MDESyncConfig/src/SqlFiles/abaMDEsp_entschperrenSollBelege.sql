-- Target documents an operator left locked are free again (051 calls it when its target-document list opens).
IF OBJECT_ID('abaMDEsp_entschperrenSollBelege') IS NOT NULL
    DROP PROCEDURE abaMDEsp_entschperrenSollBelege
GO
CREATE PROCEDURE abaMDEsp_entschperrenSollBelege @MdeUser nvarchar(50)
AS
BEGIN
    UPDATE abaMdeBelege SET SperrStatus = 0, InBearbeitung = NULL
    WHERE IstSollBeleg = -1 AND SperrStatus = 1 AND InBearbeitung = @MdeUser
END
GO
