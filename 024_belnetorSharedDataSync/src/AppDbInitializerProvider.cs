/*
 * Maps a database engine to its local file initializer; only Sqlite is handled, and any other
 * engine throws NotImplementedException.
 */
using System;

namespace belnetor.Shared.Data.Sync
{
    public static class AppDbInitializerProvider
    {
        public static IAppLocalDbInitializer Get(DatabaseEngine engine)
        {
            if (engine == DatabaseEngine.Sqlite) return new LocalDbInitializerSqlite();
            throw new NotImplementedException();
        }
    }
}
