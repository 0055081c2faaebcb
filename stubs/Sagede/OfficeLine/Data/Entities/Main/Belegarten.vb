' Stand-in for the ERP host SDK's document kind entities (Sagede.OfficeLine.Data.Entities.Main:
' VKBelegartenSet/Item, EKBelegartenSet/Item) and the device's entity access (MainDevice.Entities),
' read from the host tables KHKVKBelegarten/KHKEKBelegarten (stubs/Sagede/Sql/Tables).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Data.Entities.Main

Namespace Sagede.OfficeLine.Data.Entities.Main

    Public MustInherit Class BelegartenItem
        Public Property Kennzeichen As String = ""
        Public Property Bezeichnung As String = ""
        Public ReadOnly Property UserDefinedFields As New UserDefinedFieldCollection
    End Class

    Public Class VKBelegartenItem
        Inherits BelegartenItem
    End Class

    Public Class EKBelegartenItem
        Inherits BelegartenItem
    End Class

    Public Class VKBelegartenSet
        Inherits List(Of VKBelegartenItem)
    End Class

    Public Class EKBelegartenSet
        Inherits List(Of EKBelegartenItem)
    End Class

    ''' <summary>The rows of one document kind table; columns USER_* become user-defined fields.</summary>
    Public Class BelegartenEntity(Of TSet As {List(Of TItem), New}, TItem As {BelegartenItem, New})

        Private ReadOnly _connection As GenericConnection
        Private ReadOnly _table As String

        Friend Sub New(connection As GenericConnection, table As String)
            _connection = connection
            _table = table
        End Sub

        Public Function GetList() As TSet
            Dim result As New TSet
            Using cmd = _connection.NewCommand("SELECT * FROM " & _table)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim item As New TItem
                        For i = 0 To r.FieldCount - 1
                            Dim value = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                            Select Case r.GetName(i).ToUpperInvariant()
                                Case "KENNZEICHEN" : item.Kennzeichen = CStr(value)
                                Case "BEZEICHNUNG" : item.Bezeichnung = CStr(value)
                                Case Else
                                    If r.GetName(i).StartsWith("USER_", StringComparison.OrdinalIgnoreCase) Then item.UserDefinedFields(r.GetName(i)).Value = value
                            End Select
                        Next
                        result.Add(item)
                    End While
                End Using
            End Using
            Return result
        End Function

    End Class

    Public Class MainEntities
        Friend Sub New(connection As GenericConnection)
            VKBelegarten = New BelegartenEntity(Of VKBelegartenSet, VKBelegartenItem)(connection, "KHKVKBelegarten")
            EKBelegarten = New BelegartenEntity(Of EKBelegartenSet, EKBelegartenItem)(connection, "KHKEKBelegarten")
        End Sub
        Public ReadOnly Property VKBelegarten As BelegartenEntity(Of VKBelegartenSet, VKBelegartenItem)
        Public ReadOnly Property EKBelegarten As BelegartenEntity(Of EKBelegartenSet, EKBelegartenItem)
    End Class

End Namespace

Namespace Sagede.OfficeLine.Data

    Partial Public Class MainDevice

        Private _entities As MainEntities

        Public ReadOnly Property Entities As MainEntities
            Get
                If _entities Is Nothing Then _entities = New MainEntities(GenericConnection)
                Return _entities
            End Get
        End Property

    End Class

End Namespace
