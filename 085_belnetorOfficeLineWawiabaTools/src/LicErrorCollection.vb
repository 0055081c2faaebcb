''' <summary>One licence message.</summary>
Public Class LicErrorItem

	''' <summary>
	''' The three values are fixed here; the properties have no setter, so an item cannot change
	''' once built.
	''' </summary>
	Public Sub New(number As Integer, description As String, source As String)
		lNumber = number
		sDescription = description
		sSource = source
	End Sub

	Public ReadOnly Property lNumber As Integer
	Public ReadOnly Property sDescription As String
	Public ReadOnly Property sSource As String

End Class

''' <summary>The messages of a licence check, 0-based.</summary>
Public Class LicErrorCollection

	Private ReadOnly _items As New List(Of LicErrorItem)

	Public ReadOnly Property nCount As Integer
		Get
			Return _items.Count
		End Get
	End Property

	''' <summary>
	''' index runs from 0 to nCount - 1; any other value makes the list throw
	''' ArgumentOutOfRangeException.
	''' </summary>
	Public Function oItem(index As Integer) As LicErrorItem
		Return _items(index)
	End Function

	Public Sub Add(item As LicErrorItem)
		_items.Add(item)
	End Sub

	''' <summary>All descriptions, one a line.</summary>
	Public ReadOnly Property sDescription As String
		Get
			' Joins the descriptions in the order they were added; an empty collection gives "".
			Return String.Join(Environment.NewLine, _items.ConvertAll(Function(i) i.sDescription))
		End Get
	End Property

End Class
