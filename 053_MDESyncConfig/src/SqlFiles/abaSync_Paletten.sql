-- The pallet tables (082's Sql/Paletten.sql) go into the device database, where the app finds a scanned
-- NVE offline; optional: skipped where the pallet tables are not installed.
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaPaletten')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaPaletten', 1)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaPalettenPos')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaPalettenPos', 1)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaPalettenPosChargen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaPalettenPosChargen', 1)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaPalettenPosSerienNr')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaPalettenPosSerienNr', 1)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaPalettenLadungstraeger')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaPalettenLadungstraeger', 1)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'jallaRex')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'jallaRex', 1)
GO
