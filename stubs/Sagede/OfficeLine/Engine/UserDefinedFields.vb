' Stand-in for the ERP host SDK's user-defined fields of a record
' (Sagede.OfficeLine.Engine.UserDefinedField, UserDefinedFieldCollection).
Namespace Sagede.OfficeLine.Engine

    Public Class UserDefinedField
        Public Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
        Public ReadOnly Property Name As String
        Public Property Value As Object
    End Class

    Public Class UserDefinedFieldCollection
        Implements IEnumerable(Of UserDefinedField)

        Private ReadOnly _fields As New List(Of UserDefinedField)

        Public ReadOnly Property Count As Integer
            Get
                Return _fields.Count
            End Get
        End Property

        Private Function Find(name As String) As UserDefinedField
            Return _fields.FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The field of that name (case ignored); a name not held yet is added with no value.</summary>
        Default Public ReadOnly Property Item(name As String) As UserDefinedField
            Get
                Dim field = Find(name)
                If field Is Nothing Then
                    field = New UserDefinedField(name, Nothing)
                    _fields.Add(field)
                End If
                Return field
            End Get
        End Property

        Public Function Contains(name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        Public Sub Add(field As UserDefinedField)
            _fields.Add(field)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of UserDefinedField) Implements IEnumerable(Of UserDefinedField).GetEnumerator
            Return _fields.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _fields.GetEnumerator()
        End Function

    End Class

End Namespace
