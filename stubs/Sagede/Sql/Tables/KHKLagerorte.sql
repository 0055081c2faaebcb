-- Stand-in for the ERP host's storage locations (the bins of KHKLagerplaetze belong to one by Lagerkennung).
CREATE TABLE KHKLagerorte (
    Mandant smallint NOT NULL,
    Lagerkennung varchar(20) NOT NULL,
    Bezeichnung varchar(50) NULL,
    Aktiv smallint NOT NULL DEFAULT -1,
    IstSperrlager smallint NOT NULL DEFAULT 0,
    USER_IstPalettenlager smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Lagerkennung)
)
