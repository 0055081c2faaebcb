using System.Data;
using System.Data.SqlClient;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// A named database connection: the SQL login (Server, Database, User, Password), the Mandant,
    /// the Office Line login (OL*) and the DMS login.
    /// </summary>
    public class DataConnection
    {
        public string Name { get; set; }
        public string Token { get; set; }
        public string Server { get; set; }
        public string Database { get; set; }
        public string User { get; set; }
        public string Password { get; set; }
        public short ManId { get; set; }
        public string OLDatabase { get; set; }
        public string OLUser { get; set; }
        public string OLPassword { get; set; }
        public string DmsUser { get; set; }
        public string DmsPassword { get; set; }

        /// <summary>
        /// A new, closed SqlClient connection to Server/Database with the SQL login.
        /// </summary>
        public IDbConnection GetDbConnection()
        {
            var builder = new SqlConnectionStringBuilder
            {
                DataSource = Server,
                InitialCatalog = Database,
                UserID = User ?? "",
                Password = Password ?? ""
            };
            return new SqlConnection(builder.ConnectionString);
        }
    }
}
