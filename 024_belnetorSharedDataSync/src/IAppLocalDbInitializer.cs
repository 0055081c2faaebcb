/*
 * Declares the database engines and the contract for building a local database file from a source
 * connection and a sync request.
 */
using System.Data;

namespace belnetor.Shared.Data.Sync
{
    public enum DatabaseEngine
    {
        SqlServer,
        Sqlite
    };
    public interface IAppLocalDbInitializer
    {
        string DbFilePath { get; }
        void CreateLocalDbFile(string path, IDbConnection sourceConn, SyncRequest request);
    }


    
}
