' Example of the host's part for 039: a company database in the SQL Server stand-in (SAGEDE_SQLSERVER) with the
' host's tables and two conditions of a customer; a sales line is entered, its conditions are computed through the
' fenvaTor objects the host creates by ProgId, its price origin is listed, a discount is changed by hand and saved
' back to the line. The document's manager asks the licence first, which the host refuses.
Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop
Imports Sagede.OfficeLine.Wawi.BelegEngine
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

    ''' <summary>
    ''' Prints each price-origin row late-bound in fixed-width columns: name, amount, percent,
    ''' deduction and total.
    ''' </summary>
    Sub Zeigen(col As Object)
        For Each row In col
            Console.WriteLine("  {0,-14} Betrag {1,8:0.00}  {2,6:0.00} %  Abzug {3,7:0.00}  Gesamt {4,8:0.00}", row.sBezeichnung, row.cBetrag, row.cProzentsatz, row.cAbzug, row.cGesamt)
        Next
    End Sub

    Sub Main()
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Execute("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = 'Konditionen') DROP DATABASE Konditionen")
        Execute("master", "CREATE DATABASE Konditionen")
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute("Konditionen", File.ReadAllText(script))
        Next
        ' Two conditions: a 10 % customer discount on level 1 for account D10000 with no article,
        ' and a 5 % promotion on level 2 for article A1 with no account.
        Execute("Konditionen", "INSERT INTO abaKonditionen (Mandant, Konto, Artikelnummer, Ebene, Bezeichnung, Prozentsatz) VALUES (1, 'D10000', NULL, 1, 'Kundenrabatt', 10), (1, NULL, 'A1', 2, 'Aktion', 5)")

        Using session = ApplicationEngine.CreateSession("Konditionen", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
            Using mandant = session.CreateMandant(1)
                Dim oMan As New Sagede.OfficeLine.Interop90.Mandant(mandant)
                ' A VAB sales document for D10000 with one line of 2 units of A1 at 100; the
                ' document and the line are both wrapped for the late-bound objects below.
                Dim beleg As New Beleg(mandant, OLAbfITool90.AbfErfassungsart.olVerkauf) With {.Kennzeichen = "VAB", .A0Empfaenger = "D10000"}
                Dim pos As New BelegPosition(beleg) With {.Artikelnummer = "A1", .Menge = 2, .MengeBasis = 2, .Mengeneinheit = "Stk", .Einzelpreis = 100D}
                beleg.Positionen.Add(pos)
                Dim oBeleg As New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(beleg)
                Dim oPos As New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition(pos)

                Dim manager = ComObjectFactory.CreateObject("fenvaTor.KonditionenManager")
                ' bInit's answer is printed together with the document's error summary.
                Console.WriteLine("Document manager: " & manager.bInit(oMan, oBeleg) & " (" & beleg.Errors.GetDescriptionSummary() & ")")

                Dim kond = manager.goGetKonditionen(oMan, oPos)
                ' The conditions are fetched for the line and passed back into Recalc; pos.Rabatt
                ' is read only afterwards.
                manager.Recalc(oMan, kond, oPos)
                Console.WriteLine("Conditions of the line: " & kond.Count & ", net unit price " & kond.cErgebnis & ", line discount " & pos.Rabatt & " %")

                Dim col = ComObjectFactory.CreateObject("fenvaTor.PreisherkunftCol")
                ' Each call creates one row and hands it col through Create, so rows land in call
                ' order: the price row, one row per condition, then the result row.
                Dim neu = Function() As Object
                              Dim row = ComObjectFactory.CreateObject("fenvaTor.PreisherkunftItem")
                              row.Create(oMan, oPos, col)
                              Return row
                          End Function
                neu().InitPosPreis(2)
                For i = 0 To kond.Count - 1
                    neu().InitPosKondition(4, kond.Item(i))
                Next
                neu().InitPosErgebnis(5)
                Console.WriteLine("Price origin:")
                Zeigen(col)

                ' The row at index 2 gets a manual 8 %; RecalcGesamtWert runs before SaveChanges,
                ' and pos.Rabatt is printed again afterwards.
                Dim aktion = col.Item(2)
                aktion.cProzentsatzManuell = 8D
                aktion.RecalcGesamtWert(aktion.lGetItemIndex())
                aktion.SaveChanges()
                Console.WriteLine("After the promotion was set to 8 % by hand (line discount now " & pos.Rabatt & " %):")
                Zeigen(col)
            End Using
        End Using
    End Sub

End Module
