/*
 * Tests LocalDbInitializerJob.CreateDb against databases from the shared SqlServerFixture. Each
 * test creates a table with a rowversion column, registers it in the sync template tables for app
 * 7 (mde 1.0) and builds a SQLite device file in a new temp folder. The first test checks the file
 * names, that only template columns and filtered rows are copied, that the index is recreated and
 * that a bookmark is stored. The second routes the SQL connection through ChangeAfterRead, a
 * RealProxy that updates a row right after the rows are fetched, and checks that the bookmark
 * leaves this change for the next sync.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using belnetor.Shared.Data.Sync;
using Microsoft.Data.Sqlite;
using Xunit;

namespace Sage100.Tests
{
    /// <summary>
    /// 024: a device database built from the sync templates of the server.
    /// </summary>
    [Collection("SQL Server stand-in")]
    public class DataSyncTests
    {
        /// <summary>
        /// Shared across the collection; each test creates its own database with CreateDatabase.
        /// </summary>
        readonly SqlServerFixture fx;

        public DataSyncTests(SqlServerFixture fx)
        {
            this.fx = fx;
        }

        [Fact]
        public void CreateDbCopiesTheTemplateTablesColumnsFilteredRowsIndexesAndBookmark()
        {
            var db = fx.CreateDatabase();
            // The filter keeps Mandant 1, and Intern is left out of the column template, so the
            // device copy must hold A1 and A2 without Intern.
            fx.Run(db, @"CREATE TABLE abaTestArtikel (Mandant smallint NOT NULL, Artikelnummer nvarchar(20) NOT NULL, Bezeichnung nvarchar(50) NULL, Preis decimal(18,2) NULL, Intern nvarchar(10) NULL, Timestamp rowversion, PRIMARY KEY (Mandant, Artikelnummer))
GO
CREATE INDEX IX_abaTestArtikel_Bez ON abaTestArtikel (Bezeichnung)
GO
INSERT INTO abaTestArtikel (Mandant, Artikelnummer, Bezeichnung, Preis, Intern) VALUES (1, 'A1', 'Schraube ''M8''', 1.5, 'x'), (1, 'A2', NULL, 2, 'y'), (2, 'B1', 'Mutter', 3, 'z');
INSERT INTO abaSyncVersionTemplate (AppId, AppName, AppVersion) VALUES (7, 'mde', '1.0');
INSERT INTO abaSyncTablesTemplate (AppId, TableName, TableJoin, FilterOffline) VALUES (7, 'abaTestArtikel', NULL, 'where abaTestArtikel.Mandant = 1');
INSERT INTO abaSyncTablesColumnsTemplate (AppId, TableName, ColumnName) VALUES (7, 'abaTestArtikel', 'Mandant'), (7, 'abaTestArtikel', 'Artikelnummer'), (7, 'abaTestArtikel', 'Bezeichnung'), (7, 'abaTestArtikel', 'Preis');");
            // A unique folder per test keeps the device files of separate runs apart.
            var dir = Path.Combine(Path.GetTempPath(), "sync-" + Guid.NewGuid().ToString("N"));

            string file;
            using (var conn = new SqlConnection(fx.Server.ConnectionString(db)))
                file = new LocalDbInitializerJob().CreateDb(conn, "init", "mde", "1.0", DatabaseEngine.Sqlite, true, dir);

            // The name joins prefix, app, version and engine: "init", "mde", "1.0", Sqlite gives
            // init_mde_1.0_Sqlite.db.
            Assert.Equal(Path.Combine(dir, "init_mde_1.0_Sqlite.db"), file);
            Assert.True(File.Exists(Path.Combine(dir, "init_mde_1.0_Sqlite.gz")));
            using (var lite = new SqliteConnection("Data Source=" + file))
            {
                lite.Open();
                // Rows come in Artikelnummer order, with a NULL Bezeichnung replaced by
                // Artikelnummer. A1 gives Schraube 'M8'|1.5 with its quote intact, and A2 gives
                // A2|2.0 because Preis comes back as a real; B1 of Mandant 2 is filtered out.
                Assert.Equal("Schraube 'M8'|1.5;A2|2.0;", Scalar(lite, "select group_concat(ifnull(Bezeichnung, Artikelnummer) || '|' || Preis, ';') || ';' from (select * from abaTestArtikel order by Artikelnummer)"));
                Assert.Equal(0L, Scalar(lite, "select count(*) from pragma_table_info('abaTestArtikel') where name = 'Intern'"));
                Assert.Equal(1L, Scalar(lite, "select count(*) from sqlite_master where type = 'index' and name = 'IX_abaTestArtikel_Bez'"));
                // The bookmark row is keyed by the app version and holds a positive number as
                // text.
                Assert.True(long.Parse((string)Scalar(lite, "select Value from abaSyncBookmark where Property = '1.0'")) > 0);
            }
        }

        [Fact]
        public void CreateDbBookmarkLeavesARowChangedWhileTheTablesAreReadToTheNextSync()
        {
            var db = fx.CreateDatabase();
            fx.Run(db, @"CREATE TABLE abaTestArtikel (Mandant smallint NOT NULL, Artikelnummer nvarchar(20) NOT NULL, Preis decimal(18,2) NULL, Timestamp rowversion, PRIMARY KEY (Mandant, Artikelnummer))
GO
INSERT INTO abaTestArtikel (Mandant, Artikelnummer, Preis) VALUES (1, 'A1', 1.5);
INSERT INTO abaSyncVersionTemplate (AppId, AppName, AppVersion) VALUES (7, 'mde', '1.0');
INSERT INTO abaSyncTablesTemplate (AppId, TableName, TableJoin, FilterOffline) VALUES (7, 'abaTestArtikel', NULL, NULL);
INSERT INTO abaSyncTablesColumnsTemplate (AppId, TableName, ColumnName) VALUES (7, 'abaTestArtikel', 'Mandant'), (7, 'abaTestArtikel', 'Artikelnummer'), (7, 'abaTestArtikel', 'Preis');");
            var dir = Path.Combine(Path.GetTempPath(), "sync-" + Guid.NewGuid().ToString("N"));

            string file;
            using (var conn = new SqlConnection(fx.Server.ConnectionString(db)))
                file = new LocalDbInitializerJob().CreateDb(ChangeAfterRead.Wrap(conn, () => fx.Run(db, "UPDATE abaTestArtikel SET Preis = 2 WHERE Artikelnummer = 'A1'")),
                    "init", "mde", "1.0", DatabaseEngine.Sqlite, false, dir);

            string bookmark;
            using (var lite = new SqliteConnection("Data Source=" + file))
            {
                lite.Open();
                // The device keeps the price read before the update.
                Assert.Equal(1.5, Scalar(lite, "select Preis from abaTestArtikel"));
                bookmark = (string)Scalar(lite, "select Value from abaSyncBookmark where Property = '1.0'");
            }
            // the next sync fetches the rows newer than the bookmark
            using (var c = new SqlConnection(fx.Server.ConnectionString(db)))
            using (var cmd = new SqlCommand("SELECT count(*) FROM abaTestArtikel WHERE convert(bigint, Timestamp) > " + long.Parse(bookmark), c))
            {
                c.Open();
                Assert.Equal(1, Convert.ToInt32(cmd.ExecuteScalar()));
            }
        }

        /// <summary>
        /// Hands each call on to the connection and its commands, and changes a row once a table's rows are read.
        /// </summary>
        class ChangeAfterRead : RealProxy
        {
            readonly object target;
            readonly Action change;

            ChangeAfterRead(Type type, object target, Action change) : base(type)
            {
                this.target = target;
                this.change = change;
            }

            public static IDbConnection Wrap(IDbConnection conn, Action change) => (IDbConnection)new ChangeAfterRead(typeof(IDbConnection), conn, change).GetTransparentProxy();

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                // Every call is forwarded by reflection to the wrapped object. Commands handed out
                // by the connection are wrapped in turn so their Dispose is seen, and disposing
                // the command with text abaProcSyncGetInsertsValues runs change.
                var result = call.MethodBase.Invoke(target, call.Args);
                if (result is IDbCommand cmd)
                    result = new ChangeAfterRead(typeof(IDbCommand), cmd, change).GetTransparentProxy();
                else if (call.MethodName == "Dispose" && target is IDbCommand read && read.CommandText == "abaProcSyncGetInsertsValues")
                    change();
                // ReturnMessage hands back the result together with the argument array, so values
                // the real call wrote into it reach the caller.
                return new ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }

        static object Scalar(SqliteConnection c, string sql)
        {
            // Returns the first column of the first row as Microsoft.Data.Sqlite gives it: long
            // for integers, double for reals, string for text.
            using (var cmd = c.CreateCommand())
            {
                cmd.CommandText = sql;
                return cmd.ExecuteScalar();
            }
        }
    }
}
