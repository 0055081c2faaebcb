/*
 * Carries what a sync call asks for: app, version, engine, table, a bookmark and named parameters
 * passed through to the queries.
 */
using System.Collections.Generic;

namespace belnetor.Shared.Data.Sync
{
    public class SyncRequest
    {
        public string AppName { get; set; }
        public string AppVersion { get; set; }
        public DatabaseEngine DatabaseEngine { get; set; }
        public string TableName { get; set; }
        public string TypeIdentifier { get; set; }

        /// <summary>
        /// SyncTemplateData.Get filters by Timestamp only when this is above zero. Zero or a
        /// negative value returns all rows.
        /// </summary>
        public long Bookmark { get; set; }
        public Dictionary<string,object> RequestParameters { get; set; }
    }
    
    
}
