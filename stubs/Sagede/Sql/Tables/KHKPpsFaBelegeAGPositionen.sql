-- Stand-in for the ERP host's work-step lines of a production order line, only the columns the handheld app reads.
CREATE TABLE KHKPpsFaBelegeAGPositionen (
    Mandant smallint NOT NULL,
    BelAGPosID int NOT NULL,
    BelID int NOT NULL,
    BelPosID int NOT NULL,
    Position int NOT NULL DEFAULT 0,
    RessourceNummerAg varchar(20) NULL,
    Matchcode varchar(50) NULL,
    Dimensionstext varchar(255) NULL,
    PRIMARY KEY (Mandant, BelAGPosID)
)
