/*
 * Creates a Sqlite file from the sync templates stored behind a source connection.
 * CreateLocalDbFile removes any old file and opens a new one. In a single transaction it then runs
 * the create-table scripts and the index scripts, writes the source bookmark and copies each
 * template table's rows. SyncLocalDbValues sends each table as one multi-row insert, and
 * SyncLocalDb executes one statement per row. Both write the bookmark through SyncBookmark before
 * any table is read.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using Dapper;
using Microsoft.Data.Sqlite;
using NLog;


namespace belnetor.Shared.Data.Sync
{
    class LocalDbInitializerSqlite : IAppLocalDbInitializer
    {
        static readonly Logger logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Set at the start of each CreateLocalDbFile call to the path being written.
        /// </summary>
        public string DbFilePath { get; private set; }

        public void CreateLocalDbFile(string path, IDbConnection sourceConn, SyncRequest request)
        {
            
            Stopwatch sw = Stopwatch.StartNew();
            
            DbFilePath = path;

            // The file is deleted first so the create-table scripts run against an empty file
            // instead of failing on tables that already exist.
            if (File.Exists(DbFilePath))
                File.Delete(DbFilePath);

            using (var conn = new SqliteConnection("Data Source=" + DbFilePath))
            {
                // The template is loaded, or taken from the cache, before any DDL runs. It
                // supplies the table list for the data copy.
                var template = SyncTemplateData.GetSyncTemplate(sourceConn, null, request.AppName, request.AppVersion);
                
                //Open file and create sync table
                conn.Open();
                // Schema, indexes, bookmark and data share one transaction. If any statement
                // throws, the transaction is disposed without Commit and none of this run's writes
                // are kept.
                using (var trans = conn.BeginTransaction())
                {
                    // Create Db from Template

                    var ddl = SyncTemplateData.GetCreateDbScript(sourceConn, null, request.AppName, request.AppVersion,
                        DatabaseEngine.Sqlite);
                    // Empty script entries returned for a table are skipped.
                    foreach (var item in ddl)
                        if(!string.IsNullOrEmpty(item))
                            conn.Execute(item, request.RequestParameters, trans);

                    ddl = SyncTemplateData.GetCreateIndex(sourceConn, null, request.AppName, request.AppVersion,
                        DatabaseEngine.Sqlite).ToList();
                    // Unlike the table scripts, index statements are executed without an empty
                    // check.
                    foreach (var item in ddl)
                        conn.Execute(item, request.RequestParameters, trans);

                    // The null source transaction means the source reads run outside any
                    // transaction.
                    SyncLocalDbValues(sourceConn, null, conn, trans, template, request.RequestParameters);

                    trans.Commit();
                }
                conn.Close();
            }
            sw.Stop();
            logger.Info($"CreateLocalDbFile '{Path.GetFileName(DbFilePath)}' Duration: {sw.ElapsedMilliseconds} ms.");
        }

        /// <summary>
        /// Writes each table with one statement per row, after the bookmark taken before the
        /// first table is read.
        /// </summary>
        void SyncLocalDb(IDbConnection sourceConn, IDbTransaction sourceTrans, IDbConnection destConn, IDbTransaction destTrans, SyncVersionTemplate template, DynamicParameters parameters)
        {
            //write bookmark
            SyncBookmark(sourceConn, sourceTrans, destConn, destTrans, template.AppVersion);

            //Sync table to file
            foreach (var table in template.Tables)
            {
                // Each returned string is a complete statement and is executed as is.
                var inserts = SyncTemplateData.GetInserts(sourceConn, sourceTrans, template, table);
                foreach (var insert in inserts)
                    destConn.Execute(insert, parameters, destTrans);
            }
        }
        void SyncLocalDbValues(IDbConnection sourceConn, IDbTransaction sourceTrans, IDbConnection destConn, IDbTransaction destTrans, SyncVersionTemplate template, Dictionary<string, object> parameters)
        {
            // Written once, before the tables are read, so rows changed while they are being read
            // get a later version and the next sync still fetches them.
            SyncBookmark(sourceConn, sourceTrans, destConn, destTrans, template.AppVersion);

            //Sync table to file
            foreach (var table in template.Tables)
            {
                // The procedure's first row is the column list and each later row is one value
                // tuple. A count of one or zero means the table has no rows to copy.
                var inserts = SyncTemplateData.GetInsertsValues(sourceConn, sourceTrans, template, table).ToList();
                if(inserts.Count <= 1) continue;
                
                // Example: the rows "Id,Name", "1,'a'" and "2,'b'" for table T produce insert into
                // T (Id,Name) values (1,'a'),(2,'b');
                var sql = new StringBuilder("insert into " + table.TableName + " (" + inserts[0] + ") values (");
                sql.Append(string.Join("),(",inserts.Skip(1)));
                sql.Append(");");

                destConn.Execute(sql.ToString(), parameters, destTrans);
            }
        }

        void SyncBookmark(IDbConnection sourceConn, IDbTransaction sourceTrans, IDbConnection destConn, IDbTransaction destTrans, string version)
        {
            // The bookmark is the source's @@DBTS row version, read through GetBookmark.
            var bookmark = SyncTemplateData.GetBookmark(sourceConn, sourceTrans);

            // Property is the key of the bookmark table, so writing the same app version again
            // replaces its value instead of adding a second row.
            const string upsert =
                "insert into abaSyncBookmark (Property, [Value]) Values (@version, @value)" +
                "ON CONFLICT(Property) DO UPDATE SET [Value] = @value;"; // sqlite peculiar way of doing it

            // The version string becomes the Property and the bookmark is stored as text.
            destConn.Execute(upsert, new {version, value = bookmark.ToString()}, destTrans);
        }
    }
}
