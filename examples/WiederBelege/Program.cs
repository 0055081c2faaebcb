// Example of the host's part for 021/033: a company database in the SQL Server stand-in
// (SAGEDE_SQLSERVER) with a monthly sales template, then the macro worker runs the processes
// "MacroProcessIntervall" and "MacroProcessCreateBelege" by name with their parameters.
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using Sagede.OfficeLine.Data;
using Sagede.OfficeLine.Engine;
using Sagede.Shared.RealTimeData;
using Sagede.Shared.RealTimeData.Common;
using Sagede.Shared.Tools;

namespace WiederBelegeExample
{
    /// <summary>
    /// Rebuilds the WiederBelege database, seeds one sales contract and runs two macro processes on
    /// company 1, printing chosen result items.
    /// </summary>
    static class Program
    {
        /// <summary>
        /// One connection per statement; a script is sent whole, so each file must be a single
        /// batch without GO lines.
        /// </summary>
        static void Execute(string database, string sql)
        {
            using (var c = new SqlConnection(HostDatabase.ConnectionString(database, "sa", "")))
            using (var cmd = new SqlCommand(sql, c)) { c.Open(); cmd.ExecuteNonQuery(); }
        }

        /// <summary>
        /// cancel and message start as false and empty and come back from the worker; the process
        /// name is printed alone, or with the message if cancelled, and then each name in show is
        /// printed with its value from the result, e.g. "  _JobID = '...'".
        /// </summary>
        static void Run(Mandant mandant, string process, NamedParameters parameters, params string[] show)
        {
            bool cancel = false;
            string message = "";
            var result = MacroWorker.Execute(mandant, process, parameters, ref cancel, ref message);
            Console.WriteLine(process + (cancel ? " cancelled: " + message : ""));
            foreach (var name in show) Console.WriteLine("  {0} = '{1}'", name, result.TryGetItem(name).Value);
        }

        static void Main()
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            // Dropping first lets the example run again from an empty database.
            Execute("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = 'WiederBelege') DROP DATABASE WiederBelege");
            Execute("master", "CREATE DATABASE WiederBelege");
            // The table scripts run first, then the three named scripts in the order listed.
            foreach (var script in Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(new[] { "abaVkBelegeDatum", "abaEkBelegeDatum", "abaTmpBelegeFehler" }.Select(t => Path.Combine(folder, "Sql", t + ".sql"))))
                Execute("WiederBelege", File.ReadAllText(script));
            // Contract BelegID 1 has the same interval, detail, period and end date as the
            // parameters below, which refer to it through _BelID 1.
            Execute("WiederBelege", "INSERT INTO abaVkBelegeDatum (Mandant, BelegID, BelegArt, BelegDatum, IntervallIndex, Detail1, Periode, Vertragsbeginn, EndeDatum, naechstesBelegdatum, Ausgabetext) " +
                                    "VALUES (1, 1, 'VFR', '2027-01-01', 2, 1, 1, '2027-01-01', '2027-06-30', '2027-01-15', 'Januar 2027')");

            using (var session = ApplicationEngine.CreateSession("WiederBelege", ApplicationToken.Abf, null, new NamePasswordCredential("sa", ""), SessionBehavior.None))
            using (var mandant = session.CreateMandant(1))
            {
                // A next date past the end date is dropped; a new next date needs the licence.
                foreach (var next in new[] { "2027-06-30", "2027-07-15", "" })
                {
                    // A fresh set on each pass, so the three calls differ only in _NextBelegdatum:
                    // the end date itself, a date after it, and empty.
                    var p = new NamedParameters();
                    p.Add("_Method", "CalculateNextBelegdatum");
                    p.Add("_Erfassungsart", 0);
                    p.Add("_BelID", 1);
                    p.Add("_LastBelegdatum", "2027-06-15");
                    p.Add("_IntervallIndex", 2);
                    p.Add("_Detail1", 1);
                    p.Add("_Detail2", 0);
                    p.Add("_Detail3", 0);
                    p.Add("_Vertragsbeginn", "2027-01-01");
                    p.Add("_Vertragsende", "2027-12-31");
                    p.Add("_EndeDatum", "2027-06-30");
                    p.Add("_Zeitperiode", 1);
                    p.Add("_Ausgabetext", "Juli 2027");
                    p.Add("_NextBelegdatum", next);
                    p.Add("_IstAutoBelegtext", true);
                    p.Add("_DateEnd", "2027-06-30");
                    Console.Write("_NextBelegdatum '" + next + "': ");
                    Run(mandant, "MacroProcessIntervall", p, "_NextBelegdatum", "_Ausgabetext");
                }

                // The second process runs with an empty creation date and _JobID 0; the _JobID in
                // its result is printed.
                var create = new NamedParameters();
                create.Add("_Erfassungsart", 0);
                create.Add("_DatumBelegerstellung", "");
                create.Add("_JobID", 0);
                create.Add("_BelID", 1);
                Run(mandant, "MacroProcessCreateBelege", create, "_JobID");
            }
        }
    }
}
