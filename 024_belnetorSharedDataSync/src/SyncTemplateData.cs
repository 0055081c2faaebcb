/*
 * Reads the sync template tables on a SQL Server connection and turns them into scripts and
 * queries. GetSyncTemplate loads an app version's template with its tables and their columns, and
 * caches it by connection string, app and version. The other methods build on it. They produce the
 * Sqlite create-table and index scripts, fetch generated insert statements from stored procedures,
 * read rows changed since a bookmark, and read the server's current row version, which serves as
 * that bookmark.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;
using NLog;

namespace belnetor.Shared.Data.Sync
{
    public static class SyncTemplateData
    {
        static readonly Logger logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Entries never expire. A later load with refreshCache replaces an entry, and the cache is
        /// shared by all threads in the process.
        /// </summary>
        private static readonly ConcurrentDictionary<string, SyncVersionTemplate> _cache = new ConcurrentDictionary<string, SyncVersionTemplate>();
        public static string GetFileExtension(DatabaseEngine engine)
        {
            switch (engine)
            {
                case DatabaseEngine.SqlServer:
                    return "db";
                case DatabaseEngine.Sqlite:
                    return "db";
                default:
                    // Any other engine gets an empty extension, so a built file name ends in a
                    // bare dot.
                    return "";
            }
        }
        private static string GetKey(string key, string app, string version)
        {
            // Example: connection string "cs", app "Shop" and version "2" give the key
            // "cs_Shop_2", so the same app version on two servers is cached twice.
            return key + "_" + app + "_" + version;
        }

        public static IEnumerable<SyncVersionTemplate> GetSyncTemplateVersions(IDbConnection conn, IDbTransaction trans)
        {
            var sql = "select * from abaSyncVersionTemplate";
            return conn.Query<SyncVersionTemplate>(sql, transaction: trans);
        }
        public static SyncVersionTemplate GetSyncTemplate(IDbConnection conn, IDbTransaction trans, string appName, string appVersion, bool refreshCache = false, bool throwExceptionIfNotFound = true)
        {
            var key = GetKey(conn.ConnectionString, appName, appVersion);

            // The cached instance itself is returned, so a change to it is seen by every later
            // caller.
            if (!refreshCache && _cache.TryGetValue(key, out var templateFromCache))
                return templateFromCache;
            
            var sql = "select * from abaSyncVersionTemplate where AppName = @appName and AppVersion = @appVersion";
            var template = conn.QueryFirstOrDefault<SyncVersionTemplate>(sql, new {appName , appVersion }, trans);
            if (template == null)
            {
                // With throwExceptionIfNotFound false, the method returns null and caches nothing.
                if (throwExceptionIfNotFound)
                    throw new ArgumentOutOfRangeException("No template defined for App: " + appName + " Version: " +
                                                          appVersion);
                return null;
            }

            sql = "select * from abaSyncTablesTemplate where AppId = @appId";
            // Tables are loaded by the template's AppId, not by name and version.
            template.Tables = conn.Query<SyncTableTemplateItem>(sql, new {appId = template.AppId}, trans).ToList();
            
            sql = "select * from abaSyncTablesColumnsTemplate where AppId = @appId";
            // All columns of the app are read in one query and then split by table name. A table
            // with no matching columns gets an empty list, which SelectStatement turns into select
            // *.
            var columns = conn.Query<SyncTableColumnTemplateItem>(sql, new {appId = template.AppId}, trans).ToList();
            foreach (var table in template.Tables)
                table.Columns = columns.Where(c => c.TableName == table.TableName).ToList();


            // Replaces any earlier entry for the same key with the newly loaded template.
            _cache.AddOrUpdate(key, template, (k, oldValue) => template);

            return template;
        }
        public static IEnumerable<T> Get<T>(IDbConnection conn, IDbTransaction trans, SyncRequest request) where T: new()
        {
            try
            {
                var template = SyncTemplateData.GetSyncTemplate(conn, trans,request.AppName, request.AppVersion, false);
                if (template == null)
                    throw new KeyNotFoundException(request.AppName + "_" + request.AppVersion + "_" + request.TableName);
                
                var tableTemplate = template.Tables.FirstOrDefault(t => t.TableName == request.TableName);
                if (tableTemplate == null)  
                    throw new KeyNotFoundException(request.AppName + "_" + request.AppVersion + "_" + request.TableName);
                
                var sql = tableTemplate.SelectStatement;

                // Only a positive bookmark narrows the query.
                if (request.Bookmark > 0)
                {
                    // This relies on FilterOffline carrying its own where clause. Example: table
                    // Orders with no filter and bookmark 5000 appends " where Orders.Timestamp >=
                    // CONVERT(timestamp,CONVERT(bigint, @bookmark))", and the >= means rows at
                    // exactly the bookmark come back again.
                    var whereOrAnd = string.IsNullOrWhiteSpace(tableTemplate.FilterOffline) ? " where " : " and ";
                    sql += $" {whereOrAnd} {tableTemplate.TableName}.Timestamp >= CONVERT(timestamp,CONVERT(bigint, @bookmark))";
                }
                var parameter = new DynamicParameters();
                // The bookmark parameter is always added, even when the SQL does not use it.
                // Request parameters are added after it.
                parameter.Add("bookmark", request.Bookmark);
                if (request.RequestParameters != null)
                {
                    foreach (var key in request.RequestParameters.Keys)
                        parameter.Add(key, request.RequestParameters[key]);

                }
                return DapperIntegration.QueryWithUserFields<T>(conn, sql, parameter, trans, false);
            }
            catch (Exception e)
            {
                // The error is logged and then rethrown with its original stack.
                logger.Error(e, e.Message);
                throw;
            }
        }

        /// <summary>
        /// Get the sqlserver row version in big int format
        /// </summary>
        /// <returns>row version (@@DBTS)</returns>
        public static long GetBookmark(IDbConnection conn, IDbTransaction trans)
        {
            // @@DBTS is the database's last used rowversion, converted to bigint so it fits a long
            // and can be compared with Timestamp columns later.
            return conn.ExecuteScalar<long>("SELECT convert(bigint, @@DBTS);", null, trans);
        }

        static string CreateSyncBookmarkTableScriptSqlite()
        {
            // The primary key on Property is what lets SyncBookmark's ON CONFLICT(Property) upsert
            // work.
            return "create table abaSyncBookmark(Property text not null, [Value] text null, primary key(Property))";
        }
        public static IEnumerable<string> GetCreateDbScript(IDbConnection conn, IDbTransaction trans, string appName, string appVersion, DatabaseEngine dbEngine)
        {
            switch (dbEngine)
            {
                case DatabaseEngine.Sqlite:
                {
                    // The bookmark table is created first, ahead of the per-table scripts.
                    var list = new List<string>()
                    {
                        CreateSyncBookmarkTableScriptSqlite(),
                    };
                    
                    // The server-side function generates one Sqlite create script per template
                    // table of the app version.
                    var sql = "select dbo.abafSyncCreateTableSqlight(v.AppId, t.TableName) SqlightScript " +
                                 "from abaSyncVersionTemplate v " +
                                 " inner join abaSyncTablesTemplate t on v.AppId = t.AppId " +
                                 " Where v.AppName = @appName and v.AppVersion = @appVersion";
                    // Rows from the function are added as returned, and CreateLocalDbFile skips
                    // any that are empty.
                    list.AddRange(conn.Query<string>(sql, new {appName, appVersion}, trans));

                    return list;
                }
                default:
                    throw new NotSupportedException(dbEngine.ToString());
            }
        }
        public static IEnumerable<string> GetCreateIndex(IDbConnection conn, IDbTransaction trans, string appName, string appVersion, DatabaseEngine dbEngine)
        {
            switch (dbEngine)
            {
                case DatabaseEngine.Sqlite:
                {
                    // The cross apply lets each table yield zero, one or several index statements.
                    var sql = "select indexText " +
                              "from abaSyncVersionTemplate v " +
                              " inner join abaSyncTablesTemplate t " +
                              "   on v.AppId = t.AppId " +
                              " cross apply dbo.abafSyncCreateIndexSqlight(v.AppId, t.TableName) " +
                              " Where v.AppName = @appName and v.AppVersion = @appVersion";
                    return conn.Query<string>(sql, new {appName, appVersion}, trans).ToList();
                }
                default:
                    throw new NotSupportedException(dbEngine.ToString());
            }
        }

        public static IEnumerable<string> GetInserts(IDbConnection conn, IDbTransaction trans,
            SyncVersionTemplate template, SyncTableTemplateItem table )
        {
            // Each returned string is one complete insert statement for one source row, which
            // SyncLocalDb executes one at a time.
            return conn.Query<string>("abaProcSyncGetInserts", new
            {
                appId = table.AppId,
                appVersion = template.AppVersion,
                tableName = table.TableName,
                join = table.TableJoin,
                filter = table.FilterOffline
            }, trans, commandType: CommandType.StoredProcedure);
        }
        
        
        public static IEnumerable<string> GetInsertsValues(IDbConnection conn, IDbTransaction trans,
            SyncVersionTemplate template, SyncTableTemplateItem table )
        {
            // The first returned row is the column list and each later row is one value tuple,
            // which SyncLocalDbValues joins into a single insert.
            return conn.Query<string>("abaProcSyncGetInsertsValues", new
            {
                appId = table.AppId,
                appVersion = template.AppVersion,
                tableName = table.TableName,
                join = table.TableJoin,
                filter = table.FilterOffline
            }, trans, commandType: CommandType.StoredProcedure);
        }
    }




}
