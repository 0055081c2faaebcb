' Stand-in for the ERP host SDK's parameters of a macro process call
' (Sagede.Shared.RealTimeData.Common.NamedParameters): named values in the order given.
Imports Sagede.Core.Data

Namespace Sagede.Shared.RealTimeData.Common

    Public Class NamedParameters
        Implements IEnumerable(Of NamedParameter)

        Private ReadOnly _items As New List(Of NamedParameter)

        Public Sub Add(name As String, value As Object)
            _items.Add(New NamedParameter(name, value))
        End Sub

        ''' <summary>The parameter of that name; Nothing when there is none.</summary>
        Public Function TryGetItem(name As String) As NamedParameter
            Return _items.FirstOrDefault(Function(p) p.Name = name)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of NamedParameter) Implements IEnumerable(Of NamedParameter).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

End Namespace
