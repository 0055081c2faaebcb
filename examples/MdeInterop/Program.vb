' Example of the host's part for 037: a company database in the SQL Server stand-in (SAGEDE_SQLSERVER)
' with the host's and the MDE tables, an MDE document seeded as the handheld saves it; the host creates
' the belteBex objects by ProgId, loads the MDE document and asks for a sales document from it: the build
' keeps the host's licence answer, and the stand-in's refusal stops it before anything is built.
Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop
Imports Sagede.Shared.Tools

Module Program

    Sub Execute(database As String, sql As String)
        Using c As New SqlConnection(HostDatabase.ConnectionString(database, "sa", ""))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Function Wert(sql As String) As Object
        Using c As New SqlConnection(HostDatabase.ConnectionString("MdeInterop", "sa", "")), cmd As New SqlCommand(sql, c)
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Sub Main()
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Execute("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = 'MdeInterop') DROP DATABASE MdeInterop")
        Execute("master", "CREATE DATABASE MdeInterop")
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute("MdeInterop", File.ReadAllText(script))
        Next
        ' As the handheld (051) saves a delivery: document head and two scanned lines of the same article.
        Execute("MdeInterop", "INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, IstVKBeleg, IstEKBeleg) VALUES ('VL', 'Lieferschein', -1, 0)")
        Execute("MdeInterop", "INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, MdeBelegart, BelegKennzeichen, Empfaenger, Belegdatum, MdeErfasser) " &
                              "VALUES (1, 'MDE01', 7, 1001, 'VL', 'Lieferschein', 'VVL', 'D10000', '2026-12-14', 'Lager1')")
        Execute("MdeInterop", "INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Menge, MengeBasis, Mengeneinheit) VALUES (1, 'MDE01', 7, 1001, 1, 1, 'A100', 2, 2, 'Stk')")
        Execute("MdeInterop", "INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Menge, MengeBasis, Mengeneinheit) VALUES (1, 'MDE01', 7, 1001, 2, 2, 'A100', 3, 3, 'Stk')")

        Using session = ApplicationEngine.CreateSession("MdeInterop", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
            Using mandant = session.CreateMandant(1)
                Dim oMan As New Sagede.OfficeLine.Interop90.Mandant(mandant)
                Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()

                Dim mdeBeleg = ComObjectFactory.CreateObject("belteBex.MdeBeleg")
                mdeBeleg.bInitialize(oMan, CShort(2026), "VL")
                Console.WriteLine("MDE document loaded: " & mdeBeleg.bLoad("MDE01", 7, "1001", 1, 0) & ", lines " & mdeBeleg.oMdePositionen.Count)

                Dim build = ComObjectFactory.CreateObject("belteBex.MdeBuildAbfBelege")
                Console.WriteLine("Licence valid: " & build.bInitialize(oMan, CShort(2026), mdeBeleg, errors, True) & " (" & errors.GetRealObject().GetDescriptionSummary() & ")")
                ' The build steps keep that answer: refused, they build nothing and say why.
                If Not build.bMdeBelegVorbereiten() Then
                    Console.WriteLine("Build refused: " & errors.GetRealObject()(errors.Count - 1).Description)
                    Console.WriteLine("Sales documents: " & Wert("SELECT COUNT(*) FROM KHKVKBelege") & ", MDE document processed: " & Wert("SELECT IstVerarbeitet FROM abaMdeBelege"))
                    Return
                End If
                If build.bInitBeleg(Nothing) Then
                    For Each pos In mdeBeleg.oMdePositionen
                        build.bAddPosition(pos, True)
                    Next
                    Console.WriteLine("Sales document saved: " & build.bSaveBeleg(True, True))
                    build.UpdateBelegStatus(True)
                    Dim beleg = build.oBeleg.GetRealObject()
                    Console.WriteLine("Document " & beleg.Kennzeichen & " " & beleg.Belegnummer & " for " & beleg.A0Empfaenger & ", lines " & beleg.Positionen.Count)
                    For Each p In beleg.Positionen
                        Console.WriteLine("  " & p.Position & ": " & p.Artikelnummer & " " & p.Menge & " " & p.Mengeneinheit)
                    Next
                    Console.WriteLine("Protocol entries: " & build.oMdeProtokoll.Count)
                End If
            End Using
        End Using
    End Sub

End Module
