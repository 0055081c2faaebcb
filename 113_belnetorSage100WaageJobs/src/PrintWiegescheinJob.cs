/*
 * Each unprinted statistic is joined to its filling order. One text slip named by the statistic id
 * is written for it, then the statistic is marked printed with -1.
 */
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Text;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Waage.Jobs
{
    /// <summary>
    /// Prints a weighing slip for every weighing statistic not printed yet, into the printer's
    /// spool folder (appSetting WiegescheinDrucker, else the temp folder's Wiegescheine).
    /// </summary>
    public class PrintWiegescheinJob : PrepareExecuteProcessBase
    {
        public PrintWiegescheinJob(Mandant man) : base(man)
        {
        }

        public override void Prepare()
        {
        }

        public override void Execute()
        {
            var drucker = ConfigurationManager.AppSettings["WiegescheinDrucker"];
            // A missing or empty setting falls back to a folder under the temp path.
            // CreateDirectory leaves an existing folder as it is.
            if (string.IsNullOrEmpty(drucker)) drucker = Path.Combine(Path.GetTempPath(), "Wiegescheine");
            Directory.CreateDirectory(drucker);
            const string sql = "select s.StatistikID, s.Anzahl, s.Mittelwert, s.Standardabweichung, s.AnzahlTU1, s.AnzahlTU2, s.Datum, a.Artikelnummer, a.Charge, a.Nennfuellmenge " +
                               "from abaVerpackVStatistik s inner join abaVerpackVAuftraege a on a.Mandant = s.Mandant and a.AuftragID = s.AuftragID " +
                               "where s.Mandant = @Mandant and s.IstGedruckt = 0 order by s.StatistikID";
            // ToList reads all rows before the loop updates the same table. Because of the inner
            // join, a statistic whose order row is missing is never printed.
            foreach (var s in Mandant.MainDevice.Query<dynamic>(sql, new { Mandant = Mandant.Id }).ToList())
            {
                var text = new StringBuilder()
                    .AppendLine("Wiegeschein " + s.StatistikID)
                    .AppendLine("Artikel: " + s.Artikelnummer + "  Charge: " + s.Charge)
                    .AppendLine("Nennfuellmenge: " + s.Nennfuellmenge)
                    .AppendLine("Anzahl: " + s.Anzahl + "  Mittelwert: " + s.Mittelwert + "  Standardabweichung: " + s.Standardabweichung)
                    .AppendLine("TU1: " + s.AnzahlTU1 + "  TU2: " + s.AnzahlTU2)
                    .AppendLine("Datum: " + s.Datum);
                // A slip of the same id overwrites the earlier file. The flag is set only after
                // the write, so a failed write leaves the statistic for the next run.
                File.WriteAllText(Path.Combine(drucker, "Wiegeschein_" + s.StatistikID + ".txt"), text.ToString());
                // The query selects IstGedruckt = 0, so a row set to -1 is not picked again. The
                // dynamic id is cast to int for the parameter.
                Mandant.MainDevice.Execute("update abaVerpackVStatistik set IstGedruckt = -1 where Mandant = @Mandant and StatistikID = @StatistikID", new { Mandant = Mandant.Id, StatistikID = (int)s.StatistikID });
            }
        }
    }
}
