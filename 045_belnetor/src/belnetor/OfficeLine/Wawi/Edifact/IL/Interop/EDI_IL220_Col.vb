' Makes three kinds of EDI record list usable from COM by wrapping .NET lists of EDI_IL220,
' EDI_IL240 and EDI_IL300 records. Each wrapper class holds one underlying list in _realObject and
' forwards Add, Remove, Count and Clear to it. Items are converted at the boundary: Add unwraps a
' COM item through its GetRealObject, and Item wraps a stored record in a new item wrapper. The
' three classes share one structure and differ only in element type, GUID and ProgId, so a change
' to one usually needs the same change in the others. GetRealList and GetRealEnumerator pass the
' underlying list to the base class VBCollectionBase.
Imports belnetor.OfficeLine.Wawi.Edifact.IL
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Interop
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop
	''' <summary>
	''' COM-visible list of EDI_IL220 records. With ClassInterfaceType.None, COM clients only see
	''' the members of the default interface selreLio._EDI_IL220Col. Registered clients bind to the
	''' fixed GUID and ProgId, so changing either breaks them.
	''' </summary>
	<System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL220Col"), _
	 System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(selreLio._EDI_IL220Col)), System.Runtime.InteropServices.GuidAttribute("8414f111-be68-473a-a07c-866445d766ba"), _
	 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
	Public Class EDI_IL220Col
		Inherits VBCollectionBase(Of belnetor.OfficeLine.Wawi.Edifact.IL.Interop.EDI_IL220, belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL220)
		Implements selreLio.EDI_IL220Col

#Region "Eigenschaften"

		''' <summary>
		''' The wrapper keeps no items of its own, so Count, Item and the base-class overrides all
		''' reflect this one list.
		''' </summary>
		Private _realObject As IL.EDI_IL220Col

#End Region

		''' <summary>
		''' Wraps a list that already exists on the .NET side, so Add, Remove and Clear then change
		''' that same list.
		''' </summary>
		Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL220Col)
			_realObject = realObject
		End Sub

		''' <summary>
		''' COM creation through the ProgId lands here and starts with a new, empty underlying list.
		''' </summary>
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL220Col()
		End Sub

		''' <summary>
		''' Gives .NET code the underlying list, for example after a COM client has filled it
		''' through Add.
		''' </summary>
		Public Function GetRealObject() As IL.EDI_IL220Col
			Return _realObject
		End Function

		''' <summary>
		''' IVx must be this assembly's EDI_IL220 wrapper. DirectCast throws InvalidCastException
		''' for any other implementation of selreLio.EDI_IL220, and a Nothing argument fails when
		''' GetRealObject is called on it. Only the unwrapped record is stored, not the wrapper
		''' instance.
		''' </summary>
		Public Sub Add(ByRef IVx As selreLio.EDI_IL220) Implements selreLio.EDI_IL220Col.Add
			_realObject.Add(DirectCast(IVx, EDI_IL220).GetRealObject())
		End Sub

		''' <summary>
		''' The index goes unchanged to RemoveAt of the underlying list, so its base and range
		''' checks are that list's, the same ones Item relies on.
		''' </summary>
		Public Sub Remove(ByVal index As Integer) Implements selreLio.EDI_IL220Col.Remove
			_realObject.RemoveAt(index)
		End Sub

		Public Function Count() As Integer Implements selreLio.EDI_IL220Col.Count
			Return _realObject.Count
		End Function

		Public Sub Clear() Implements selreLio.EDI_IL220Col.Clear
			_realObject.Clear()
		End Sub

		''' <summary>
		''' Hands the underlying list to VBCollectionBase as the typed list its own members work on.
		''' </summary>
		Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of IL.EDI_IL220)
			Get
				Return _realObject
			End Get
		End Property

		''' <summary>
		''' Enumeration through the base class runs over the underlying records, not over COM
		''' wrappers.
		''' </summary>
		Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
			Get
				Return _realObject.GetEnumerator
			End Get
		End Property

		''' <summary>
		''' Builds a new wrapper on every read, so two reads of the same index return distinct COM
		''' objects over the same record, and a property set on either changes that record. Shadows
		''' hides the base class's Item for callers of this type.
		''' </summary>
		Public Shadows ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL220 Implements selreLio.EDI_IL220Col.Item
			Get
				Return New EDI_IL220(_realObject(Index))
			End Get
		End Property

		''' <summary>
		''' Lookup by string key is not supported; any call that reaches this property throws,
		''' whatever the key.
		''' </summary>
		Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL220
			Get
				Throw New System.Exception("not implemented")
			End Get
		End Property

		''' <summary>
		''' Every vlngFunction value falls to Case Else and raises an error. A supported function
		''' would need its own Case before Case Else that fills vntRetVal.
		''' </summary>
		Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object Implements selreLio.EDI_IL220Col.vntUniversal

			Dim vntRetVal As Object = Nothing

			Select Case vlngFunction

			Case Else ' Nicht unterstützte Funktion
				' Error 5 is the VB run-time code for an invalid procedure call. Str gives
				' non-negative numbers a leading space, which LTrim drops. For 7 the message reads
				' "Nicht unterstützte Funktion 7!", and for -3 it ends in "-3!".
				Err.Raise(5, "solnoLin (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

			End Select

			vntUniversal = vntRetVal

		End Function

		''' <summary>
		''' Returns Nothing instead of an enumerator, so COM clients walk the list with Count and
		''' Item.
		''' </summary>
		Public Function NewEnum() As Object Implements selreLio.EDI_IL220Col.NewEnum
			Return Nothing
		End Function
	End Class

	''' <summary>
	''' Follows the EDI_IL220Col pattern for EDI_IL240 records, with its own GUID and ProgId that
	''' registered COM clients bind to.
	''' </summary>
	<System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL240Col"), _
	 System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(selreLio._EDI_IL240Col)), System.Runtime.InteropServices.GuidAttribute("8512957a-8dbb-41f8-a8b3-181dd8bf5664"), _
	 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
	Public Class EDI_IL240Col
		Inherits VBCollectionBase(Of belnetor.OfficeLine.Wawi.Edifact.IL.Interop.EDI_IL240, belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240)
		Implements selreLio.EDI_IL240Col

#Region "Eigenschaften"

		''' <summary>
		''' Sole store of the items; each member below forwards to it as in EDI_IL220Col.
		''' </summary>
		Private _realObject As IL.EDI_IL240Col

#End Region

		Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240Col)
			_realObject = realObject
		End Sub

		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240Col()
		End Sub

		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240Col
			Return _realObject
		End Function

		Public Sub Add(ByRef IVx As selreLio.EDI_IL240) Implements selreLio.EDI_IL240Col.Add
			' Throws for Nothing or for any selreLio.EDI_IL240 that is not this assembly's
			' EDI_IL240 wrapper.
			_realObject.Add(DirectCast(IVx, EDI_IL240).GetRealObject())
		End Sub

		Public Sub Remove(ByVal index As Integer) Implements selreLio.EDI_IL240Col.Remove
			_realObject.RemoveAt(index)
		End Sub

		Public Function Count() As Integer Implements selreLio.EDI_IL240Col.Count
			Return _realObject.Count
		End Function

		Public Sub Clear() Implements selreLio.EDI_IL240Col.Clear
			_realObject.Clear()
		End Sub

		Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of IL.EDI_IL240)
			Get
				Return _realObject
			End Get
		End Property

		Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
			Get
				Return _realObject.GetEnumerator
			End Get
		End Property

		Public Shadows ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL240 Implements selreLio.EDI_IL240Col.Item
			Get
				' Each read returns a fresh EDI_IL240 wrapper over the stored record.
				Return New EDI_IL240(_realObject(Index))
			End Get
		End Property

		Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240
			Get
				Throw New System.Exception("not implemented")
			End Get
		End Property

		Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object Implements selreLio.EDI_IL240Col.vntUniversal

			Dim vntRetVal As Object = Nothing

			Select Case vlngFunction

			Case Else ' Nicht unterstützte Funktion
				' Raises error 5 for every function number, with the same message format as
				' EDI_IL220Col.
				Err.Raise(5, "solnoLin (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

			End Select

			vntUniversal = vntRetVal

		End Function

		Public Function NewEnum() As Object Implements selreLio.EDI_IL240Col.NewEnum
			Return Nothing
		End Function
	End Class

	''' <summary>
	''' Follows the same pattern again for EDI_IL300 records, with its own fixed GUID and ProgId.
	''' </summary>
	<System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL300Col"), _
	 System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(selreLio._EDI_IL300Col)), System.Runtime.InteropServices.GuidAttribute("6681209c-b256-4a78-b635-4006f5e3ff67"), _
	 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
	Public Class EDI_IL300Col
		Inherits VBCollectionBase(Of belnetor.OfficeLine.Wawi.Edifact.IL.Interop.EDI_IL300, belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300)
		Implements selreLio.EDI_IL300Col

#Region "Eigenschaften"

		Private _realObject As IL.EDI_IL300Col

#End Region

		Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300Col)
			_realObject = realObject
		End Sub

		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300Col()
		End Sub

		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300Col
			Return _realObject
		End Function

		Public Sub Add(ByRef IVx As selreLio.EDI_IL300) Implements selreLio.EDI_IL300Col.Add
			' Throws for Nothing or for any selreLio.EDI_IL300 that is not this assembly's
			' EDI_IL300 wrapper.
			_realObject.Add(DirectCast(IVx, EDI_IL300).GetRealObject())
		End Sub

		Public Sub Remove(ByVal index As Integer) Implements selreLio.EDI_IL300Col.Remove
			_realObject.RemoveAt(index)
		End Sub

		Public Function Count() As Integer Implements selreLio.EDI_IL300Col.Count
			Return _realObject.Count
		End Function

		Public Sub Clear() Implements selreLio.EDI_IL300Col.Clear
			_realObject.Clear()
		End Sub

		Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of IL.EDI_IL300)
			Get
				Return _realObject
			End Get
		End Property

		Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
			Get
				Return _realObject.GetEnumerator
			End Get
		End Property

		Public Shadows ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL300 Implements selreLio.EDI_IL300Col.Item
			Get
				' Each read returns a fresh EDI_IL300 wrapper over the stored record.
				Return New EDI_IL300(_realObject(Index))
			End Get
		End Property

		Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300
			Get
				Throw New System.Exception("not implemented")
			End Get
		End Property

		Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object Implements selreLio.EDI_IL300Col.vntUniversal

			Dim vntRetVal As Object = Nothing

			Select Case vlngFunction

			Case Else ' Nicht unterstützte Funktion
				' Raises error 5 for every function number, as in the other two lists.
				Err.Raise(5, "solnoLin (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

			End Select

			vntUniversal = vntRetVal

		End Function

		Public Function NewEnum() As Object Implements selreLio.EDI_IL300Col.NewEnum
			Return Nothing
		End Function
	End Class

End Namespace
