-- Costs per batch of an article (variant): purchased (price of the purchase line) or produced (costs of its production
-- order per unit, Preis); IstKostenManuell/KostenManuell hold a manual cost per unit that replaces Preis.
CREATE TABLE abaChargenKosten (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Charge varchar(30) NOT NULL,
    RueckmeldungTyp smallint NOT NULL DEFAULT 0,
    BelID int NOT NULL DEFAULT 0,
    Lieferant varchar(20) NULL,
    Datum datetime NULL,
    Menge decimal(21,6) NOT NULL DEFAULT 0,
    AnzahlStunden decimal(21,6) NOT NULL DEFAULT 0,
    Preis decimal(21,6) NULL,
    PreisEk decimal(21,6) NULL,
    KostenMaterial decimal(21,6) NULL,
    KostenArbeitsplatz decimal(21,6) NULL,
    KostenArbeitsplatzLohn decimal(21,6) NULL,
    KostenGesamt decimal(21,6) NULL,
    IstKostenManuell smallint NOT NULL DEFAULT 0,
    KostenManuell decimal(21,6) NULL,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID, Charge)
)
