' Presents a .NET EDI_IO300Col to COM as landeZa.EDI_IO300Col, holding all items in _realObject.
' Add unwraps an incoming EDI_IO300 with GetRealObject before storing it. Item wraps the stored
' record in a new EDI_IO300 each time. The base class reads the same list through GetRealList and
' GetRealEnumerator, so Count, Remove and Clear act on the store that base members see.
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
<ProgId("landeZa.EDI_IO300Col")> _
<ComDefaultInterface(GetType(landeZa._EDI_IO300Col))> _
<Guid("b47830dc-d0b2-413c-b97a-104fbfa82352")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IO300Col
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IO300, belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300)
    Implements landeZa.EDI_IO300Col


	Private _realObject as belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300Col


    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300Col)
		_realObject = realObject
	End Sub

    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300Col()
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300Col
        Return _realObject

    End Function

''' <summary>
''' Only this assembly's EDI_IO300 wrapper survives the CType; a foreign landeZa.EDI_IO300
''' implementation throws. IVx is never reassigned despite ByRef.
''' </summary>
Public Overloads Sub Add(ByRef IVx As landeZa.EDI_IO300) Implements landeZa.EDI_IO300Col.Add
_realObject.Add(CType(IVx, EDI_IO300).GetRealObject)
End Sub
''' <summary>
''' The index is forwarded unchanged to RemoveAt and follows the same numbering as Item.
''' </summary>
Public Overloads Sub Remove(ByVal index As Integer) Implements landeZa.EDI_IO300Col.Remove
_realObject.RemoveAt(index)
End Sub
Public Overloads Function Count() As Integer Implements landeZa.EDI_IO300Col.Count
Count = _realObject.Count
End Function
Public Overloads Sub Clear() Implements landeZa.EDI_IO300Col.Clear
_realObject.Clear()
End Sub
''' <summary>
''' Exposes the inner list itself to the base class, not a copy.
''' </summary>
Protected overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300)
Get
Return _realObject
End Get
End Property
Protected overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
Get
Return _realObject.GetEnumerator
End Get
End Property
''' <summary>
''' Each call creates a new wrapper, so two reads of index 0 are different objects sharing one
''' record.
''' </summary>
Public Shadows ReadOnly Property Item(ByVal Index As Integer) As landeZa.EDI_IO300 Implements landeZa.EDI_IO300Col.Item
Get
Item = New EDI_IO300(_realObject.Item(Index)) 
End Get
End Property

Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300
Get
throw new System.Exception("not implemented")
End Get
End Property
' Function       : Universalfunktion zum einheitlichen
'                  Funktionsaufruf fuer OLE-Automationsserver.
' Parameter      : Bezeichnung            Bedeutung
'                  vlngFunction           Funktionsschluessel
'                  rvntParams             Array von beliebigen
'                                         Parametern
Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object Implements landeZa.EDI_IO300Col.vntUniversal
	vntUniversal = Nothing
	' Only Case Else exists, so any key raises error 5. For key 3, LTrim strips the sign space Str
	' adds, giving "Nicht unterstützte Funktion 3!".
	Select Case vlngFunction
		Case Else
			' Unbekannte Funktion
			Err.Raise(5, "solnoLin (vntUniversal)", "Nicht unterstützte Funktion " & Microsoft.VisualBasic.LTrim(Microsoft.VisualBasic.Str(vlngFunction)) & "!")
	End Select
End Function

Public Function NewEnum() As Object Implements landeZa.EDI_IO300Col.NewEnum
    Return Nothing
End Function


End Class
End Namespace
