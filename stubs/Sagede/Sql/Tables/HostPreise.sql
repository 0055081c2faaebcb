-- Stand-in for the ERP host's prices: a plain price table (Wawi.Basic.Preise). Bereich 'VK' = sales, 'EK' = purchase;
-- Konto NULL = every customer/supplier.
CREATE TABLE HostPreise (Mandant smallint NOT NULL, Bereich char(2) NOT NULL, Artikelnummer varchar(30) NOT NULL, AuspraegungID int NOT NULL DEFAULT 0,
  Konto varchar(20) NULL, Preisliste int NOT NULL DEFAULT 0, Einzelpreis decimal(18,4) NOT NULL DEFAULT 0, Rabattsatz decimal(9,4) NOT NULL DEFAULT 0,
  Waehrung varchar(3) NOT NULL DEFAULT 'EUR', Rabattfaehig smallint NOT NULL DEFAULT -1, Nachkommastellen smallint NOT NULL DEFAULT 2, Preiseinheit int NOT NULL DEFAULT 1);
