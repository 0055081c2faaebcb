Imports System.IO
Imports System.Text
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.Basic
Imports belnetor.OfficeLine.Wawi.UI.Basic.Helper

Namespace belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

    ''' <summary>The messages one file import collects.</summary>
    Public Class ImportProtokoll
        ''' <summary>
        ''' The property itself is read-only, but the list can still be changed: Import clears it
        ''' and AddItem adds to it.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of UiProtokollItem)
    End Class

    ''' <summary>
    ''' Reads a delimited text file as its import definition describes it and writes its records
    ''' into a staging table (columns Mandant, Zeile and the definition's fields, all as text).
    ''' </summary>
    Public Class FileImporter
        Implements IDisposable

        ''' <summary>
        ''' Set only by Initialize, which must run before Import or ImportPrewView; Dispose sets it
        ''' back to Nothing, so a later Import fails when it reaches the connection.
        ''' </summary>
        Private _mandant As Mandant

        Public Property Filename As String
        Public Property DestinationTable As String
        Public Property ImportDefinition As UiImportDefinition
        Public Property Message As Message
        Public ReadOnly Property Protokoll As New ImportProtokoll
        ''' <summary>
        ''' ImportedRecords counts only rows whose INSERT succeeded, while TotalRecords counts every
        ''' data record read; Import writes both through their backing fields.
        ''' </summary>
        Public ReadOnly Property ImportedRecords As Integer
        Public ReadOnly Property TotalRecords As Integer
        ''' <summary>The header row's titles, when the definition has one (after Import or the preview).</summary>
        Public ReadOnly Property ColumnTitles As New List(Of String)

        ''' <summary>
        ''' Only stores the four values; the file is first read by Import or ImportPrewView.
        ''' </summary>
        Public Sub Initialize(man As Mandant, file As String, importDef As UiImportDefinition, destinationTable As String)
            _mandant = man
            Filename = file
            ImportDefinition = importDef
            Me.DestinationTable = destinationTable
        End Sub

        ''' <summary>Replaces the company's rows of the staging table by the file's records. Faulty records are logged and skipped.</summary>
        Public Sub Import()
            ' The counter and the log are reset so that running Import again on the same object
            ' starts from zero.
            _ImportedRecords = 0
            Protokoll.Items.Clear()
            Dim records = ReadRecords()
            _TotalRecords = records.Count
            Dim con = _mandant.MainDevice.GenericConnection
            ' The company's rows are deleted before any insert, so afterwards the table holds only
            ' this file's records, and a file with no records leaves it empty.
            Dim delete = con.CreateSqlStringCommand("DELETE FROM " & DestinationTable & " WHERE Mandant = @Mandant")
            delete.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
            delete.ExecuteNonQuery()
            Dim columns = ImportDefinition.SpaltenCollection
            ' Positions are 1-based, and 0 means the column has neither a fixed number nor a
            ' matching header title.
            Dim positions = columns.Select(Function(c) ColumnPosition(c)).ToList()
            For i = 0 To columns.Count - 1
                ' A missing column is logged once as an error; its field is then inserted as NULL
                ' in every record and is not reported again row by row.
                If positions(i) = 0 Then AddItem("", "Spalte '" & columns(i).Titel & "' (" & columns(i).Feld & ") fehlt in der Kopfzeile", TraceLevel.Error)
            Next
            If Message IsNot Nothing Then Message.DoMeterInit("Import " & Path.GetFileName(Filename), records.Count)
            ' With fields A and B this builds "INSERT INTO T (Mandant, Zeile, [A], [B]) VALUES
            ' (@Mandant, @Zeile, @p0, @p1)"; the parameters are numbered by column index, so p0
            ' always belongs to the first column.
            Dim sql = "INSERT INTO " & DestinationTable & " (Mandant, Zeile" & String.Concat(columns.Select(Function(c) ", [" & c.Feld & "]")) & ") VALUES (@Mandant, @Zeile" &
                      String.Concat(columns.Select(Function(c, n) ", @p" & n)) & ")"
            For Each rec In records
                Dim cmd = con.CreateSqlStringCommand(sql)
                cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
                cmd.AppendInParameter("Zeile", GetType(Integer), rec.Key)
                For i = 0 To columns.Count - 1
                    Dim value As String = Nothing
                    ' A position beyond the record's field count, for example position 3 in a
                    ' record of 2 fields, logs a warning and inserts NULL.
                    If positions(i) > 0 AndAlso positions(i) <= rec.Value.Count Then
                        value = rec.Value(positions(i) - 1)
                    ElseIf positions(i) > 0 Then
                        AddItem(CStr(rec.Key), "Zeile " & rec.Key & ": Spalte " & positions(i) & " (" & columns(i).Feld & ") fehlt", TraceLevel.Warning)
                    End If
                    cmd.AppendInParameter("p" & i, GetType(String), value)
                Next
                ' A failed INSERT is logged as an error and the loop goes on, so one bad record
                ' does not stop the rest.
                Try
                    cmd.ExecuteNonQuery()
                    _ImportedRecords += 1
                Catch ex As Exception
                    AddItem(CStr(rec.Key), "Zeile " & rec.Key & ": " & ex.Message, TraceLevel.Error)
                End Try
                If Message IsNot Nothing Then Message.DoMeterUpdate()
            Next
            If Message IsNot Nothing Then Message.DoMeterRemove()
            ' The closing summary, for example "8 von 10 Datensätzen …", is an Info item and so
            ' adds to neither warning nor error count.
            AddItem("", ImportedRecords & " von " & TotalRecords & " Datensätzen aus " & Path.GetFileName(Filename) & " eingelesen", TraceLevel.Info)
        End Sub

        ''' <summary>The first records of the file, one item per record (key: line number) with its fields joined by tabs.</summary>
        Public Function ImportPrewView(maxRecords As Integer) As UiStringCollection
            ' Reads and parses the whole file again and refills ColumnTitles, so the header row
            ' never appears among the preview lines.
            Dim result As New UiStringCollection
            For Each rec In ReadRecords().Take(maxRecords)
                result.Add(CStr(rec.Key), String.Join(vbTab, rec.Value))
            Next
            Return result
        End Function

        Public Function CountProtokollWarnings() As Integer
            Return Protokoll.Items.Where(Function(i) i.MeldungsTyp = TraceLevel.Warning).Count()
        End Function

        Public Function CountProtokollErrors() As Integer
            Return Protokoll.Items.Where(Function(i) i.MeldungsTyp = TraceLevel.Error).Count()
        End Function

        ''' <summary>The import's messages as an import log of the company.</summary>
        Public Function ProtokollToUiProtokoll() As UiProtokoll
            Dim result As New UiProtokoll With {.Mandant = _mandant}
            For Each item In Protokoll.Items
                result.Add(item)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Source holds only the file name, without its path.
        ''' </summary>
        Private Sub AddItem(key As String, meldung As String, typ As TraceLevel)
            Protokoll.Items.Add(New UiProtokollItem With {.Key = key, .Meldung = meldung, .Source = Path.GetFileName(Filename), .MeldungsTyp = typ})
        End Sub

        Private Function ColumnPosition(col As UiImportDefinitionColumn) As Integer
            ' An explicit column number wins; without a header row Spalte is used even when it is
            ' 0, and that field then counts as missing.
            If col.Spalte > 0 OrElse Not ImportDefinition.HasColumnTitles Then Return col.Spalte
            ' Header titles are trimmed and compared without regard to case, while col.Titel is
            ' used as it stands; FindIndex's -1 for no match becomes 0, so title "Preis" in the
            ' third header cell gives 3.
            Return ColumnTitles.FindIndex(Function(t) String.Equals(t.Trim(), col.Titel, StringComparison.OrdinalIgnoreCase)) + 1
        End Function

        ''' <summary>The file's data records by line number (the header row, if any, goes to ColumnTitles); empty lines are skipped.</summary>
        Private Function ReadRecords() As List(Of KeyValuePair(Of Integer, List(Of String)))
            Dim def = ImportDefinition
            ' Utf8ToAnsi takes precedence over Oem2Ansi: code page 65001 is UTF-8, 850 the OEM
            ' code page and 1252 Windows ANSI, the fallback.
            Dim encoding = System.Text.Encoding.GetEncoding(If(def.Utf8ToAnsi, 65001, If(def.Oem2Ansi, 850, 1252)))
            Dim text = File.ReadAllText(Filename, encoding)
            ' Only the first character of each separator setting is used; an empty column
            ' separator falls back to ';' and an empty text separator turns quoting off.
            Dim records = Parse(text, If(String.IsNullOrEmpty(def.ColumnSeparator), ";"c, def.ColumnSeparator(0)),
                                If(String.IsNullOrEmpty(def.TextSeparator), Nothing, CType(def.TextSeparator(0), Char?)))
            ColumnTitles.Clear()
            If def.HasColumnTitles AndAlso records.Count > 0 Then
                ColumnTitles.AddRange(records(0).Value)
                records.RemoveAt(0)
            End If
            Return records
        End Function

        ''' <summary>
        ''' Splits delimited text into records of fields. Inside the text qualifier separators and line
        ''' breaks are data and a doubled qualifier stands for one.
        ''' </summary>
        Public Shared Function Parse(text As String, separator As Char, qualifier As Char?) As List(Of KeyValuePair(Of Integer, List(Of String)))
            Dim result As New List(Of KeyValuePair(Of Integer, List(Of String)))
            Dim fields As New List(Of String)
            Dim field As New StringBuilder
            Dim quoted = False, wasQuoted = False
            ' line follows physical lines and recordLine keeps the line a record starts on, so a
            ' record whose quoted field spans lines is keyed by its first line.
            Dim line = 1, recordLine = 1
            Dim i = 0
            While i < text.Length
                Dim c = text(i)
                If quoted Then
                    ' Inside quotes a doubled qualifier yields one character: with qualifier '"'
                    ' the text "a""b" gives a"b; a single qualifier closes the quoting.
                    If qualifier.HasValue AndAlso c = qualifier.Value Then
                        If i + 1 < text.Length AndAlso text(i + 1) = qualifier.Value Then
                            field.Append(c)
                            i += 1
                        Else
                            quoted = False
                        End If
                    Else
                        If c = vbLf Then line += 1
                        field.Append(c)
                    End If
                ElseIf qualifier.HasValue AndAlso c = qualifier.Value AndAlso field.ToString().Trim() = "" AndAlso Not wasQuoted Then
                    field.Clear()
                    quoted = True
                    wasQuoted = True
                ElseIf c = separator Then
                    fields.Add(field.ToString())
                    field.Clear()
                    wasQuoted = False
                ElseIf c = vbCr OrElse c = vbLf Then
                    ' CR LF counts as one line break; a lone CR or a lone LF also ends a record.
                    If c = vbCr AndAlso i + 1 < text.Length AndAlso text(i + 1) = vbLf Then i += 1
                    fields.Add(field.ToString())
                    ' An empty line is skipped, but a line holding only an empty quoted field ""
                    ' is kept as a record.
                    If fields.Count > 1 OrElse fields(0) <> "" OrElse wasQuoted Then result.Add(New KeyValuePair(Of Integer, List(Of String))(recordLine, fields))
                    fields = New List(Of String)
                    field.Clear()
                    wasQuoted = False
                    line += 1
                    recordLine = line
                ElseIf Not wasQuoted Then
                    field.Append(c)
                End If
                i += 1
            End While
            ' Keeps a last record that has no closing line break, while a trailing line break adds
            ' no empty record.
            If field.Length > 0 OrElse fields.Count > 0 OrElse wasQuoted Then
                fields.Add(field.ToString())
                result.Add(New KeyValuePair(Of Integer, List(Of String))(recordLine, fields))
            End If
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose releases only the company reference; the log and counters stay readable.
            _mandant = Nothing
        End Sub

    End Class

End Namespace
