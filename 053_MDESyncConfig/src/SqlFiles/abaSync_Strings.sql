-- Texts of the MDE device app's forms (051 reads ID, Resource, Language, String; Resource '*' is shared).
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaSysStrings')
BEGIN
    CREATE TABLE abaSysStrings (
        ID int NOT NULL,
        Resource nvarchar(128) NOT NULL,
        Language nvarchar(50) NOT NULL,
        String nvarchar(max) NULL,
        CONSTRAINT PK_abaSysStrings PRIMARY KEY (ID, Resource, Language)
    )
END
GO
