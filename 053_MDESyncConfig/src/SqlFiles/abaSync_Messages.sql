-- Message texts of the MDE device app (051 reads ID, Language, Message, Type, Icon, Default;
-- Type/Icon/Default are the MessageBox buttons, icon and default button).
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaSysMessages')
BEGIN
    CREATE TABLE abaSysMessages (
        ID int NOT NULL,
        Language nvarchar(50) NOT NULL,
        Message nvarchar(max) NULL,
        Type tinyint NULL,
        Icon tinyint NULL,
        [Default] int NULL,
        CONSTRAINT PK_abaSysMessages PRIMARY KEY (ID, Language)
    )
END
GO
