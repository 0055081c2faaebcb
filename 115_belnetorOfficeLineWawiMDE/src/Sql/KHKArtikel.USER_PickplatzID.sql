-- User field of the host's article table that the MDE add-on installs: the article's picking bin
-- (KHKLagerplaetze.PlatzID), read by the handhelds and by the picking-store refill.
IF NOT EXISTS (SELECT * FROM sys.columns WHERE object_id = OBJECT_ID('KHKArtikel') AND name = 'USER_PickplatzID')
    ALTER TABLE KHKArtikel ADD USER_PickplatzID int NULL
GO
