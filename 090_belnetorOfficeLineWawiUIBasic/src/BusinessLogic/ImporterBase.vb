Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports belnetor.OfficeLine.Wawi.UI.Basic.Helper

Namespace belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

    ''' <summary>A file record as it stands in the staging table: its line and its fields by name.</summary>
    Public Class StagedRecord
        Public Property Zeile As Integer
        Public ReadOnly Property Felder As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Function Wert(feld As String) As String
            Dim value As String = Nothing
            Return If(Felder.TryGetValue(feld, value), If(value, ""), "").Trim()
        End Function
    End Class

    ''' <summary>
    ''' What the importers of a program share: the import number and log, the file read into the
    ''' staging table, the mandatory-field rule of the program's mapping, progress events.
    ''' </summary>
    Public MustInherit Class ImporterBase
        Implements IDisposable

        Public Event MeterInit As EventHandler(Of TaskMeterInitEventArgs)
        Public Event MeterUpdate As EventHandler(Of TaskMeterUpdateEventArgs)
        Public Event MeterRemove As EventHandler
        Public Event StatusSet As EventHandler(Of TaskStatusSetEventArgs)
        Public Event StatusReset As EventHandler

        Protected Property Mandant As Mandant
        Public Property ImportId As Integer
        Public Property UiProtokoll As UiProtokoll
        Public Property Errors As New ApplicationStateInfo
        Protected ReadOnly Property ImportedKeys As New List(Of String)

        Protected MustOverride ReadOnly Property ProgrammId As SecurityApp

        ''' <summary>The keys of the records the last import wrote.</summary>
        Public Function ToUiStringCollection() As UiStringCollection
            Dim result As New UiStringCollection
            For Each key In ImportedKeys
                result.Add(New UiStringCollectionItem With {.Item = key})
            Next
            Return result
        End Function

        ''' <summary>
        ''' Starts an import: a new import number and log, the definition's file (option
        ''' IMPORT_DEF_OPTION_FILENAME) read into the staging table. Returns the staged records, or
        ''' Nothing (logged) when there is no file.
        ''' </summary>
        Protected Function ReadFile(def As UiImportDefinition, stagingTable As String, Optional fileImporter As FileImporter = Nothing) As List(Of StagedRecord)
            Errors.Clear()
            ImportedKeys.Clear()
            ImportId = Mandant.GetTan("abaUIImport")
            UiProtokoll = New UiProtokoll
            UiProtokoll.Initialize(Mandant, ProtokollTyp.Import, ImportId, ImportId)
            Dim file = CStr(def.GetOptionValue(UiImportDefinition.OptionFileName))
            If String.IsNullOrEmpty(file) OrElse Not IO.File.Exists(file) Then
                UiProtokoll.AddError("", "Importdatei '" & file & "' nicht gefunden")
                Errors.AppendError(3, "Importdatei '" & file & "' nicht gefunden")
                Return Nothing
            End If
            RaiseEvent StatusSet(Me, New TaskStatusSetEventArgs("Datei " & IO.Path.GetFileName(file) & " wird eingelesen"))
            If fileImporter Is Nothing Then fileImporter = New FileImporter
            fileImporter.Initialize(Mandant, file, def, stagingTable)
            fileImporter.Import()
            For Each item In fileImporter.Protokoll.Items
                UiProtokoll.Add(item)
            Next
            RaiseEvent StatusReset(Me, EventArgs.Empty)

            Dim records As New List(Of StagedRecord)
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT * FROM " & stagingTable & " WHERE Mandant = @Mandant ORDER BY Zeile")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim rec As New StagedRecord With {.Zeile = r.GetInt32("Zeile")}
                    For Each col In def.SpaltenCollection
                        rec.Felder(col.Feld) = r.GetString(col.Feld)
                    Next
                    records.Add(rec)
                End While
            End Using
            Return records
        End Function

        ''' <summary>The mandatory fields (of those given) that the record leaves empty, where none of their alternative fields is filled either.</summary>
        Protected Function FehlendePflichtfelder(rec As StagedRecord, felder As IEnumerable(Of String)) As List(Of String)
            Dim result As New List(Of String)
            For Each feld In felder
                If rec.Wert(feld) <> "" OrElse Not UiMappingFunctions.IstImportSpaltePflichtfeld(Mandant, feld, ProgrammId) Then Continue For
                Dim alternativen = UiMappingFunctions.GetAlternativFelder(Mandant, feld, ProgrammId).Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                If Not alternativen.Any(Function(a) rec.Wert(a.Trim()) <> "") Then result.Add(feld)
            Next
            Return result
        End Function

        ''' <summary>Runs the action for each record between meter init and remove.</summary>
        Protected Sub ForEachRecord(records As List(Of StagedRecord), text As String, action As Action(Of StagedRecord))
            RaiseEvent MeterInit(Me, New TaskMeterInitEventArgs(text, records.Count))
            For Each rec In records
                action(rec)
                RaiseEvent MeterUpdate(Me, New TaskMeterUpdateEventArgs(1))
            Next
            RaiseEvent MeterRemove(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Ends an import: summary in the log, the log saved. True when the log holds no error.</summary>
        Protected Function FinishImport(text As String) As Boolean
            UiProtokoll.AddInfo("", text)
            UiProtokoll.Save()
            Return UiProtokoll.CountErrors() = 0
        End Function

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            Mandant = Nothing
        End Sub

    End Class

End Namespace
