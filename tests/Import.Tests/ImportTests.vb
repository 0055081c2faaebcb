Imports DL = drareLia
Imports belnetor.OfficeLine.Wawi.UI.Basic.Interop
Imports BL = belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic
Imports Sagede.OfficeLine.Wawi.Absatzplanung
Imports AbsatzI = belnetor.OfficeLine.Wawi.UI.Absatz.Interop
Imports AdressenI = belnetor.OfficeLine.Wawi.UI.Adressen.Interop
Imports OLInt = Sagede.OfficeLine.Interop90

''' <summary>The jobs of the file import (038) and its importers (042 addresses, 034 sales plan) as the host calls them, behind the licence check.</summary>
Public Class ImportTests
    Implements IClassFixture(Of ImportDatabase)

    Private ReadOnly _db As ImportDatabase
    Private ReadOnly _man As OLInt.Mandant

    ''' <summary>
    ''' xUnit builds one ImportDatabase for the whole class and passes it to each test's instance,
    ''' so definitions and staged rows written by one test stay visible to the others.
    ''' </summary>
    Public Sub New(db As ImportDatabase)
        _db = db
        _man = db.OMan
        ' The host's licence administration holds no licence and takes none: every job below runs behind that refusal.
        Dim errors As New OLInt.ErrorCollection()
        Call New abaLicProvider().LicenseEdit(_man, DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, errors)
        Assert.Equal(1, errors.Count)
    End Sub

    ''' <summary>
    ''' Builds an unsaved definition for a program with the file name option set. Each field name
    ''' becomes a column whose title equals the field and whose position stays unset.
    ''' </summary>
    Private Function Definition(app As DL.SECURITY_APPS, name As String, file As String, ParamArray felder As String()) As abaUIImportDef
        Dim def As New abaUIImportDef()
        ' It is initialized without an error collection, unlike in Laden.
        def.Initialize(_man, app, Nothing)
        def.sDefinitionName = name
        def.SetOptionValue(BL.UiImportDefinition.OptionFileName, file, DL.VisualBasicType.String)
        For Each f In felder
            def.oSpaltenCollection.Add(New abaUIImportDefCol() With {.sFeld = f, .sTitel = f})
        Next
        Return def
    End Function

    ''' <summary>
    ''' Loads a saved definition by name and fails the test when bLoad returns False.
    ''' </summary>
    Private Function Laden(app As DL.SECURITY_APPS, name As String) As abaUIImportDef
        Dim def As New abaUIImportDef()
        def.Initialize(_man, app, New OLInt.ErrorCollection())
        Assert.True(def.bLoad(name))
        Return def
    End Function

    Private Shared Function Spalten(def As abaUIImportDef) As List(Of String)
        ' Renders each column as field@position/title. For example, column Kto at position 2
        ' without a title gives "Kto@2/".
        Return def.oSpaltenCollection.Cast(Of abaUIImportDefCol)().Select(Function(c) c.sFeld & "@" & c.lSpalte & "/" & c.sTitel).ToList()
    End Function

    <Fact>
    Public Sub DefinitionIsSavedAndLoadedWithItsFormatOptionsAndColumns()
        Dim def = Definition(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, "Rundreise", "/tmp/adressen.txt")
        def.bHasColumnTitles = True
        ' The column separator is set as a character but read back as its code, 9 for a tab. The
        ' text qualifier goes the other way: code 39 comes back as an apostrophe.
        def.sColumnSeparator = vbTab
        def.nTextSeparatorCode = 39
        def.sDecimalSign = "."
        def.bOem2Ansi = True
        def.nFormat = 2
        def.sMdeBelegArtPositive = "VLS"
        def.sMdeBelegArtNegative = "VGS"
        def.sMdeBelegArtUmbuchung = "LUM"
        ' MAX is set twice, and the later 7 replaces the 5. The option types survive the round
        ' trip: Long comes back as a .NET Integer, and Boolean and Double come back as themselves.
        def.SetOptionValue("MAX", 5, DL.VisualBasicType.Long)
        def.SetOptionValue("AKTIV", True, DL.VisualBasicType.Boolean)
        def.SetOptionValue("FAKTOR", 1.5, DL.VisualBasicType.Double)
        def.SetOptionValue("MAX", 7, DL.VisualBasicType.Long)
        ' Drops the column that Definition added, so only the two columns below are saved.
        def.oSpaltenCollection.Clear()
        def.oSpaltenCollection.Add(New abaUIImportDefCol() With {.sFeld = "Kto", .lSpalte = 2})
        def.oSpaltenCollection.Add(New abaUIImportDefCol() With {.sFeld = "Name1", .sTitel = "Name"})
        Assert.True(def.bSave())

        Dim geladen = Laden(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, "Rundreise")
        Assert.True(geladen.bHasColumnTitles)
        Assert.Equal(9S, geladen.nColumnSeparatorCode)
        Assert.Equal("'", geladen.sTextSeparator)
        Assert.Equal(".", geladen.sDecimalSign)
        Assert.True(geladen.bOem2Ansi)
        ' Only bOem2Ansi was set, so the UTF-8 flag stays off.
        Assert.False(geladen.bUtf8ToAnsi)
        Assert.Equal(2S, geladen.nFormat)
        Assert.Equal({"VLS", "VGS", "LUM"}, {geladen.sMdeBelegArtPositive, geladen.sMdeBelegArtNegative, geladen.sMdeBelegArtUmbuchung})
        ' lProgrammID comes from the program passed to Initialize in Laden.
        Assert.Equal(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, geladen.lProgrammID)
        Assert.Equal(7, Assert.IsType(Of Integer)(geladen.vntGetOptionValue("MAX")))
        Assert.True(Assert.IsType(Of Boolean)(geladen.vntGetOptionValue("AKTIV")))
        Assert.Equal(1.5, Assert.IsType(Of Double)(geladen.vntGetOptionValue("FAKTOR")))
        Assert.Equal("/tmp/adressen.txt", geladen.vntGetOptionValue(BL.UiImportDefinition.OptionFileName))
        ' An option that was never set reads as Nothing.
        Assert.Null(geladen.vntGetOptionValue("FEHLT"))
        ' A missing title loads as empty and a missing position as 0, so Kto keeps position 2 with
        ' no title and Name1 gets position 0.
        Assert.Equal({"Kto@2/", "Name1@0/Name"}, Spalten(geladen))

        ' A column saved on its own joins the stored ones; deleting the columns removes them from the database too.
        Assert.True(geladen.bSaveColumn(New abaUIImportDefCol() With {.sFeld = "Ort", .lSpalte = 5}))
        ' The two saved columns plus Ort give 3.
        Assert.Equal(3, Spalten(Laden(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, "Rundreise")).Count)
        geladen.DeleteColumns()
        Assert.Empty(Spalten(Laden(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, "Rundreise")))

        ' Definitions are kept per program; an unknown one is reported.
        Dim errors As New OLInt.ErrorCollection()
        Dim andere As New abaUIImportDef()
        andere.Initialize(_man, DL.SECURITY_APPS.SECURITY_APP_UI_ABSATZ, errors)
        Assert.False(andere.bLoad("Rundreise"))
        ' The failed load adds its one entry to the error collection given to Initialize.
        Assert.Equal(1, errors.Count)
    End Sub

    <Fact>
    Public Sub FieldsFollowSeparatorTextQualifierAndCodePage()
        ' The file is semicolon-separated with a header and double-quote qualifiers. The expected
        ' preview shows that doubled quotes inside a quoted field yield one quote and that a
        ' quoted CRLF stays inside its field.
        Dim text = "Kto;Name1;Ort" & vbCrLf &
                   "1;""Meier; Sohn"";""Bad """"Nord""""""" & vbCrLf &
                   "2;""Zwei" & vbCrLf & "Zeilen"";Köln" & vbCrLf &
                   vbCrLf &
                   "3;Ende;Ulm"
        ' The file name option is empty here, because the file is passed to Initialize instead.
        Dim def = Definition(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, "Trenner", "", "Kto", "Name1", "Ort")
        def.bHasColumnTitles = True
        def.bOem2Ansi = True
        Dim importer As New FileImporter()
        ' Written in code page 850, so the ö is an OEM byte; bOem2Ansi makes the preview show
        ' Köln.
        importer.Initialize(_man, _db.Datei("oem.csv", text, 850), def, "abaUIImportAdressen")
        ' Each preview item's value holds the record's fields joined by tabs.
        Dim vorschau = importer.ImportPrewView(10).Cast(Of abaUIStringCollectionItem)().Select(Function(i) i.Key & "=" & i.value).ToList()
        ' Keys are the records' first lines: the header is line 1, the quoted line break spans lines 3-4, line 5 is empty.
        Assert.Equal({"2=1" & vbTab & "Meier; Sohn" & vbTab & "Bad ""Nord""", "3=2" & vbTab & "Zwei" & vbCrLf & "Zeilen" & vbTab & "Köln", "6=3" & vbTab & "Ende" & vbTab & "Ulm"}, vorschau)
        ' The argument caps how many records the preview returns.
        Assert.Equal(1, importer.ImportPrewView(1).Count())

        ' Tab-separated without text qualifier: quotes are data; no header, so the first line is a record.
        def.nColumnSeparatorCode = 9
        ' Code 0 turns the text qualifier off.
        def.nTextSeparatorCode = 0
        def.bHasColumnTitles = False
        def.bOem2Ansi = False
        ' Written in the default code page 1252 with LF-only line ends, which still split records.
        importer.Initialize(_man, _db.Datei("tab.txt", """a;b""" & vbTab & "Köln" & vbLf & "x" & vbTab & "y"), def, "abaUIImportAdressen")
        vorschau = importer.ImportPrewView(10).Cast(Of abaUIStringCollectionItem)().Select(Function(i) i.Key & "=" & i.value).ToList()
        Assert.Equal({"1=""a;b""" & vbTab & "Köln", "2=x" & vbTab & "y"}, vorschau)
    End Sub

    <Fact>
    Public Sub FileIsImportedIntoTheStagingTableWithShortRecordsAndMissingTitlesLogged()
        ' Record B lacks its third field, and the trailing CRLF adds no record.
        Dim datei = _db.Datei("staging.csv", "Name1;Ort;PLZ" & vbCrLf & "A;X;1" & vbCrLf & "B;Y" & vbCrLf & "C;Z;3" & vbCrLf)
        ' The fields are listed in a different order from the file's titles, and EMail's title
        ' Mail does not occur in the file.
        Dim def = Definition(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, "Staging", datei, "PLZ", "Name1", "Ort")
        def.bHasColumnTitles = True
        def.oSpaltenCollection.Add(New abaUIImportDefCol() With {.sFeld = "EMail", .sTitel = "Mail"})
        Dim importer As New FileImporter()
        importer.Initialize(_man, datei, def, "abaUIImportAdressen")
        ' Reads the file into the staging table abaUIImportAdressen under company 1.
        importer.Import()

        ' All three records are imported. The short record B gives the one warning and the missing
        ' Mail title the one error.
        Assert.Equal(3, importer.lTotalRecords)
        Assert.Equal(3, importer.lImportedRecords)
        Assert.Equal(1, importer.lCountProtokollWarnings())
        Assert.Equal(1, importer.lCountProtokollErrors())
        Assert.Equal(3, importer.lCountProtokollItems())
        ' The same error count carries over into the UI log.
        Assert.Equal(1, importer.oProtokollToUiProtokoll().lCountErrors())
        ' Columns are found by their titles, in the file's order.
        Assert.Equal("Y", _db.Scalar("SELECT Ort FROM abaUIImportAdressen WHERE Mandant = 1 AND Zeile = 3"))
        Assert.Equal("3", _db.Scalar("SELECT PLZ FROM abaUIImportAdressen WHERE Mandant = 1 AND Zeile = 4"))
        Assert.IsType(Of DBNull)(_db.Scalar("SELECT PLZ FROM abaUIImportAdressen WHERE Mandant = 1 AND Zeile = 3"))
        ' The host table's user-defined fields become columns of the staging table.
        _db.Execute("Import", "ALTER TABLE KHKAdressen ADD USER_Branche nvarchar(50) NULL")
        ' Adds the host table's USER_ column that the staging table lacks.
        Assert.True(def.bPrepareUserDefinedFields("abaUIImportAdressen", "KHKAdressen"))
        Assert.Equal(1, CInt(_db.Scalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'abaUIImportAdressen' AND COLUMN_NAME = 'USER_Branche'")))
        ' A second call, with the column already present, still returns True.
        Assert.True(def.bPrepareUserDefinedFields("abaUIImportAdressen", "KHKAdressen"))
        ' A second import replaces the company's staged records.
        importer.sFile = _db.Datei("staging2.csv", "Name1;Ort;PLZ" & vbCrLf & "D;W;9" & vbCrLf)
        importer.Import()
        Assert.Equal(1, CInt(_db.Scalar("SELECT COUNT(*) FROM abaUIImportAdressen WHERE Mandant = 1")))
        Assert.Equal(0, importer.lCountProtokollWarnings())
    End Sub

    <Fact>
    Public Sub MappingRulesOfAProgramComeFromItsMappingTable()
        ' Each question is answered from the mapping table of the program passed in.
        Dim m As New abaUIMappingFunctions()
        Dim app = DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN
        Assert.True(m.gbIstImportSpaltePflichtfeld(_man, "Name1", app))
        Assert.False(m.gbIstImportSpaltePflichtfeld(_man, "Strasse", app))
        ' A field absent from the table is not mandatory.
        Assert.False(m.gbIstImportSpaltePflichtfeld(_man, "Unbekannt", app))
        Assert.True(m.gbIstImportSpalteSichtbar(_man, "Name1", app))
        Assert.False(m.gbIstImportSpalteSichtbar(_man, "Adresse", app))
        Assert.Equal("PostfachPLZ", m.gsGetAlternativFelder(_man, "PLZ", app))
        ' The reference joins a number, the mapping table and the alternative field with colons.
        ' Ort has no alternative, so its reference is empty.
        Assert.Equal("1:abaUIMappingAdressen:PostfachPLZ", m.gsGetAlternativFeldVerweise(_man, "PLZ", app))
        Assert.Equal("", m.gsGetAlternativFeldVerweise(_man, "Ort", app))
        Assert.Equal("abaUIMappingAbsatz", m.gsGetUIMappingTableName(DL.SECURITY_APPS.SECURITY_APP_UI_ABSATZ))
        ' The sales plan program answers from abaUIMappingAbsatz, the table named just above.
        Assert.True(m.gbIstImportSpaltePflichtfeld(_man, "Menge", DL.SECURITY_APPS.SECURITY_APP_UI_ABSATZ))
    End Sub

    <Fact>
    Public Sub AddressesAreImportedWithMandatoryFieldsAlternativesAndExistingAccountsChecked()
        ' Account K20009 already exists before the import, so its record is refused.
        _db.Execute("Import", "INSERT INTO KHKKontokorrent (Mandant, Kto) VALUES (1, 'K20009')")
        ' Of the five records, K20002 lacks Name1, K20003 has only PostfachPLZ, K20004 has neither
        ' postcode and K20009 is taken.
        Dim datei = _db.Datei("adressen.csv", "Kto;Name1;PLZ;PostfachPLZ;Ort" & vbCrLf &
                                             "K20001;Anna GmbH;10115;;Berlin" & vbCrLf &
                                             "K20002;;20095;;Hamburg" & vbCrLf &
                                             "K20003;Post KG;;80001;München" & vbCrLf &
                                             "K20004;Ohne PLZ;;;Bonn" & vbCrLf &
                                             "K20009;Doppelt AG;50667;;Köln" & vbCrLf)
        Dim def = Definition(DL.SECURITY_APPS.SECURITY_APP_UI_ADRESSEN, "Lieferanten", datei, "Kto", "Name1", "PLZ", "PostfachPLZ", "Ort")
        def.bHasColumnTitles = True
        Dim importer As New AdressenI.abaUIAdressImporter()
        importer.Initialize(_man, abaIUIAdressen90.UIAdressImportModes.UIAdressImportLieferanten)
        Dim meterMax = 0, updates = 0
        ' MeterInit announces the record count, and the MeterUpdate steps are summed to check that
        ' they add up to it.
        AddHandler importer.MeterInit, Sub(t, n) meterMax = n
        AddHandler importer.MeterUpdate, Sub(i) updates += i

        ' The import returns False because some records failed, yet the valid ones are still
        ' written.
        Assert.False(importer.bImportAdressen(def))
        Dim log = importer.oProtokoll
        ' The three errors match the three refused records, K20002, K20004 and K20009, leaving
        ' K20001 and K20003 imported.
        Assert.Equal(3, log.lCountErrors())
        Assert.Equal(0, log.lCountWarnings())
        Assert.Equal(4, log.lCountInfos())
        Assert.Equal(5, meterMax)
        Assert.Equal(5, updates)
        Assert.Equal(2, importer.oImportedKeys.Count())
        Assert.Equal("K", _db.Scalar("SELECT KtoArt FROM KHKKontokorrent WHERE Mandant = 1 AND Kto = 'K20003'"))
        ' K20003 passes through its alternative PostfachPLZ, which is stored on its address.
        Assert.Equal("80001", _db.Scalar("SELECT a.PostfachPLZ FROM KHKAdressen a INNER JOIN KHKKontokorrent k ON k.Mandant = a.Mandant AND k.Adresse = a.Adresse WHERE k.Kto = 'K20003'"))
        Assert.Equal(0, CInt(_db.Scalar("SELECT COUNT(*) FROM KHKKontokorrent WHERE Kto IN ('K20002', 'K20004')")))

        ' The log is stored under the import number and read back in its order.
        Dim gelesen As New abaUIProtokoll()
        ' Reads back the log stored under lImportID.
        Assert.True(gelesen.Initialize(_man, DL.UIProtokollTypen.UIProtokollImport, importer.lImportID, importer.lImportID))
        Assert.Equal(log.Count(), gelesen.Count())
        Assert.Equal(3, gelesen.lCountErrors())
        ' oItem counts from 1, so this is the third entry, stored with key 3 at error level.
        Assert.Equal("3", gelesen.oItem(3).sKey)
        Assert.Equal(DL.UITraceLevel.UITraceError, gelesen.oItem(3).lMeldungsTyp)
        ' An import number with no stored log makes Initialize return False.
        Assert.False(New abaUIProtokoll().Initialize(_man, DL.UIProtokollTypen.UIProtokollImport, importer.lImportID + 100, importer.lImportID + 100))
    End Sub

    <Fact>
    Public Sub LogCountsFollowAddedRemovedAndHostMessages()
        Dim log As New abaUIProtokoll()
        log.oAddInfo("1", "Info")
        Dim warnung = log.oAddWarning("2", "Warnung")
        log.oAddError("3", "Fehler")
        ' oAddItem at error level counts as an error, just like oAddError.
        log.oAddItem("4", "Fehler 2", "Quelle", DL.UITraceLevel.UITraceError)
        Dim host As New Sagede.OfficeLine.Shared.ApplicationStateInfo()
        host.AppendError(77, "vom Host")
        host.Add(New Sagede.OfficeLine.Shared.ApplicationStateInfoItem(78, "Hinweis", "", Sagede.OfficeLine.Shared.ApplicationStateSeverity.Warning))
        ' The host's error adds a third error and its warning-severity item a second warning,
        ' giving 1, 2 and 3.
        log.AppendErrors(New OLInt.ErrorCollection(host))
        Assert.Equal({1, 2, 3}, {log.lCountInfos(), log.lCountWarnings(), log.lCountErrors()})

        ' Removes the entry by the collection key that oAddWarning returned; the host's warning
        ' remains.
        log.RemoveByKey(warnung.sCollectionKey)
        Assert.Equal(1, log.lCountWarnings())
        Assert.Equal("Fehler", log.oItemByKey("3").sMeldung)
        ' Remove takes a 0-based index, so index 0 drops Info. oItem is 1-based, so oItem(1) below
        ' is the first remaining entry, Fehler.
        log.Remove(0)
        Assert.Equal(0, log.lCountInfos())
        Assert.Equal(4, log.Count())
        Assert.Equal("Fehler", log.oItem(1).sMeldung)
    End Sub

    <Fact>
    Public Sub LogItemIsDetachedFromItsLogByNothing()
        Dim item = New abaUIProtokoll().oAddInfo("1", "Info")
        ' Clearing the parent leaves an empty log in its place rather than Nothing, so Count reads
        ' 0.
        item.oParent = Nothing
        Assert.Equal(0, item.oParent.Count())
    End Sub

    <Fact>
    Public Sub StringIsRemovedByA16BitIndexAsComClientsPassIt()
        Dim werte As New abaUIStringCollection()
        werte.Add("a")
        werte.Add("b")
        ' A Short index, the form COM clients pass; index 0 is the first item, so only "b"
        ' remains.
        werte.Remove(0S)
        Assert.Equal("b", Assert.Single(werte.Cast(Of abaUIStringCollectionItem)()).value)
    End Sub

    <Fact>
    Public Sub SalesPlanFiguresAreImportedIntoThePlanWithTheDefinitionsDecimalSign()
        ' The plan already holds A1 for January 2027 with quantity 5.
        Dim plan As New AbsPlan(_db.Mandant) With {.Bezeichnung = "Test"}
        plan.Werte.Add(New AbsPlanWert With {.Artikelnummer = "A1", .Periode = New Date(2027, 1, 1), .Menge = 5D})
        plan.Save()
        ' With the dot as decimal sign, 1,250.5 reads as 1250.5 and replaces the stored 5, and
        ' 2027-02 is also read as a period. Month 13, the word drei and the empty period are not
        ' saved.
        Dim datei = _db.Datei("plan.csv", "A1;01.2027;1,250.5" & vbLf & "A1;2027-02;7" & vbLf & "A2;13.2027;3" & vbLf & "A3;03.2027;drei" & vbLf & "A4;;4" & vbLf)
        Dim def = Definition(DL.SECURITY_APPS.SECURITY_APP_UI_ABSATZ, "Plan", datei)
        def.sDecimalSign = "."
        Dim n = 0
        ' The file has no titles, so the columns are placed by position, 1 to 3.
        For Each f In {"Artikelnummer", "Periode", "Menge"}
            n += 1
            def.oSpaltenCollection.Add(New abaUIImportDefCol() With {.sFeld = f, .lSpalte = n})
        Next
        Dim importer As New AbsatzI.abaUIAbsatzImporter()
        ' The importer works on the plan object created above.
        importer.Initialize(_man, New Sagede.OfficeLine.Wawi.Absatzplanung.Interop90.AbfAbsPlan(plan))
        ' The quantity kind set here is saved with the plan, as the Mengeart check below shows.
        importer.nMengeart = OLSysIInterop90.AbfMengenEnum.olMengeErfassung

        ' The import returns False because three rows failed, yet the two good rows are still
        ' saved.
        Assert.False(importer.bImport(def))
        Assert.Equal(3, importer.oProtokoll.lCountErrors())
        Assert.Equal(1, importer.oProtokoll.lCountWarnings())
        Assert.Equal(2, importer.oImportedKeys.Count())
        Dim gespeichert As New AbsPlan(_db.Mandant)
        Assert.True(gespeichert.Load(plan.PlanId))
        Assert.Equal(OLSysIInterop90.AbfMengenEnum.olMengeErfassung, gespeichert.Mengeart)
        ' Only A1's two periods are stored, and January now holds 1250.5 instead of 5.
        Assert.Equal({"A1 01.2027 1250.5", "A1 02.2027 7"}, gespeichert.Werte.Select(Function(w) w.Artikelnummer & " " & w.Periode.ToString("MM.yyyy") & " " & w.Menge.ToString("0.####", Globalization.CultureInfo.InvariantCulture)).ToArray())

        ' With the decimal comma, dots group thousands.
        def.sDecimalSign = ","
        ' Only the file option changes; the same importer and definition are reused.
        def.SetOptionValue(BL.UiImportDefinition.OptionFileName, _db.Datei("plan2.csv", "A5;04.2027;1.250,5" & vbLf), DL.VisualBasicType.String)
        ' With no failing row, the import returns True.
        Assert.True(importer.bImport(def))
        Assert.True(gespeichert.Load(plan.PlanId))
        Assert.Equal(1250.5D, gespeichert.Werte.Single(Function(w) w.Artikelnummer = "A5").Menge)
    End Sub

End Class
