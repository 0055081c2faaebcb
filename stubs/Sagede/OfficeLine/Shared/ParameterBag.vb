' Stand-in for the ERP host SDK's named-value bag (Sagede.OfficeLine.Shared.ParameterBag): values
' kept by name, one map per value type.
Namespace Sagede.OfficeLine.Shared

    Public Class ParameterBag

        Public ReadOnly Property ObjectValues As New ParameterValues(Of Object)
        Public ReadOnly Property ShortValues As New ParameterValues(Of Short)

        Public Function ExistParameter(name As String) As Boolean
            Return ObjectValues.Contains(name) OrElse ShortValues.Contains(name)
        End Function

    End Class

    ''' <summary>Values by name, compared without case; reading a missing name gives the type's default.</summary>
    Public Class ParameterValues(Of T)

        Private ReadOnly _values As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(name As String) As T
            Get
                Dim value As T = Nothing
                _values.TryGetValue(name, value)
                Return value
            End Get
            Set(value As T)
                _values(name) = value
            End Set
        End Property

        Public Sub Add(name As String, value As T)
            _values.Add(name, value)
        End Sub

        Public Function Contains(name As String) As Boolean
            Return _values.ContainsKey(name)
        End Function

        Public Function Remove(name As String) As Boolean
            Return _values.Remove(name)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _values.Count
            End Get
        End Property

    End Class

End Namespace
