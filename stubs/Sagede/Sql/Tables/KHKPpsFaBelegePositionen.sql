-- Stand-in for the ERP host's production order document lines (resources: AG work step, AP work place, articles),
-- only the columns the handheld app reads.
CREATE TABLE KHKPpsFaBelegePositionen (
    Mandant smallint NOT NULL,
    BelID int NOT NULL,
    BelPosID int NOT NULL,
    RessourceTyp varchar(2) NOT NULL,
    RessourceNummer varchar(20) NOT NULL,
    RessourcenummerAg varchar(20) NULL,
    RessourcenummerAp varchar(20) NULL,
    Matchcode varchar(50) NULL,
    Dimensionstext varchar(255) NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Sollmenge decimal(21,6) NOT NULL DEFAULT 0,
    Istmenge decimal(21,6) NOT NULL DEFAULT 0,
    PlatzID int NOT NULL DEFAULT 0,
    USER_MDEStandardZeit varchar(8) NULL,
    PRIMARY KEY (Mandant, BelID, BelPosID)
)
