-- Stand-in for the ERP host's numbering table: the next number per company and name (Mandant.GetTan).
CREATE TABLE HostTan (Mandant smallint NOT NULL, Name varchar(100) NOT NULL, Tan int NOT NULL, PRIMARY KEY (Mandant, Name));
