-- Local device database (SQL CE file) made for the tests and the start check: the tables the
-- start screen and the login read. On a device the sync service builds this file.
CREATE TABLE KHKMandanten (Mandant SMALLINT NOT NULL, Eigenschaft INT NOT NULL, Jahr SMALLINT NOT NULL, Bezeichnung NVARCHAR(80), Wert NVARCHAR(255), Typ SMALLINT, Cache SMALLINT, Attribs INT);
CREATE TABLE abaMdeUser (UserName NVARCHAR(50) NOT NULL, Password NVARCHAR(50), Aktiv SMALLINT);
CREATE TABLE abaMdeEinstellungen (Parameter NVARCHAR(255), Wert NVARCHAR(255));
CREATE TABLE abaMdeGrundlagen (Eigenschaft INT NOT NULL, Bezeichnung NVARCHAR(80), Wert NVARCHAR(255), Typ SMALLINT);
INSERT INTO KHKMandanten (Mandant, Eigenschaft, Jahr, Bezeichnung, Wert, Typ, Cache, Attribs) VALUES (1, 1, 0, 'Name', 'Testmandant', 0, 0, 0);
INSERT INTO KHKMandanten (Mandant, Eigenschaft, Jahr, Bezeichnung, Wert, Typ, Cache, Attribs) VALUES (2, 1, 0, 'Name', 'Zweiter Mandant', 0, 0, 0);
INSERT INTO abaMdeUser (UserName, Password, Aktiv) VALUES ('Lager1', 'pw1', -1);
INSERT INTO abaMdeUser (UserName, Password, Aktiv) VALUES ('Lager2', 'pw2', -1);
