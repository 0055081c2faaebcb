/*
 * Each test gets its own server in a new temp folder, holding database Lager and table Artikel
 * with columns for int identity, nvarchar, decimal, datetime, uniqueidentifier, bit, float,
 * varbinary and bigint. xUnit builds a new class instance per test, so no rows carry over between
 * tests. Exec, Scalar and Insert run on one shared open connection. The tests cover typed round
 * trips, transactions, a T-SQL stored procedure, translated syntax and error reporting.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using SqlServerStandIn;
using Xunit;

namespace SqlServer.Tests
{
    // Drives the SQL Server stand-in through Mono's System.Data.SqlClient, as the project's code does.
    public sealed class SqlServerTests : IDisposable
    {
        /// <summary>
        /// A unique folder per instance, so each test's server files start empty.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "sqlstandin-" + Guid.NewGuid().ToString("N"));
        readonly Server server;
        readonly SqlConnection con;

        public SqlServerTests()
        {
            server = Server.Start(0, dir);
            using (var master = new SqlConnection(server.ConnectionString("master")))
            {
                master.Open();
                // The database is created over master before connecting to it; the connection to
                // Lager stays open for the whole test.
                new SqlCommand("CREATE DATABASE Lager", master).ExecuteNonQuery();
            }
            con = new SqlConnection(server.ConnectionString("Lager"));
            con.Open();
            Exec("CREATE TABLE [dbo].[Artikel] ([Id] int IDENTITY(1,1) NOT NULL, [Nr] nvarchar(20) NOT NULL, [Name] nvarchar(50) NULL, [Preis] decimal(18,2) NULL, " +
                 "[Datum] datetime NULL, [Guid] uniqueidentifier NULL, [Aktiv] bit NULL, [Gewicht] float NULL, [Bild] varbinary(max) NULL, [Menge] bigint NULL, " +
                 "CONSTRAINT [PK_Artikel] PRIMARY KEY CLUSTERED ([Id] ASC))");
        }

        public void Dispose()
        {
            // Teardown order: the connection, then the pools, then the server, then the folder. An
            // IOException on delete does not fail the test.
            con.Dispose();
            SqlConnection.ClearAllPools();
            server.Dispose();
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        /// <summary>
        /// The tx argument must be passed while a transaction is open on con, because SqlClient
        /// rejects commands whose Transaction does not match the connection's.
        /// </summary>
        int Exec(string sql, SqlTransaction tx = null) { using (var cmd = new SqlCommand(sql, con, tx)) return cmd.ExecuteNonQuery(); }
        object Scalar(string sql, SqlTransaction tx = null) { using (var cmd = new SqlCommand(sql, con, tx)) return cmd.ExecuteScalar(); }

        int Insert(string nr, string name, decimal? preis)
        {
            // SCOPE_IDENTITY() returns a numeric value, so the result goes through
            // Convert.ToInt32.
            var cmd = new SqlCommand("INSERT INTO dbo.Artikel (Nr, Name, Preis, Datum, Guid, Aktiv, Gewicht, Bild, Menge) VALUES (@nr, @name, @preis, @datum, @guid, @aktiv, @gewicht, @bild, @menge); SELECT SCOPE_IDENTITY()", con);
            cmd.Parameters.AddWithValue("@nr", nr);
            // Null is turned into DBNull.Value, because a parameter whose Value is null is not
            // sent at all.
            cmd.Parameters.AddWithValue("@name", (object)name ?? DBNull.Value);
            cmd.Parameters.AddWithValue("@preis", (object)preis ?? DBNull.Value);
            cmd.Parameters.AddWithValue("@datum", new DateTime(2026, 12, 14, 8, 30, 15));
            cmd.Parameters.AddWithValue("@guid", new Guid("0f8fad5b-d9cb-469f-a165-70867728950e"));
            cmd.Parameters.AddWithValue("@aktiv", true);
            cmd.Parameters.AddWithValue("@gewicht", 2.5);
            cmd.Parameters.AddWithValue("@bild", new byte[] { 1, 2, 3 });
            // 5000000000 is above the int range, which checks the bigint path.
            cmd.Parameters.AddWithValue("@menge", 5000000000L);
            return Convert.ToInt32(cmd.ExecuteScalar());
        }

        [Fact]
        public void InsertsWithParametersAndReadsTypedValuesBack()
        {
            Assert.Equal(1, Insert("A-1", "Schraube", 12.34m));
            Assert.Equal(2, Insert("A-2", null, null));
            using (var cmd = new SqlCommand("SELECT Id, Nr, Name, Preis, Datum, Guid, Aktiv, Gewicht, Bild, Menge FROM Artikel WHERE Nr = @nr", con))
            {
                // If the search were case-sensitive, "a-1" would not match the stored "A-1" and
                // Read would return false.
                cmd.Parameters.AddWithValue("@nr", "a-1"); // SQL Server compares case-insensitively
                using (var r = cmd.ExecuteReader())
                {
                    Assert.True(r.Read());
                    Assert.Equal(1, r.GetInt32(0));
                    Assert.Equal("Schraube", r.GetString(2));
                    Assert.Equal(12.34m, r.GetDecimal(3));
                    Assert.Equal(new DateTime(2026, 12, 14, 8, 30, 15), r.GetDateTime(4));
                    Assert.Equal(new Guid("0f8fad5b-d9cb-469f-a165-70867728950e"), r.GetGuid(5));
                    Assert.True(r.GetBoolean(6));
                    Assert.Equal(2.5, r.GetDouble(7));
                    Assert.Equal(new byte[] { 1, 2, 3 }, (byte[])r[8]);
                    Assert.Equal(5000000000L, r.GetInt64(9));
                    Assert.False(r.Read());
                }
            }
            Assert.Equal(2, Scalar("SELECT COUNT(*) FROM Artikel"));
            Assert.Equal(1, Exec("UPDATE Artikel SET Name = 'Mutter' WHERE Id = 2"));
        }

        [Fact]
        public void TransactionRollbackUndoesAndCommitKeeps()
        {
            Insert("A-1", "Schraube", 1m);
            using (var tx = con.BeginTransaction())
            {
                // Reads inside the transaction see its uncommitted update; after Rollback the old
                // name is back.
                Assert.Equal(1, Exec("UPDATE Artikel SET Name = 'neu'", tx));
                Assert.Equal("neu", Scalar("SELECT Name FROM Artikel", tx));
                tx.Rollback();
            }
            Assert.Equal("Schraube", Scalar("SELECT Name FROM Artikel"));
            using (var tx = con.BeginTransaction())
            {
                Exec("UPDATE Artikel SET Name = 'fest'", tx);
                tx.Commit();
            }
            Assert.Equal("fest", Scalar("SELECT Name FROM Artikel"));
        }

        [Fact]
        public void StoredProcedureFromTSqlRunsWithParametersAndFillsAdapter()
        {
            Insert("A-1", "Schraube", 1m);
            Insert("A-2", "Mutter", 2m);
            // @anzahl returns the match count. When it is 0, RETURN ends the procedure before the
            // second SELECT, so no rows come back. ORDER BY Id makes Rows[1] the "Mutter" row.
            Exec("CREATE PROCEDURE [dbo].[ArtikelSuchen] @nr nvarchar(20), @anzahl int = NULL OUTPUT AS\r\nBEGIN\r\n SET NOCOUNT ON;\r\n" +
                 " SELECT @anzahl = COUNT(*) FROM Artikel WHERE Nr LIKE @nr + '%'\r\n IF @anzahl = 0 RETURN\r\n SELECT Id, Name FROM Artikel WHERE Nr LIKE @nr + '%' ORDER BY Id\r\nEND");
            var cmd = new SqlCommand("ArtikelSuchen", con) { CommandType = CommandType.StoredProcedure };
            cmd.Parameters.AddWithValue("@nr", "A-");
            var anzahl = cmd.Parameters.Add("@anzahl", SqlDbType.Int);
            anzahl.Direction = ParameterDirection.Output;
            var table = new DataTable();
            new SqlDataAdapter(cmd).Fill(table);
            Assert.Equal(2, table.Rows.Count);
            Assert.Equal("Mutter", table.Rows[1]["Name"]);
            Assert.Equal(2, anzahl.Value);

            // The same command runs again with "X", which matches nothing: the table is empty and
            // the output is 0.
            cmd.Parameters["@nr"].Value = "X";
            table = new DataTable();
            new SqlDataAdapter(cmd).Fill(table);
            Assert.Equal(0, table.Rows.Count);
            Assert.Equal(0, anzahl.Value);
        }

        [Fact]
        public void TranslatesTopIsNullConvertAndControlFlow()
        {
            Insert("A-1", "Schraube", 1m);
            Insert("A-2", null, 2m);
            Insert("A-3", "Nagel", 3m);
            // A-3 has the highest Preis, 3. A-2 has a null Name, which ISNULL turns into '' so it
            // matches.
            Assert.Equal("A-3", Scalar("SELECT TOP 1 Nr FROM Artikel WITH (NOLOCK) ORDER BY Preis DESC"));
            Assert.Equal("A-2", Scalar("SELECT TOP (1) [Nr] FROM [dbo].[Artikel] WHERE ISNULL(Name, '') = '' ORDER BY Id"));
            // Style 104 formats a date as day.month.year with dots.
            Assert.Equal("A-1: Schraube 14.12.2026", Scalar("SELECT Nr + ': ' + ISNULL(Name, '-') + ' ' + CONVERT(varchar(10), Datum, 104) FROM Artikel WHERE Id = 1"));
            // 1 + 3 = 4.
            Assert.Equal(4, Scalar("SELECT Id + 3 FROM Artikel WHERE Id = 1"));
            // X-1 does not exist yet, so the IF branch inserts it and selects 'neu'.
            Assert.Equal("neu", Scalar(
                "DECLARE @n nvarchar(20) = 'X-1'\r\nIF NOT EXISTS (SELECT 1 FROM Artikel WHERE Nr = @n)\r\nBEGIN\r\n INSERT INTO Artikel (Nr) VALUES (@n)\r\n SELECT 'neu'\r\nEND\r\nELSE SELECT 'alt'"));
            Assert.True(Convert.ToInt32(Scalar("SELECT OBJECT_ID('dbo.Artikel')")) > 0);
            // OBJECT_ID of an unknown name is NULL, which comes back as DBNull.Value.
            Assert.Equal(DBNull.Value, Scalar("SELECT OBJECT_ID('Fehlt')"));
        }

        [Fact]
        public void MissingTableGivesSqlExceptionAndConnectionStaysUsable()
        {
            var e = Assert.Throws<SqlException>(() => Scalar("SELECT * FROM Fehlt"));
            // 208 is SQL Server's error number for an invalid object name.
            Assert.Equal(208, e.Number);
            Assert.Contains("Fehlt", e.Errors[0].Message);
            // The same connection still works after the error; this test inserted nothing, so the
            // count is 0.
            Assert.Equal(0, Scalar("SELECT COUNT(*) FROM Artikel"));
        }
    }
}
