-- Stand-in for the ERP host's table of user-defined fields per class (Type = ADO type code).
CREATE TABLE USysClassFields (
    Class nvarchar(50) NOT NULL,
    Field nvarchar(128) NOT NULL,
    Description nvarchar(80) NULL,
    Gruppe nvarchar(50) NULL,
    Type smallint NULL,
    Size int NULL,
    ReadOnly smallint NULL,
    ComboBoxMode smallint NULL,
    ComboBoxSource nvarchar(255) NULL,
    DefaultValue nvarchar(255) NULL,
    CONSTRAINT PK_USysClassFields PRIMARY KEY (Class, Field)
)
