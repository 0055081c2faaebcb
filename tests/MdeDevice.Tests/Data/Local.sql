-- Local device database (SQL CE file) made for the tests and the start check: the tables the
-- start screen and the login read, columns as in 053's SqlFiles. On a device the sync service
-- builds this file from the server's tables.
CREATE TABLE KHKMandanten (Mandant SMALLINT NOT NULL, Eigenschaft INT NOT NULL, Jahr SMALLINT NOT NULL, Bezeichnung NVARCHAR(80), Wert NVARCHAR(255), Typ SMALLINT, Cache SMALLINT, Attribs INT);
CREATE TABLE abaMdeUser (UserName NVARCHAR(50) NOT NULL, Password NVARCHAR(50), Description NVARCHAR(255));
CREATE TABLE abaMdeEinstellungen (Parameter NVARCHAR(255), Wert NVARCHAR(255));
CREATE TABLE abaMdeGrundlagen (Eigenschaft INT NOT NULL, Bezeichnung NVARCHAR(80), Wert NVARCHAR(255), Typ SMALLINT);
INSERT INTO KHKMandanten (Mandant, Eigenschaft, Jahr, Bezeichnung, Wert, Typ, Cache, Attribs) VALUES (1, 1, 0, 'Name', 'Testmandant', 0, 0, 0);
INSERT INTO KHKMandanten (Mandant, Eigenschaft, Jahr, Bezeichnung, Wert, Typ, Cache, Attribs) VALUES (2, 1, 0, 'Name', 'Zweiter Mandant', 0, 0, 0);
INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Lager1', 'pw1', 'Lager vorne');
INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Lager2', 'pw2', 'Lager hinten');
