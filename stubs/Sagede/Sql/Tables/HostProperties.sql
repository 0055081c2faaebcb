-- Stand-in for the ERP host's company options: values by option number (Mandant.PropertyManager.GetValue).
CREATE TABLE HostProperties (Mandant smallint NOT NULL, PropertyId int NOT NULL, Wert varchar(255) NULL, PRIMARY KEY (Mandant, PropertyId));
