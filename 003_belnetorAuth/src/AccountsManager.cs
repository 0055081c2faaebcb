/*
 * Account writes and password checks for one client app. RegisterAccount and UpdateAccount look
 * the account up through AccountsRepository.GetPasswordHash before they write. VerifyAccount,
 * which the password grant calls, recomputes the hash. Each stored hash is one string of the form
 * salt:hash, with both parts in Base64, made by the private hash pair.
 */
using System;
using System.Linq;
using System.Security.Cryptography;

namespace belnetor.Auth
{
    /// <summary>
    /// Registers and updates accounts; passwords are stored as salted PBKDF2 hashes.
    /// </summary>
    public static class AccountsManager
    {
        public static void RegisterAccount(AccountItem account)
        {
            if (string.IsNullOrEmpty(account.ClientAppId)) throw new ArgumentException("client_id is not set.");
            if (AccountsRepository.GetPasswordHash(account.ClientAppId, account.UniqName) != null)
                throw new InvalidOperationException("Account '" + account.UniqName + "' already exists.");
            AccountsRepository.Add(account, hash(account.Password));
        }

        public static void UpdateAccount(AccountItem account)
        {
            if (AccountsRepository.GetPasswordHash(account.ClientAppId, account.UniqName) == null)
                throw new InvalidOperationException("Account '" + account.UniqName + "' not found.");
            AccountsRepository.Update(account, hash(account.Password));
        }

        /// <summary>
        /// Splits the stored string at the colon, derives the hash again with its salt and compares
        /// the 32 bytes. A missing account or a null password gives false, not an exception.
        /// </summary>
        public static bool VerifyAccount(string clientAppId, string uniqName, string password)
        {
            var stored = AccountsRepository.GetPasswordHash(clientAppId, uniqName);
            if (stored == null || password == null) return false;
            var parts = stored.Split(':');
            var salt = Convert.FromBase64String(parts[0]);
            return hash(password, salt).SequenceEqual(Convert.FromBase64String(parts[1]));
        }

        private static string hash(string password)
        {
            var salt = new byte[16];
            using (var rng = RandomNumberGenerator.Create()) rng.GetBytes(salt);
            // A 16-byte salt gives 24 Base64 characters and the 32-byte hash gives 44, so the
            // stored value is 69 characters long.
            return Convert.ToBase64String(salt) + ":" + Convert.ToBase64String(hash(password, salt));
        }

        private static byte[] hash(string password, byte[] salt)
        {
            using (var pbkdf2 = new Rfc2898DeriveBytes(password, salt, 10000))
                return pbkdf2.GetBytes(32);
        }
    }
}
