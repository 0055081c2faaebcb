-- Stand-in for the ERP host's own tables that the SDK stand-in (stubs/Sagede) reads and writes.
-- HostTan: numbering per company and name (Mandant.GetTan).
CREATE TABLE HostTan (Mandant smallint NOT NULL, Name varchar(100) NOT NULL, Tan int NOT NULL, PRIMARY KEY (Mandant, Name));
-- HostProperties: company options by number (Mandant.PropertyManager.GetValue).
CREATE TABLE HostProperties (Mandant smallint NOT NULL, PropertyId int NOT NULL, Wert varchar(255) NULL, PRIMARY KEY (Mandant, PropertyId));
-- HostPreise: plain price table (Wawi.Basic.Preise). Bereich 'VK' = sales, 'EK' = purchase; Konto NULL = every customer/supplier.
CREATE TABLE HostPreise (Mandant smallint NOT NULL, Bereich char(2) NOT NULL, Artikelnummer varchar(30) NOT NULL, AuspraegungID int NOT NULL DEFAULT 0,
  Konto varchar(20) NULL, Preisliste int NOT NULL DEFAULT 0, Einzelpreis decimal(18,4) NOT NULL DEFAULT 0, Rabattsatz decimal(9,4) NOT NULL DEFAULT 0,
  Waehrung varchar(3) NOT NULL DEFAULT 'EUR', Rabattfaehig smallint NOT NULL DEFAULT -1, Nachkommastellen smallint NOT NULL DEFAULT 2, Preiseinheit int NOT NULL DEFAULT 1);
