' Example of the host's part for 038, 042 and 034: a company database in the SQL Server stand-in
' (SAGEDE_SQLSERVER) with the host's and the import tables; the host creates the import objects by
' ProgId, saves an address import definition, loads it back, previews and imports a file of three
' addresses (one without its mandatory name), then imports a sales-plan file into a new plan.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop
Imports Sagede.OfficeLine.Wawi.Absatzplanung
Imports Sagede.Shared.Tools

Module Program

    Const VbString As Integer = 8 ' VariantType.String, the option type of a text

    ''' <summary>
    ''' Each call opens its own connection as sa to the named database and runs one batch; it builds
    ''' the database before any session exists.
    ''' </summary>
    Sub Execute(database As String, sql As String)
        Using c As New SqlConnection(HostDatabase.ConnectionString(database, "sa", ""))
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds one late-bound column entry; the address columns use the field name as title, while
    ''' the plan columns get an empty title and a column number instead.
    ''' </summary>
    Function Spalte(feld As String, titel As String) As Object
        Dim col = ComObjectFactory.CreateObject("drareLia.abaUIImportDefCol")
        col.sFeld = feld
        col.sTitel = titel
        Return col
    End Function

    ''' <summary>
    ''' Prints the importer's message counts, then each message with its level cast to UITraceLevel,
    ''' then the keys the import recorded; every access is late-bound.
    ''' </summary>
    Sub PrintLog(importer As Object)
        Dim log = importer.oProtokoll
        Console.WriteLine("  import " & importer.lImportID & ": " & log.lCountInfos() & " infos, " & log.lCountWarnings() & " warnings, " & log.lCountErrors() & " errors")
        For Each item In log
            Console.WriteLine("    [" & CType(item.lMeldungsTyp, drareLia.UITraceLevel).ToString() & "] " & item.sMeldung)
        Next
        Console.Write("  imported keys:")
        For Each key In importer.oImportedKeys
            Console.Write(" " & key.value)
        Next
        Console.WriteLine()
    End Sub

    Sub Main()
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        ' The database is dropped and recreated so each run starts from empty tables; the table
        ' scripts run first, then the aba*.sql scripts, each group in the order GetFiles returns
        ' it.
        Execute("master", "IF EXISTS (SELECT name FROM sys.databases WHERE name = 'Import') DROP DATABASE Import")
        Execute("master", "CREATE DATABASE Import")
        For Each script In Directory.GetFiles(Path.Combine(folder, "Sql", "Tables"), "*.sql").Concat(Directory.GetFiles(Path.Combine(folder, "Sql"), "aba*.sql"))
            Execute("Import", File.ReadAllText(script))
        Next
        Dim adressDatei = Path.Combine(Path.GetTempPath(), "adressen.csv")
        ' Header plus three rows: the first name holds ';' inside quotes and needs the text
        ' separator to stay one field, the second row has no Name1, and the third has a
        ' PostfachPLZ but no street or PLZ.
        File.WriteAllText(adressDatei, "Kto;Name1;Strasse;PLZ;PostfachPLZ;Ort" & vbCrLf &
                                       "D10001;""Müller; Söhne GmbH"";Hauptstr. 1;10115;;Berlin" & vbCrLf &
                                       "D10002;;Ring 5;20095;;Hamburg" & vbCrLf &
                                       "D10003;Schmidt KG;;;80001;München" & vbCrLf, New UTF8Encoding(False))
        Dim planDatei = Path.Combine(Path.GetTempPath(), "absatzplan.csv")
        ' No header, tab between fields, LF line ends, code page 1252; '1.250,75' uses a dot for
        ' grouping and a decimal comma, which matches the ',' decimal sign set on the plan
        ' definition.
        File.WriteAllText(planDatei, "A100" & vbTab & "01.2027" & vbTab & "120,5" & vbLf & "A100" & vbTab & "02.2027" & vbTab & "80" & vbLf & "A200" & vbTab & "01.2027" & vbTab & "1.250,75" & vbLf, Encoding.GetEncoding(1252))

        Using session = ApplicationEngine.CreateSession("Import", ApplicationToken.Abf, Nothing, New NamePasswordCredential("sa", ""), SessionBehavior.None)
            Using mandant = session.CreateMandant(1)
                Dim oMan As New Sagede.OfficeLine.Interop90.Mandant(mandant)
                Dim errors As New Sagede.OfficeLine.Interop90.ErrorCollection()
                ' The licence answer lands in errors and is printed as a summary; the run goes on
                ' whatever it says.
                ComObjectFactory.CreateObject("drareLia.ILicProvider").LicenseEdit(oMan, drareLia.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, errors)
                Console.WriteLine("Licence edit: " & errors.GetRealObject().GetDescriptionSummary())

                ' The address definition: header row, ";" between columns, text in quotes, UTF-8 file.
                Dim def = ComObjectFactory.CreateObject("drareLia.abaUIImportDef")
                def.Initialize(oMan, drareLia.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, Nothing)
                def.sDefinitionName = "Adressen CSV"
                def.bHasColumnTitles = True
                def.sColumnSeparator = ";"
                def.sTextSeparator = """"
                def.bUtf8ToAnsi = True
                ' The file path is stored as a text option through SetOptionValue, not as a
                ' property of the definition.
                def.SetOptionValue(belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic.UiImportDefinition.OptionFileName, adressDatei, VbString)
                For Each f In {"Kto", "Name1", "Strasse", "PLZ", "PostfachPLZ", "Ort"}
                    def.oSpaltenCollection.Add(Spalte(f, f))
                Next
                ' The definition is saved under its name so that the separate object below can
                ' load it by that name.
                Console.WriteLine("Definition saved: " & def.bSave())

                Dim geladen = ComObjectFactory.CreateObject("drareLia.abaUIImportDef")
                geladen.Initialize(oMan, drareLia.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, Nothing)
                ' Preview and import use this loaded copy, so they work from what was stored; the
                ' separator is printed as its code.
                Console.WriteLine("Definition loaded: " & geladen.bLoad("Adressen CSV") & ", " & geladen.oSpaltenCollection.Count() & " columns, separator " & geladen.nColumnSeparatorCode)

                Dim vorschau = ComObjectFactory.CreateObject("drareLia.abaUIFileImporter")
                vorschau.Initialize(oMan, adressDatei, geladen, "abaUIImportAdressen")
                Console.WriteLine("Preview:")
                ' Previews two lines; each value carries its fields separated by tabs, printed
                ' here with ' | ' between them.
                For Each zeile In vorschau.ImportPrewView(2)
                    Console.WriteLine("  line " & zeile.Key & ": " & zeile.value.Replace(vbTab, " | "))
                Next

                Dim mapping = ComObjectFactory.CreateObject("drareLia.abaUIMappingFunctions")
                ' Asks whether PLZ is mandatory for addresses and which fields are listed as
                ' alternatives; the third row has only a PostfachPLZ.
                Console.WriteLine("PLZ mandatory: " & mapping.gbIstImportSpaltePflichtfeld(oMan, "PLZ", drareLia.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN) &
                                  ", alternatives: " & mapping.gsGetAlternativFeldVerweise(oMan, "PLZ", drareLia.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN))

                Dim adressen = ComObjectFactory.CreateObject("abaIUIAdressen90.abaUIAdressImporter")
                ' The import runs in customer mode with the loaded definition, and the protocol is
                ' printed afterwards.
                adressen.Initialize(oMan, abaIUIAdressen90.UIAdressImportModes.UIAdressImportKunden)
                Console.WriteLine("Address import without errors: " & adressen.bImportAdressen(geladen))
                PrintLog(adressen)

                ' The sales-plan definition: no header, columns by number, tab between columns, decimal comma.
                Dim planDef = ComObjectFactory.CreateObject("drareLia.abaUIImportDef")
                planDef.Initialize(oMan, drareLia.SECURITY_APPS.SECURITY_APP_UI_ABSATZ, Nothing)
                planDef.sDefinitionName = "Absatzplan"
                ' The separator is set by code 9, the tab character, and no header flag is set for
                ' this file.
                planDef.nColumnSeparatorCode = 9
                planDef.sDecimalSign = ","
                planDef.SetOptionValue(belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic.UiImportDefinition.OptionFileName, planDatei, VbString)
                ' The columns are numbered 1 to 3 in the order Artikelnummer, Periode, Menge, the
                ' same order as the fields in the file.
                Dim n = 0
                For Each f In {"Artikelnummer", "Periode", "Menge"}
                    n += 1
                    Dim col = Spalte(f, "")
                    col.lSpalte = n
                    planDef.oSpaltenCollection.Add(col)
                Next
                planDef.bSave()

                ' The plan is saved first and then wrapped for the importer, which receives that
                ' plan object.
                Dim plan As New AbsPlan(mandant) With {.Bezeichnung = "Absatzplan 2027"}
                plan.Save()
                Dim absatz = ComObjectFactory.CreateObject("abaIUIAbsatz90.abaUIAbsatzImporter")
                absatz.Initialize(oMan, New Sagede.OfficeLine.Wawi.Absatzplanung.Interop90.AbfAbsPlan(plan))
                Console.WriteLine("Sales-plan import without errors: " & absatz.bImport(planDef))
                PrintLog(absatz)
                ' A fresh AbsPlan loaded by PlanId shows what was stored, not the in-memory
                ' object; each period prints as MM.yyyy.
                Dim gespeichert As New AbsPlan(mandant)
                gespeichert.Load(plan.PlanId)
                For Each w In gespeichert.Werte
                    Console.WriteLine("  plan " & gespeichert.PlanId & ": " & w.Artikelnummer & " " & w.Periode.ToString("MM.yyyy") & " " & w.Menge)
                Next
            End Using
        End Using
    End Sub

End Module
