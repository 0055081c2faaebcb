/*
 * Imports weighing statistics from files in a folder. Each VerpackVStatistik element becomes one
 * row of abaVerpackVStatistik, tagged with its file's name, and each file is archived after its
 * rows are in.
 */
using System;
using System.Globalization;
using System.IO;
using System.Xml.Linq;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Waage.Jobs
{
    /// <summary>
    /// Reads the scale's weighing statistics: every file with the extension in the folder holds
    /// VerpackVStatistik elements (attributes AuftragID, Anzahl, Mittelwert, Standardabweichung,
    /// AnzahlTU1, AnzahlTU2, Datum); a read file moves to the sub-folder Archiv.
    /// </summary>
    public class ImportVerpackVJob : PrepareExecuteProcessBase
    {
        public ImportVerpackVJob(Mandant man, string folder, string extension) : base(man)
        {
            Folder = folder;
            Extension = extension;
        }

        public string Folder { get; }
        public string Extension { get; }

        public override void Prepare()
        {
        }

        public override void Execute()
        {
            // A missing folder is no error; the run just ends.
            if (!Directory.Exists(Folder)) return;
            var archiv = Path.Combine(Folder, "Archiv");
            // The pattern is "*" plus the extension, e.g. ".xml" gives "*.xml". An extension
            // without its dot also matches names that merely end in those letters.
            foreach (var file in Directory.GetFiles(Folder, "*" + Extension))
            {
                var doc = XDocument.Load(file);
                // Elements are found at any depth. AuftragID is required: the explicit cast throws
                // when the attribute is missing. The other numbers default to 0 and Datum to null.
                foreach (var s in doc.Descendants("VerpackVStatistik"))
                    Mandant.MainDevice.Execute("insert into abaVerpackVStatistik (Mandant, AuftragID, Anzahl, Mittelwert, Standardabweichung, AnzahlTU1, AnzahlTU2, Datum, Datei) values (@Mandant, @AuftragID, @Anzahl, @Mittelwert, @Standardabweichung, @AnzahlTU1, @AnzahlTU2, @Datum, @Datei)",
                        new
                        {
                            Mandant = Mandant.Id, AuftragID = (int)s.Attribute("AuftragID"), Anzahl = (int?)s.Attribute("Anzahl") ?? 0,
                            Mittelwert = (decimal?)s.Attribute("Mittelwert") ?? 0, Standardabweichung = (decimal?)s.Attribute("Standardabweichung") ?? 0,
                            AnzahlTU1 = (int?)s.Attribute("AnzahlTU1") ?? 0, AnzahlTU2 = (int?)s.Attribute("AnzahlTU2") ?? 0,
                            Datum = (DateTime?)s.Attribute("Datum"), Datei = Path.GetFileName(file)
                        });
                // The file moves only after all its rows are inserted. A load or insert error
                // stops the run and leaves the file in place, so the next run reads it again,
                // along with rows it already wrote.
                Directory.CreateDirectory(archiv);
                var target = Path.Combine(archiv, Path.GetFileName(file));
                // An archived file of the same name is replaced.
                if (File.Exists(target)) File.Delete(target);
                File.Move(file, target);
            }
        }
    }
}
