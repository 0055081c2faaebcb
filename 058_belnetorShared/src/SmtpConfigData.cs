/*
 * Stores SMTP settings as a single row of abaSmtpConfig. Get reads the first row, which Dapper
 * maps to SmtpConfigItem by column name. Upsert updates every row there if any exists and
 * otherwise inserts one.
 */
using System;
using System.Data;
using Dapper;

namespace belnetor.Shared
{
    /// <summary>
    /// The one row of SMTP settings in abaSmtpConfig.
    /// </summary>
    public static class SmtpConfigData
    {
        /// <summary>
        /// The stored settings, or null when none are stored.
        /// </summary>
        public static SmtpConfigItem Get(IDbConnection cnn)
        {
            // User, From and To are bracketed because they are reserved words in T-SQL.
            return cnn.QueryFirstOrDefault<SmtpConfigItem>("SELECT TOP 1 Host, Port, [User], Password, EnableSsl, [From], [To] FROM abaSmtpConfig");
        }

        public static void Upsert(IDbConnection cnn, SmtpConfigItem item)
        {
            if (item == null) throw new ArgumentNullException("item");
            // Dapper binds each parameter from the item property of the same name.
            cnn.Execute("IF EXISTS (SELECT 1 FROM abaSmtpConfig) " +
                        "BEGIN UPDATE abaSmtpConfig SET Host = @Host, Port = @Port, [User] = @User, Password = @Password, EnableSsl = @EnableSsl, [From] = @From, [To] = @To END " +
                        "ELSE BEGIN INSERT INTO abaSmtpConfig (Host, Port, [User], Password, EnableSsl, [From], [To]) VALUES (@Host, @Port, @User, @Password, @EnableSsl, @From, @To) END", item);
        }
    }
}
