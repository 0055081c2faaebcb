-- Serial numbers of an article (variant) in stock per bin, or on bin @LagerPlatzID only: the host keeps no serial numbers
-- per bin, so they are the ones MDE documents booked on the bin (in by a receipt, out again by a removal, Bestandswirkung -1).
IF OBJECT_ID('abaMDEsp_getSeriennummernBestand') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getSeriennummernBestand
GO
CREATE PROCEDURE abaMDEsp_getSeriennummernBestand @Mandant smallint, @Artikelnummer varchar(20), @AuspraegungID int, @LagerPlatzID int = 0
AS
BEGIN
    SELECT p.LagerplatzID AS PlatzID, l.Kurzbezeichnung, s.Seriennummer
    FROM abaMdeBelegePositionenReferenzSN s
    INNER JOIN abaMdeBelegePositionen p ON p.Mandant = s.Mandant AND p.MachineID = s.MachineID AND p.SessionID = s.SessionID
        AND p.MdeBelID = s.MdeBelID AND p.MdeBelPosID = s.MdeBelPosID
    INNER JOIN abaMdeBelege b ON b.Mandant = p.Mandant AND b.MachineID = p.MachineID AND b.SessionID = p.SessionID AND b.MdeBelID = p.MdeBelID
    INNER JOIN abaMDEBelegarten a ON a.Kennzeichen = b.MdeBelegKennzeichen
    LEFT JOIN KHKLagerplaetze l ON l.Mandant = p.Mandant AND l.PlatzID = p.LagerplatzID
    WHERE s.Mandant = @Mandant AND p.Artikelnummer = @Artikelnummer AND p.AuspraegungID = @AuspraegungID
      AND (@LagerPlatzID = 0 OR p.LagerplatzID = @LagerPlatzID)
    GROUP BY p.LagerplatzID, l.Kurzbezeichnung, s.Seriennummer
    HAVING SUM(CASE WHEN a.Bestandswirkung = -1 THEN -1 ELSE 1 END) > 0
    ORDER BY p.LagerplatzID, s.Seriennummer
END
GO
