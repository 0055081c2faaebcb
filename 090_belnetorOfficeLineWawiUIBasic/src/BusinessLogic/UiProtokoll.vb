' Keeps the messages of one import as rows of abaUIProtokoll. UiProtokoll is a keyed collection:
' Initialize loads the stored rows for a company, log type, import id and log id, and the Add
' methods append new messages that exist only in memory until saved. When an item is inserted, it
' gets a numeric collection key and its Parent is set. Save walks the items, and each item either
' inserts its row or updates it. An item takes the table name, ProtokollId, ImportId and
' ProtokollTyp from its parent at save time, so these must be set before saving.
Imports System.Collections.ObjectModel
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

    ''' <summary>One message of an import log, stored as a row of abaUIProtokoll.</summary>
    Public Class UiProtokollItem

        ''' <summary>
        ''' Optional company binding; when Nothing, Save falls back to the parent's Mandant.
        ''' </summary>
        Private _mandant As Mandant

        Public Property Id As Integer
        Public Property Key As String = ""
        Public Property Meldung As String = ""
        Public Property Source As String = ""
        Public Property MeldungsTyp As TraceLevel
        ''' <summary>
        ''' Key within the collection, separate from Key (stored as Schluessel); InsertItem fills it
        ''' when empty.
        ''' </summary>
        Public Property CollectionKey As String
        ''' <summary>
        ''' Set by UiProtokoll.InsertItem; without it Save returns False, because the table and the
        ''' ids come from the parent.
        ''' </summary>
        Public Property Parent As UiProtokoll

        ''' <summary>Binds the item to the company; nothing is written until Save.</summary>
        Public Sub Initialize(man As Mandant)
            _mandant = man
        End Sub

        ''' <summary>Writes the item to its log's table (insert once, then update).</summary>
        Public Function Save() As Boolean
            ' The item's own binding wins over the parent's company.
            Dim man = If(_mandant, Parent?.Mandant)
            If man Is Nothing OrElse Parent Is Nothing Then Return False
            Dim con = man.MainDevice.GenericConnection
            Dim cmd As Sagede.OfficeLine.Data.IGenericCommand
            ' Id 0 means the row was never stored.
            If Id = 0 Then
                ' SELECT SCOPE_IDENTITY() runs in the same batch, so ExecuteScalar returns the new
                ' row's identity; Zeitpunkt is set by the server only on insert and an update
                ' keeps it.
                cmd = con.CreateSqlStringCommand("INSERT INTO " & Parent.GetTableName() & " (Mandant, ProtokollID, ImportID, ProtokollTyp, Schluessel, Meldung, Quelle, MeldungsTyp, Zeitpunkt) " &
                                                 "VALUES (@Mandant, @ProtokollID, @ImportID, @ProtokollTyp, @Schluessel, @Meldung, @Quelle, @MeldungsTyp, GETDATE()); SELECT SCOPE_IDENTITY()")
            Else
                cmd = con.CreateSqlStringCommand("UPDATE " & Parent.GetTableName() & " SET ProtokollID = @ProtokollID, ImportID = @ImportID, ProtokollTyp = @ProtokollTyp, Schluessel = @Schluessel, " &
                                                 "Meldung = @Meldung, Quelle = @Quelle, MeldungsTyp = @MeldungsTyp WHERE Mandant = @Mandant AND ID = @ID")
                cmd.AppendInParameter("ID", GetType(Integer), Id)
            End If
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("ProtokollID", GetType(Integer), Parent.ProtokollId)
            cmd.AppendInParameter("ImportID", GetType(Integer), Parent.ImportId)
            ' Enums are stored as smallint, e.g. ProtokollTyp.Import as 1 and TraceLevel.Error as
            ' 2.
            cmd.AppendInParameter("ProtokollTyp", GetType(Short), CShort(Parent.ProtokollTyp))
            cmd.AppendInParameter("Schluessel", GetType(String), Key)
            cmd.AppendInParameter("Meldung", GetType(String), Meldung)
            cmd.AppendInParameter("Quelle", GetType(String), Source)
            cmd.AppendInParameter("MeldungsTyp", GetType(Short), CShort(MeldungsTyp))
            If Id = 0 Then
                ' Keeping the new identity makes the next Save update this row instead of
                ' inserting a second one.
                Id = CInt(cmd.ExecuteScalar())
            Else
                cmd.ExecuteNonQuery()
            End If
            Return True
        End Function

    End Class

    ''' <summary>
    ''' The log of one import: messages by level, reachable by position or by their collection key
    ''' (given on adding: the next free number).
    ''' </summary>
    Public Class UiProtokoll
        Inherits KeyedCollection(Of String, UiProtokollItem)

        ''' <summary>
        ''' Last number handed out as a collection key; it only grows and Clear does not reset it,
        ''' so keys continue counting after a reload.
        ''' </summary>
        Private _nextKey As Integer

        Public Property Mandant As Mandant
        Public Property ProtokollTyp As ProtokollTyp = ProtokollTyp.Import
        Public Property ImportId As Integer
        Public Property ProtokollId As Integer

        ''' <summary>Binds the log to an import and reads the messages stored for it. True when some were found.</summary>
        Public Function Initialize(man As Mandant, typ As ProtokollTyp, importId As Integer, protokollId As Integer) As Boolean
            ' These are set before the items are read, because each item reads them from its
            ' parent when it saves.
            Mandant = man
            ProtokollTyp = typ
            Me.ImportId = importId
            Me.ProtokollId = protokollId
            ' Drops the items already held, so calling Initialize again does not duplicate
            ' messages.
            Clear()
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT ID, Schluessel, Meldung, Quelle, MeldungsTyp FROM " & GetTableName() &
                                                                             " WHERE Mandant = @Mandant AND ProtokollTyp = @ProtokollTyp AND ImportID = @ImportID AND ProtokollID = @ProtokollID ORDER BY ID")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("ProtokollTyp", GetType(Short), CShort(typ))
            cmd.AppendInParameter("ImportID", GetType(Integer), importId)
            cmd.AppendInParameter("ProtokollID", GetType(Integer), protokollId)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' Loaded rows go through AddItem and so get fresh collection keys; setting Id
                    ' afterwards makes a later Save update these rows.
                    Dim item = AddItem(r.GetString("Schluessel"), r.GetString("Meldung"), r.GetString("Quelle"), CType(r.GetInt16("MeldungsTyp"), TraceLevel))
                    item.Id = r.GetInt32("ID")
                End While
            End Using
            ' False for a log with no stored rows, which is not treated as an error.
            Return Count > 0
        End Function

        Public Function GetTableName() As String
            Return "abaUIProtokoll"
        End Function

        ''' <summary>
        ''' The item has no CollectionKey, so InsertItem numbers it; nothing is written until Save.
        ''' </summary>
        Public Function AddItem(key As String, meldung As String, source As String, typ As TraceLevel) As UiProtokollItem
            Dim item As New UiProtokollItem With {.Key = key, .Meldung = meldung, .Source = source, .MeldungsTyp = typ}
            Add(item)
            Return item
        End Function

        Public Function AddInfo(key As String, meldung As String) As UiProtokollItem
            Return AddItem(key, meldung, "", TraceLevel.Info)
        End Function

        Public Function AddWarning(key As String, meldung As String) As UiProtokollItem
            Return AddItem(key, meldung, "", TraceLevel.Warning)
        End Function

        Public Function AddError(key As String, meldung As String) As UiProtokollItem
            Return AddItem(key, meldung, "", TraceLevel.Error)
        End Function

        ''' <summary>Takes the host's errors and warnings into the log.</summary>
        Public Sub AppendErrors(errors As ApplicationStateInfo)
            ' Error maps to Error, Warning to Warning, and any other severity to Info; the error
            ' number becomes the Key.
            For Each e In errors
                AddItem(CStr(e.Number), e.Description, e.Source,
                        If(e.Severity = ApplicationStateSeverity.Error, TraceLevel.Error, If(e.Severity = ApplicationStateSeverity.Warning, TraceLevel.Warning, TraceLevel.Info)))
            Next
        End Sub

        Public Function CountInfos() As Integer
            ' Each count call walks the whole collection.
            Return Enumerable.Count(Me, Function(i) i.MeldungsTyp = TraceLevel.Info)
        End Function

        Public Function CountWarnings() As Integer
            Return Enumerable.Count(Me, Function(i) i.MeldungsTyp = TraceLevel.Warning)
        End Function

        Public Function CountErrors() As Integer
            Return Enumerable.Count(Me, Function(i) i.MeldungsTyp = TraceLevel.Error)
        End Function

        ''' <summary>Writes every message of the log. A log without company is not saved.</summary>
        Public Function Save() As Boolean
            ' Save stops at the first item that fails and returns False; items before it stay
            ' written.
            If Mandant Is Nothing Then Return False
            For Each entry In Me
                If Not entry.Save() Then Return False
            Next
            Return True
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As UiProtokollItem)
            ' Taken keys are skipped to avoid a duplicate key. Example: with "1" and "2"
            ' auto-assigned and an item added under "3", _nextKey goes from 2 to 3, which is
            ' taken, then to 4.
            If String.IsNullOrEmpty(item.CollectionKey) Then
                Do
                    _nextKey += 1
                Loop While Contains(CStr(_nextKey))
                item.CollectionKey = CStr(_nextKey)
            End If
            ' Parent is set before the base insert, so the item can save as soon as it is in the
            ' collection.
            item.Parent = Me
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Function GetKeyForItem(item As UiProtokollItem) As String
            Return item.CollectionKey
        End Function

    End Class

End Namespace
