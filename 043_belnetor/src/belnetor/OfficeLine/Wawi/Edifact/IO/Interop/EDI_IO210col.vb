' Exposes a collection of EDI_IO210 records to COM clients by forwarding Add, Remove, Count, Clear
' and indexed reads to the real collection in _realObject. Add stores the record unwrapped from
' each EDI_IO210. Item returns a fresh EDI_IO210 around the stored record, so COM clients see
' wrappers while the list keeps records.
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
<System.Runtime.InteropServices.ProgId("landeZa.EDI_IO210Col")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("075e9d70-1f56-4892-a321-1f6c2651bac8")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(landeZa._EDI_IO210Col))> _
Public Class EDI_IO210Col
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IO210, belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210)
    Implements landeZa.EDI_IO210Col

    ''' <summary>
    ''' One shared instance returned by GetRealObject, GetRealList and GetRealEnumerator, so all of
    ''' them see the same contents.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210Col


    Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210Col)
        _realObject = realObject
    End Sub

    Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210Col
    End Sub

    Public Sub Add(ByRef IVx As landeZa.EDI_IO210) Implements landeZa.EDI_IO210Col.Add
        ' The item must be an EDI_IO210 from this layer. DirectCast throws InvalidCastException
        ' for any other implementation, and Nothing fails when GetRealObject is called on it.
        _realObject.Add(DirectCast(IVx, EDI_IO210).GetRealObject)

	End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210Col
        Return _realObject
    End Function

	Public Sub Remove(ByVal index As Integer) Implements landeZa.EDI_IO210Col.Remove
        ' RemoveAt gets the index exactly as passed, so it follows Item's numbering.
        _realObject.RemoveAt(index)
    End Sub

	Public Function Count() As Integer Implements landeZa.EDI_IO210Col.Count
        Return _realObject.Count
    End Function

	Public Sub Clear() Implements landeZa.EDI_IO210Col.Clear
        _realObject.Clear()
    End Sub

	Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210)
        Get
            Return _realObject
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            ' The enumerator yields real records, not wrappers.
            Return _realObject.GetEnumerator()
        End Get
    End Property

	Public ReadOnly Property Item(ByVal Index As Integer) As landeZa.EDI_IO210 Implements landeZa.EDI_IO210Col.Item
		Get
            ' Every read wraps the record anew. Holding on to an earlier result still edits the
            ' same record, but it is a different object from a later read of that index.
            Return New EDI_IO210(_realObject(Index))
        End Get
	End Property

	Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210
		Get
			Throw New Exception("not implemented")
		End Get
	End Property

	Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements landeZa.EDI_IO210Col.vntUniversal
		Dim vntRet As Object
		vntRet = Nothing
		' Every function number falls to Case Else and raises error 5. For 42, Str gives " 42" and
		' LTrim leaves "42" in the message.
		Select Case vlngFunction
			Case Else
				Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
		End Select
		vntUniversal = vntRet
	End Function
	Public Function NewEnum() As Object Implements landeZa.EDI_IO210Col.NewEnum
		NewEnum = Nothing
	End Function

End Class
End Namespace
