-- Costing settings per company (no row: labour costs included, unit costs to 4 decimals).
CREATE TABLE abaChargenKostenKonfig (
    Mandant smallint NOT NULL PRIMARY KEY,
    MitLohnkosten smallint NOT NULL DEFAULT -1,
    Nachkommastellen smallint NOT NULL DEFAULT 4
)
