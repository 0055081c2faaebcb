/*
 * Checks the save of a document captured in live scan mode against a local SQL server. The header
 * and one position are sent while scanning, and then the full save runs. The server must end up
 * with one header, one position that joins to it, and a capture start no later than the capture
 * end. Each stage's queued statements are flushed with SendSql before the next stage.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Serialization;
using belnetor.MDE.Device.App;
using SqlServerStandIn;
using Xunit;

namespace MdeDevice.Tests
{
    /// <summary>Saving a live document (ScanModus 1): header and positions went to the server while scanning; the save replaces them.</summary>
    [Collection("device folder")]
    public class LiveSaveTests
    {
        [Fact]
        public void ASavedLiveDocumentLeavesNoPositionWithoutItsHeaderAndKeepsItsCaptureStart()
        {
            using (DeviceFolder folder = new DeviceFolder())
            using (Server server = Server.Start(0, Path.Combine(folder.Path, "data")))
            {
                string cs = ServerProcedureTests.Database(server, "SqlFiles/abaSync_abaMdeBelegerfassungCE35.sql", "SqlFiles/abaMdeBelege.sql", "SqlFiles/abaMdeGeraetDaten.sql",
                    "SqlFiles/abaEigenschaften.sql", "Tables/USysClassFields.sql");
                SollbelegTests.Exec(cs, "INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MaxAnzahlPositionen, MaxMenge, ScanModus)"
                    + " VALUES ('WEL', 'Wareneingang live', -1, 1, 1, 1, 0, -1, 0, 99, 100000, 1)");
                DBManager db = SollbelegTests.Device(folder, server, cs);
                Konfigurator konfigurator = db.Konfiguration;
                // SendSql checks the host on ServerPort before it connects to Server (a named instance with its port)
                konfigurator.Server = @"127.0.0.1\MDE," + server.Port;
                konfigurator.ServerPort = server.Port.ToString();
                konfigurator.Settings.Online = true;
                Mandant mandant = new Mandant(1, 2026, db);
                Tools tools = new Tools(db, 1);
                Belegarten belegarten = new Belegarten(db, tools, 1);
                belnetor.MDE.Device.App.Session session = new belnetor.MDE.Device.App.Session(db, mandant, belegarten, tools);
                session.InitSession(1, belegarten.GetBelegart("WEL"), "Lager1", konfigurator.MachineID);
                // The final range check subtracts another second from this mark, giving two
                // seconds of slack before the document is created.
                DateTime start = DateTime.Now.AddSeconds(-1);
                // Opens the new document; the device object is created without running its
                // constructor.
                Assert.True(session.NeuerBeleg(0, string.Empty, (MDEGeraet)FormatterServices.GetUninitializedObject(typeof(MDEGeraet))));
                Beleg beleg = session.aktuellerBeleg;

                // the live start as erzeuge_Beleg makes it (frmMain.BelegErzeugen.cs): the header on the server is the parked copy
                beleg.SperrStatus = 1;
                beleg.SaveLiveBeleg();
                // Parked machine, session and id equal the document's own, so the parked copy and
                // the document being saved share one key on the server.
                beleg.IstGeparkteBeleg = true;
                beleg.ParkenMachineID = beleg.MachineID;
                beleg.ParkenSessionID = beleg.SessionID;
                beleg.ParkenMdeBelID = beleg.MdeBelID;
                BelegPosition pos = beleg.InitBelegPosition();
                pos.Artikelnummer = "A100";
                pos.Menge = pos.MengeBasis = 3;
                pos.SaveLiveBelegPosition();
                // Pushes the live header and position to the server before the final save, so the
                // save has rows to replace.
                db.SendSql();

                // SaveBeleg queues its own statements, which the second SendSql sends.
                beleg.SaveBeleg(null);
                db.SendSql();

                // One header and one position in total, and the join on all four key columns finds
                // that position under the header, so no duplicate or orphan remains.
                Assert.Equal(1, Convert.ToInt32(SollbelegTests.Scalar(cs, "SELECT COUNT(*) FROM abaMdeBelege")));
                Assert.Equal(1, Convert.ToInt32(SollbelegTests.Scalar(cs, "SELECT COUNT(*) FROM abaMdeBelegePositionen p JOIN abaMdeBelege b"
                    + " ON b.Mandant = p.Mandant AND b.MachineID = p.MachineID AND b.SessionID = p.SessionID AND b.MdeBelID = p.MdeBelID")));
                Assert.Equal(1, Convert.ToInt32(SollbelegTests.Scalar(cs, "SELECT COUNT(*) FROM abaMdeBelegePositionen")));
                // MdeErfassungBeginn must lie between just before the document was created and
                // MdeErfassungEnde, showing the save kept the original capture start.
                DateTime beginn = Convert.ToDateTime(SollbelegTests.Scalar(cs, "SELECT MdeErfassungBeginn FROM abaMdeBelege"));
                Assert.InRange(beginn, start.AddSeconds(-1), Convert.ToDateTime(SollbelegTests.Scalar(cs, "SELECT MdeErfassungEnde FROM abaMdeBelege")));
                db.CloseConnection();
                SqlConnection.ClearAllPools();
            }
        }
    }
}
