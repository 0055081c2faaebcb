/*
 * Plain Dapper reads and writes of client apps keyed by Id. Dapper binds the item's Id, Secret and
 * Name properties to the parameters of the same names.
 */
using System.Collections.Generic;
using System.Linq;
using belnetor.Shared.Data;
using Dapper;

namespace belnetor.Auth
{
    /// <summary>
    /// Client apps in the table abaClientApps of the global connection's database.
    /// </summary>
    public static class ClientAppsRepository
    {
        public static List<ClientAppItem> GetAll()
        {
            // Loads every app, secrets included, in no set order.
            return ConnectionsManager.Instance.GlobalConnection.GetDbConnection().Query<ClientAppItem>("SELECT Id, Secret, Name FROM abaClientApps").ToList();
        }

        public static void Add(ClientAppItem item)
        {
            ConnectionsManager.Instance.GlobalConnection.GetDbConnection().Execute("INSERT INTO abaClientApps (Id, Secret, Name) VALUES (@Id, @Secret, @Name)", item);
        }

        public static void Update(ClientAppItem item)
        {
            // Id only selects the row and cannot be changed here.
            ConnectionsManager.Instance.GlobalConnection.GetDbConnection().Execute("UPDATE abaClientApps SET Secret = @Secret, Name = @Name WHERE Id = @Id", item);
        }

        public static void Delete(string id)
        {
            // Deleting an unknown id affects no row and raises nothing.
            ConnectionsManager.Instance.GlobalConnection.GetDbConnection().Execute("DELETE FROM abaClientApps WHERE Id = @id", new { id });
        }
    }
}
