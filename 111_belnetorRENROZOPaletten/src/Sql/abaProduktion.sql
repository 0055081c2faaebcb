-- The company's production variant (ProduktionFunctions.GetVarianteProduktion).
CREATE TABLE abaProduktionKonfiguration (
    Mandant smallint NOT NULL PRIMARY KEY,
    VarianteProduktion nvarchar(50) NULL,
    GS1Basisnummer varchar(7) NULL
)
GO
