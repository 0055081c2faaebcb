-- Stand-in for the ERP host's own tables that the SDK stand-in (stubs/Sagede) reads and writes.
-- HostTan: numbering per company and name (Mandant.GetTan).
CREATE TABLE HostTan (Mandant smallint NOT NULL, Name varchar(100) NOT NULL, Tan int NOT NULL, PRIMARY KEY (Mandant, Name));
-- HostProperties: company options by number (Mandant.PropertyManager.GetValue).
CREATE TABLE HostProperties (Mandant smallint NOT NULL, PropertyId int NOT NULL, Wert varchar(255) NULL, PRIMARY KEY (Mandant, PropertyId));
