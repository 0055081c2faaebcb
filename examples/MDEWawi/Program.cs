// Example of the host's part for 013/014: the ERP database that 014 signs in to, in the SQL Server
// stand-in (SAGEDE_SQLSERVER). OLDemoFood51 holds the host tables and a sales/purchase price of
// article 00100041 for company 88; OLDemoLeer holds the host tables only (every article unknown).
using System;
using System.Data.SqlClient;
using System.IO;
using Sagede.OfficeLine.Data;

namespace MDEWawiHostSetup
{
    static class Program
    {
        static void Execute(string database, string sql)
        {
            using (var c = new SqlConnection(HostDatabase.ConnectionString(database, "sa", "")))
            using (var cmd = new SqlCommand(sql, c)) { c.Open(); cmd.ExecuteNonQuery(); }
        }

        static void Main()
        {
            var hostTables = Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sql", "Tables"), "Host*.sql");
            foreach (var database in new[] { "OLDemoFood51", "OLDemoLeer" })
            {
                Execute("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = '" + database + "') DROP DATABASE " + database);
                Execute("master", "CREATE DATABASE " + database);
                foreach (var table in hostTables) Execute(database, File.ReadAllText(table));
            }
            Execute("OLDemoFood51", "INSERT INTO HostPreise (Mandant, Bereich, Artikelnummer, AuspraegungID, Konto, Preisliste, Einzelpreis, Rabattsatz) VALUES (88, 'VK', '00100041', 0, NULL, 1, 12.50, 5)");
            Execute("OLDemoFood51", "INSERT INTO HostPreise (Mandant, Bereich, Artikelnummer, AuspraegungID, Konto, Preisliste, Einzelpreis, Rabattsatz, Preiseinheit) VALUES (88, 'EK', '00100041', 0, NULL, 0, 8.00, 3, 1)");
            Console.WriteLine("Databases OLDemoFood51 (article 00100041: 12.50, 5 % for company 88) and OLDemoLeer set up.");
        }
    }
}
