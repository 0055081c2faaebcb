-- SMTP settings (belnetor.Shared.SmtpConfigData), one row, in the global connection's database.
IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'abaSmtpConfig')
BEGIN
    CREATE TABLE abaSmtpConfig (
        Host NVARCHAR(255) NULL,
        Port INT NOT NULL DEFAULT 25,
        [User] NVARCHAR(255) NULL,
        Password NVARCHAR(255) NULL,
        EnableSsl BIT NOT NULL DEFAULT 0,
        [From] NVARCHAR(255) NULL,
        [To] NVARCHAR(255) NULL
    )
END
