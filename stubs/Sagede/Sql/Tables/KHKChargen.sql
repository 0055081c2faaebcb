-- Stand-in for the ERP host's table KHKChargen (batches of an article), only the columns the project reads.
CREATE TABLE KHKChargen (
    Mandant smallint NOT NULL,
    Artikel varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Charge varchar(30) NOT NULL,
    Langtext nvarchar(max) NULL,
    Verfallsdatum datetime NULL,
    MaschinenNr varchar(20) NULL,
    FaBelId int NULL,
    SchichtID int NULL,
    FreigabeStatus smallint NOT NULL DEFAULT 0,
    Bestand decimal(21,6) NOT NULL DEFAULT 0,
    USER_FaBelID int NULL,
    USER_IstFreigegeben smallint NULL,
    abaFreigabeStatus smallint NULL,
    USER_MaschinenNr varchar(20) NULL,
    USER_AuslieferterminHersteller datetime NULL,
    USER_AuslieferterminZentrallager datetime NULL,
    USER_AuslieferterminVerkaufsstelle datetime NULL,
    USER_Sperrgrund smallint NULL,
    USER_ChargeExtern varchar(30) NULL,
    PRIMARY KEY (Mandant, Artikel, AuspraegungID, Charge)
)
