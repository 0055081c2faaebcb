/*
 * Holds the settings for syncing one table of an app version, plus three callbacks that each
 * receive a connection, a transaction and an item.
 */
using System;
using System.Data;

namespace belnetor.Shared.Data.Sync
{
    public class SyncItemDefinition
    {
        public string App { get; set; }
        public string Version { get; set; }
        public string Table { get; set; }
        public Type ItemType { get; set; }
        public short HierarchieLevel { get; set; }
        /// <summary>
        /// Set only through the property, because the full constructor does not take it.
        /// </summary>
        public string BulkIgnoreProperties { get; set; }

        public Action<IDbConnection, IDbTransaction, object> ClearTableCallback;
        public Action<IDbConnection, IDbTransaction, object> DeleteCallBack;
        public Action<IDbConnection, IDbTransaction, object> UpsertCallBack;

        /// <summary>
        /// Leaves every property and callback unset, so they are filled through setters or an
        /// object initializer.
        /// </summary>
        public SyncItemDefinition()
        {

        }

        /// <summary>
        /// Copies each argument into the field or property of the same meaning.
        /// BulkIgnoreProperties stays null.
        /// </summary>
        public SyncItemDefinition(string app, string version, string table, Type itemType, short hierarchieLevel,
            Action<IDbConnection, IDbTransaction, object> clearTableCallback,
            Action<IDbConnection, IDbTransaction, object> deleteCallBack,
            Action<IDbConnection, IDbTransaction, object> upsertCallBack)
        {
            
            App = app;
            Version = version;
            Table = table;
            ItemType = itemType;
            HierarchieLevel = hierarchieLevel;
            ClearTableCallback = clearTableCallback;
            DeleteCallBack = deleteCallBack;
            UpsertCallBack = upsertCallBack;
        }
    }
}
