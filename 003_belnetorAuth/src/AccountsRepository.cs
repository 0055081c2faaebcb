/*
 * Dapper queries on the global connection's database for accounts, each found by the pair
 * ClientAppId and UniqName. Add and Update take a finished hash string from the caller and never
 * touch the plain Password.
 */
using System.Collections.Generic;
using System.Linq;
using belnetor.Shared.Data;
using Dapper;

namespace belnetor.Auth
{
    /// <summary>
    /// Accounts in the table abaAccounts of the global connection's database, per client app.
    /// </summary>
    public static class AccountsRepository
    {
        public static List<AccountItem> GetAll(string clientAppId)
        {
            // PasswordHash is not selected, so the listed items carry no hash. An app with no
            // accounts gives an empty list.
            return ConnectionsManager.Instance.GlobalConnection.GetDbConnection()
                .Query<AccountItem>("SELECT ClientAppId, UniqName, Name FROM abaAccounts WHERE ClientAppId = @clientAppId ORDER BY UniqName", new { clientAppId }).ToList();
        }

        internal static string GetPasswordHash(string clientAppId, string uniqName)
        {
            // Returns null when no row matches, which AccountsManager reads as account not found.
            return ConnectionsManager.Instance.GlobalConnection.GetDbConnection()
                .QueryFirstOrDefault<string>("SELECT PasswordHash FROM abaAccounts WHERE ClientAppId = @clientAppId AND UniqName = @uniqName", new { clientAppId, uniqName });
        }

        internal static void Add(AccountItem account, string passwordHash)
        {
            ConnectionsManager.Instance.GlobalConnection.GetDbConnection().Execute(
                "INSERT INTO abaAccounts (ClientAppId, UniqName, Name, PasswordHash) VALUES (@ClientAppId, @UniqName, @Name, @passwordHash)",
                new { account.ClientAppId, account.UniqName, account.Name, passwordHash });
        }

        internal static void Update(AccountItem account, string passwordHash)
        {
            // Name is overwritten too, so a caller must send the current name along with a new
            // password.
            ConnectionsManager.Instance.GlobalConnection.GetDbConnection().Execute(
                "UPDATE abaAccounts SET Name = @Name, PasswordHash = @passwordHash WHERE ClientAppId = @ClientAppId AND UniqName = @UniqName",
                new { account.ClientAppId, account.UniqName, account.Name, passwordHash });
        }

        public static void Delete(string clientAppId, string uniqName)
        {
            var count = ConnectionsManager.Instance.GlobalConnection.GetDbConnection()
                .Execute("DELETE FROM abaAccounts WHERE ClientAppId = @clientAppId AND UniqName = @uniqName", new { clientAppId, uniqName });
            // Execute returns the number of affected rows. 0 means the app had no account with
            // that name.
            if (count == 0) throw new KeyNotFoundException("Account '" + uniqName + "' not found.");
        }
    }
}
