using System;
using System.Linq;
using System.Text;
using System.Security.Cryptography;
using System.Security;
using System.Runtime.InteropServices;
using System.Data.SqlClient;

namespace belnetor.MDE.BelegeTools
{
    /// <summary>
    /// Provides methods for Encrypting a string
    /// </summary>
    public static class EncryptHelper
    {
        #region SecureString based Encryption

        /// <summary>
        /// Encrypts a sting, using the SecureString argument.
        /// </summary>
        /// <param name="input">The strings that should be encrypted</param>
        public static string EncryptString(SecureString input)
        {
            // LocalMachine scope lets only the same computer decrypt the value, under any account.
            // The text is encoded as UTF-16 before protection.
            byte[] encryptedData = ProtectedData.Protect(
                Encoding.Unicode.GetBytes(ToInsecureString(input)),
                null,
                DataProtectionScope.LocalMachine);
            return Convert.ToBase64String(encryptedData);
        }

        /// <summary>
        /// Encrypts a sting, using the arguments that is non SecureString
        /// </summary>
        /// <param name="input">The strings that should be encrypted</param>
        public static string EncryptString(string input)
        {
            if (input != null)
            {
                return EncryptString(ToSecureString(input));
            }
            else
                return null;
        }

        /// <summary>
        /// Decrypts a string into SecureString
        /// </summary>
        /// <param name="encryptedData">The data that should be decrypted</param>
        public static SecureString DecryptString(string encryptedData)
        {
            // Any failure, such as bad Base64 or data from another machine, yields an empty
            // SecureString instead of an exception.
            try
            {
                byte[] decryptedData = ProtectedData.Unprotect(
                    Convert.FromBase64String(encryptedData),
                    null,
                    DataProtectionScope.LocalMachine);
                return ToSecureString(Encoding.Unicode.GetString(decryptedData));
            }
            catch
            {
                return new SecureString();
            }
        }

        /// <summary>
        /// Decrypts a string into non SecureString
        /// </summary>
        /// <param name="encryptedData">The data that should be decrypted</param>
        public static string DecryptStringAsUnsecure(string encryptedData)
        {
            return ToInsecureString(DecryptString(encryptedData));
        }

        #endregion

        #region Functions that convert a SecureString (where the password is stored with encription) to String, and vise versa

        /// <summary>
        /// Converts a non-secure string into a secure string - where the secure string's value stored using this call
        /// is encypted
        /// </summary>
        /// <param name="input">The string that should be converted and encrypted</param>
        /// <returns>A Secure String that holds the value sent from the caller</returns>
        public static SecureString ToSecureString(string input)
        {
            // The result is read-only. A null input throws.
            SecureString secure = new SecureString();

            foreach (char c in input)
            {
                secure.AppendChar(c);
            }

            secure.MakeReadOnly();
            return secure;
        }

        /// <summary>
        /// Converts a Secure string that holds an encrypted value into a non-secure string i.e. when decrypts the value
        /// and converts it into a non-secure string.
        /// </summary>
        /// <param name="input">The string that should be decrypted and converted into a non-secure string</param>
        /// <returns></returns>
        public static string ToInsecureString(SecureString input)
        {
            string returnValue = string.Empty;
            // The unmanaged copy is zeroed and freed in finally, even if the copy to a managed
            // string fails.
            System.IntPtr ptr = System.Runtime.InteropServices.Marshal.SecureStringToBSTR(input);
            try
            {
                returnValue = System.Runtime.InteropServices.Marshal.PtrToStringBSTR(ptr);
            }
            finally
            {
                System.Runtime.InteropServices.Marshal.ZeroFreeBSTR(ptr);
            }
            return returnValue;
        }

        #endregion

        #region Password-in-Connection-String Encryption and Decryption

        /// <summary>
        /// Decrypts the password used in SQL connection strings.
        /// </summary>
        public static string DecryptPasswordInConnectionString(string connectionString)
        {
            // Returns an empty string for null or empty input, and the original string when
            // nothing is decrypted.
            if (string.IsNullOrEmpty(connectionString))
                return string.Empty;

            // parse into pieces
            string server;
            string database;
            string user;
            string pass;
            parseConnectionString(connectionString, out server, out database, out user, out pass);

            // Check
            if (!string.IsNullOrEmpty(user) && !string.IsNullOrEmpty(pass) && pass.Length >= 100)
            {
                bool decrypted = true;
                string realPass = string.Empty;
                try
                {
                    // Decrypt
                    realPass = EncryptHelper.DecryptStringAsUnsecure(pass);
                }
                catch
                {
                    decrypted = false;
                }
                // The decrypted password is replaced by plain text substitution of the encrypted
                // text.
                if (decrypted)
                {
                    // Replace crypted pass with original one
                    if (connectionString.IndexOf("\"") < 0) // quotes are not used in Conn String
                        connectionString = connectionString.Replace(pass, realPass);
                    else // quotes are used i.e. Password="gZdgd.dfdfs}dsdsds!" 
                        connectionString = connectionString.Replace("\"" + pass + "\"", realPass);
                }
            }
            return connectionString;
        }

        /// <summary>
        /// Simple parsing Connection String string into string pieces.
        /// </summary>
        private static void parseConnectionString(string connectionString, out string server, out string database, out string user, out string password)
        {
            server = null;
            database = null;
            user = null;
            password = null;

            if (string.IsNullOrEmpty(connectionString)) return;

            // Invalid connection string syntax throws ArgumentException from the builder.
            var builder = new SqlConnectionStringBuilder(connectionString);

            // Check if integrated security
            if (builder.IntegratedSecurity)
            { // check if use Integrated Security
                server = builder.DataSource;
                database = builder.InitialCatalog;
            }
            else
            { // or security with parameters
                server = builder.DataSource;
                database = builder.InitialCatalog;
                user = builder.UserID;
                password = builder.Password;
            }
        }

        #endregion

    }
}
