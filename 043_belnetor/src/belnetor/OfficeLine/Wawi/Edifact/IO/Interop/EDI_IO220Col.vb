' Presents a .NET EDI_IO220Col to COM as landeZa.EDI_IO220Col, with _realObject as the single
' store. Items cross the boundary in two directions: Add unwraps the COM item into its inner
' record, and Item wraps a stored record in a new EDI_IO220 on every read. The base collection
' class reaches the same list through GetRealList and GetRealEnumerator, so its members and these
' see the same items.
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
<ProgId("landeZa.EDI_IO220Col")> _
<ComDefaultInterface(GetType(landeZa._EDI_IO220Col))> _
<Guid("c814473e-6dd5-4e89-ac9f-4f3a88389c69")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IO220Col
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IO220, belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO220)
    Implements landeZa.EDI_IO220Col


	Private _realObject as belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO220Col


    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO220Col)
		_realObject = realObject
	End Sub

    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO220Col()
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO220Col
        Return _realObject

    End Function

''' <summary>
''' CType succeeds only for this assembly's EDI_IO220 wrapper, and any other landeZa.EDI_IO220
''' implementation throws. ByRef follows the interface signature, and IVx is never reassigned.
''' </summary>
Public Overloads Sub Add(ByRef IVx As landeZa.EDI_IO220) Implements landeZa.EDI_IO220Col.Add
_realObject.Add(CType(IVx, EDI_IO220).GetRealObject)
End Sub
''' <summary>
''' The index goes to RemoveAt unchanged, the same numbering Item reads with.
''' </summary>
Public Overloads Sub Remove(ByVal index As Integer) Implements landeZa.EDI_IO220Col.Remove
_realObject.RemoveAt(index)
End Sub
Public Overloads Function Count() As Integer Implements landeZa.EDI_IO220Col.Count
Count = _realObject.Count
End Function
Public Overloads Sub Clear() Implements landeZa.EDI_IO220Col.Clear
_realObject.Clear()
End Sub
''' <summary>
''' Gives the base class the very list that Add, Remove and Clear change.
''' </summary>
Protected overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO220)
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
''' Shadows hides the base Item. Two reads of one index return distinct wrappers that share one
''' stored record.
''' </summary>
Public Shadows ReadOnly Property Item(ByVal Index As Integer) As landeZa.EDI_IO220 Implements landeZa.EDI_IO220Col.Item
Get
Item = New EDI_IO220(_realObject.Item(Index)) 
End Get
End Property

Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO220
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
Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object Implements landeZa.EDI_IO220Col.vntUniversal
	vntUniversal = Nothing
	' Every key falls to Case Else, which raises VB error 5. Str(7) yields " 7" and LTrim drops
	' the space, so the message ends "Funktion 7!".
	Select Case vlngFunction
		Case Else
			' Unbekannte Funktion
			Err.Raise(5, "solnoLin (vntUniversal)", "Nicht unterstützte Funktion " & Microsoft.VisualBasic.LTrim(Microsoft.VisualBasic.Str(vlngFunction)) & "!")
	End Select
End Function

Public Function NewEnum() As Object Implements landeZa.EDI_IO220Col.NewEnum
    Return Nothing
End Function


End Class
End Namespace
