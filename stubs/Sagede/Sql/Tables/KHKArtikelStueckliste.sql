-- Stand-in for the ERP host's table KHKArtikelStueckliste (article bills of materials), only the columns the stand-in keeps.
CREATE TABLE KHKArtikelStueckliste (
    Mandant smallint NOT NULL,
    Stueckliste varchar(50) NOT NULL,
    Element varchar(50) NOT NULL,
    AuspraegungID int NOT NULL,
    Menge decimal(21,6) NOT NULL,
    Sortierung int NULL
)
