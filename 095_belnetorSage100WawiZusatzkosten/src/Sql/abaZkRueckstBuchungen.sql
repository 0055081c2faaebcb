-- Release bookings of accruals entered in a posting entry (ErfassungTan, ErfassungsId).
CREATE TABLE abaZkRueckstBuchungen (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    RueckstellungId int NOT NULL,
    ErfassungTan int NOT NULL DEFAULT 0,
    ErfassungsId int NOT NULL DEFAULT 0,
    BetragEw decimal(18,2) NOT NULL DEFAULT 0,
    Buchungsdatum datetime NULL,
    Ausbuchen bit NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Id)
)
