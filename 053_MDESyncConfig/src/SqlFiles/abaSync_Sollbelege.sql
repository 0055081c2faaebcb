-- Target documents (abaMdeBelege.IstSollBeleg = -1) with their positions and references, and the accounts
-- (recipients) go into the device database, where 051 picks a target document and a recipient offline.
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelege')
    INSERT INTO abaSysSyncTables (app, article, filterclause, filterclauseOffline, is_optional_article)
    VALUES ('mde', 'abaMdeBelege', 'WHERE IstSollBeleg = -1', 'WHERE IstSollBeleg = -1', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegePositionen')
    INSERT INTO abaSysSyncTables (app, article, join_filterclause, filterclause, filterclauseOffline, is_optional_article)
    VALUES ('mde', 'abaMdeBelegePositionen',
        'INNER JOIN abaMdeBelege b ON (b.Mandant = abaMdeBelegePositionen.Mandant AND b.MachineID = abaMdeBelegePositionen.MachineID AND b.SessionID = abaMdeBelegePositionen.SessionID AND b.MdeBelID = abaMdeBelegePositionen.MdeBelID)',
        'WHERE b.IstSollBeleg = -1', 'WHERE b.IstSollBeleg = -1', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegePositionenReferenz')
    INSERT INTO abaSysSyncTables (app, article, join_filterclause, filterclause, filterclauseOffline, is_optional_article)
    VALUES ('mde', 'abaMdeBelegePositionenReferenz',
        'INNER JOIN abaMdeBelege b ON (b.Mandant = abaMdeBelegePositionenReferenz.Mandant AND b.MachineID = abaMdeBelegePositionenReferenz.MachineID AND b.SessionID = abaMdeBelegePositionenReferenz.SessionID AND b.MdeBelID = abaMdeBelegePositionenReferenz.MdeBelID)',
        'WHERE b.IstSollBeleg = -1', 'WHERE b.IstSollBeleg = -1', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegePositionenReferenzPal')
    INSERT INTO abaSysSyncTables (app, article, join_filterclause, filterclause, filterclauseOffline, is_optional_article)
    VALUES ('mde', 'abaMdeBelegePositionenReferenzPal',
        'INNER JOIN abaMdeBelege b ON (b.Mandant = abaMdeBelegePositionenReferenzPal.Mandant AND b.MachineID = abaMdeBelegePositionenReferenzPal.MachineID AND b.SessionID = abaMdeBelegePositionenReferenzPal.SessionID AND b.MdeBelID = abaMdeBelegePositionenReferenzPal.MdeBelID)',
        'WHERE b.IstSollBeleg = -1', 'WHERE b.IstSollBeleg = -1', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegePositionenReferenzCh')
    INSERT INTO abaSysSyncTables (app, article, join_filterclause, filterclause, filterclauseOffline, is_optional_article)
    VALUES ('mde', 'abaMdeBelegePositionenReferenzCh',
        'INNER JOIN abaMdeBelege b ON (b.Mandant = abaMdeBelegePositionenReferenzCh.Mandant AND b.MachineID = abaMdeBelegePositionenReferenzCh.MachineID AND b.SessionID = abaMdeBelegePositionenReferenzCh.SessionID AND b.MdeBelID = abaMdeBelegePositionenReferenzCh.MdeBelID)',
        'WHERE b.IstSollBeleg = -1', 'WHERE b.IstSollBeleg = -1', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegePositionenReferenzSN')
    INSERT INTO abaSysSyncTables (app, article, join_filterclause, filterclause, filterclauseOffline, is_optional_article)
    VALUES ('mde', 'abaMdeBelegePositionenReferenzSN',
        'INNER JOIN abaMdeBelege b ON (b.Mandant = abaMdeBelegePositionenReferenzSN.Mandant AND b.MachineID = abaMdeBelegePositionenReferenzSN.MachineID AND b.SessionID = abaMdeBelegePositionenReferenzSN.SessionID AND b.MdeBelID = abaMdeBelegePositionenReferenzSN.MdeBelID)',
        'WHERE b.IstSollBeleg = -1', 'WHERE b.IstSollBeleg = -1', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKKontokorrent')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKKontokorrent', 1)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKAdressen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKAdressen', 1)
GO
-- the columns of the device's target-document lists (abaMDEBelegarten.SollBelegBrowserID)
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBrowser')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeBrowser', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBrowserFields')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeBrowserFields', 0)
GO
