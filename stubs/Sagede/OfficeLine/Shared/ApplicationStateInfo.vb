' Stand-in for the ERP host SDK's error and message list (Sagede.OfficeLine.Shared.ApplicationStateInfo)
' with its items and severities.
Namespace Sagede.OfficeLine.Shared

    Public Enum ApplicationStateSeverity
        Information = 0
        Warning = 1
        [Error] = 2
    End Enum

    Public Class ApplicationStateInfoItem

        Public Sub New(number As Integer, description As String, source As String, severity As ApplicationStateSeverity)
            Me.Number = number
            Me.Description = description
            Me.Source = source
            Me.Severity = severity
        End Sub

        Public Property Number As Integer
        Public Property Description As String
        Public Property Source As String
        Public Property Severity As ApplicationStateSeverity

    End Class

    Public Class ApplicationStateInfo
        Implements IEnumerable(Of ApplicationStateInfoItem)

        Private ReadOnly _items As New List(Of ApplicationStateInfoItem)

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ApplicationStateInfoItem
            Get
                Return _items(index)
            End Get
        End Property

        Public Sub Add(item As ApplicationStateInfoItem)
            _items.Add(item)
        End Sub

        ''' <summary>Adds an item of severity Error.</summary>
        Public Sub AppendError(number As Integer, description As String)
            _items.Add(New ApplicationStateInfoItem(number, description, String.Empty, ApplicationStateSeverity.Error))
        End Sub

        Public Sub Clear()
            _items.Clear()
        End Sub

        ''' <summary>Appends this list's items to another list.</summary>
        Public Sub CopyTo(target As ApplicationStateInfo)
            For Each i In _items
                target.Add(i)
            Next
        End Sub

        ''' <summary>Runs the action on each item that is a T.</summary>
        Public Sub ForEach(Of T As ApplicationStateInfoItem)(action As Action(Of T))
            For Each i In _items.OfType(Of T)().ToList()
                action(i)
            Next
        End Sub

        ''' <summary>The descriptions of all items, one a line.</summary>
        Public Function GetDescriptionSummary() As String
            Return String.Join(Environment.NewLine, _items.Select(Function(i) i.Description))
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ApplicationStateInfoItem) Implements IEnumerable(Of ApplicationStateInfoItem).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

End Namespace
