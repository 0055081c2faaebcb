-- Split of a cost over the document lines.
CREATE TABLE abaZusatzkostenSplit (
    Mandant smallint NOT NULL,
    Erfassungsart int NOT NULL,
    BelID int NOT NULL,
    ZkID int NOT NULL,
    BelPosID int NOT NULL,
    Basis decimal(18,4) NOT NULL DEFAULT 0,
    Betrag decimal(18,2) NOT NULL DEFAULT 0
)
