' Exposes a list of EDI_Best290 records to COM while storing only the inner .NET records of the
' Bestellung namespace. Add unwraps the passed EDI_Best290 wrapper through GetRealObject, Item
' wraps the stored record in a new EDI_Best290, and the VBCollectionBase base class reaches the
' same inner list through GetRealList and GetRealEnumerator.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung


Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

	<ProgId("selviMex.EDI_Best290Col")> _
	<ComDefaultInterface(GetType(selviMex._EDI_Best290Col))> _
	<Guid("fb3b1062-ed0a-4e66-b6ea-90d92a614b3f")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best290Col
		Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_Best290, belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290)
		Implements selviMex.EDI_Best290col

		''' <summary>
		''' Inner list that all members act on; only the constructors assign it.
		''' </summary>
		Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290Col

		Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290Col)
			_realObject = realObject
		End Sub
		' A creatable COM class must have a Public Sub New() 
		' With no parameters. Otherwise, the class will not be 
		' registered in the COM registry and cannot be created 
		' via CreateObject.
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290Col
		End Sub
		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290Col
			Return _realObject
		End Function
		''' <summary>
		''' Casts to this assembly's EDI_Best290 before unwrapping, so a different implementation of
		''' the interface throws InvalidCastException, and Nothing throws NullReferenceException.
		''' </summary>
		Public Overloads Sub Add(ByRef IVx As selviMex.EDI_Best290) Implements selviMex.EDI_Best290col.Add

			_realObject.Add(CType(IVx, EDI_Best290).GetRealObject)
		End Sub
		Sub Remove(ByVal index As Integer) Implements selviMex.EDI_Best290col.Remove
			_realObject.RemoveAt(index)
		End Sub
		Function Count() As Integer Implements selviMex.EDI_Best290col.Count
			Return _realObject.Count()
		End Function
		Sub Clear() Implements selviMex.EDI_Best290col.Clear
			_realObject.Clear()
		End Sub

		Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290)
			Get
				Return _realObject
			End Get
		End Property

		Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
			Get
				Return _realObject.GetEnumerator
			End Get
		End Property
        ''' <summary>
        ''' Each read wraps the stored record in a new EDI_Best290; edits through it change the list
        ''' entry, but repeated reads give distinct wrappers.
        ''' </summary>
        Public ReadOnly Property Item(ByVal Index As Integer) As selviMex.EDI_Best290 Implements selviMex.EDI_Best290col.Item
            Get
                Return New EDI_Best290(_realObject(Index))
            End Get
        End Property

		Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290
			Get
				Throw New Exception("not implemented")

			End Get
		End Property
		''' <summary>
		''' Rejects every function code with VB error 5; for 25 the message ends "Funktion 25!"
		''' because LTrim drops the space that Str puts before non-negative numbers.
		''' </summary>
		Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selviMex.EDI_Best290col.vntUniversal

			Select Case vlngFunction

				Case Else
					Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

			End Select

		End Function
		' So kann man den Standardnamen nicht angeben:
		Function NewEnum() Implements selviMex.EDI_Best290col.NewEnum
			NewEnum = Nothing
		End Function

	End Class
End Namespace
