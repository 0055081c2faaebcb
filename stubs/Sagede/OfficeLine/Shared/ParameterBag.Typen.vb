' Stand-in for the ERP host SDK's named-value bag (Sagede.OfficeLine.Shared.ParameterBag): the text
' and integer maps and the names of all values.
Namespace Sagede.OfficeLine.Shared

    Partial Public Class ParameterBag

        Public ReadOnly Property StringValues As New ParameterValues(Of String)
        Public ReadOnly Property IntegerValues As New ParameterValues(Of Integer)

        ''' <summary>The names of the values of every map.</summary>
        Public ReadOnly Property Keys As IList(Of String)
            Get
                Return ObjectValues.Keys.Concat(ShortValues.Keys).Concat(StringValues.Keys).Concat(IntegerValues.Keys).ToList()
            End Get
        End Property

    End Class

    Partial Public Class ParameterValues(Of T)

        Public ReadOnly Property Keys As ICollection(Of String)
            Get
                Return _values.Keys
            End Get
        End Property

    End Class

End Namespace
