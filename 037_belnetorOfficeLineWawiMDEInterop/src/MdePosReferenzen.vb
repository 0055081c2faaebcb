' Wraps the real collection of MDE position references for COM callers, forwarding count, add,
' remove, indexed and keyed access. Incoming MdePositionReferenz wrappers are unwrapped to their
' real objects before they are stored, and outgoing entries are wrapped anew on each read.
' VBCollectionBase takes care of enumeration through the protected overrides, which expose the
' real enumerator, key lookup and list.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.Guid("92ee4262-e3b5-40d7-988e-f4c38e0a5c9d")>
<ProgId("belteBex.MdePosReferenzen")>
<ComDefaultInterface(GetType(belteBex._MdePosReferenzen))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdePosReferenzen
Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of Interop.MdePositionReferenz, belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz)
Implements belteBex.MdePosReferenzen

''' <summary>
''' Kept as given to the second constructor, so the wrapper and the caller work on the same
''' collection.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePosReferenzen

Sub New()
Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdePosReferenzen
End Sub

Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePosReferenzen)
Me._realObject = realObject
End Sub

Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePosReferenzen
Return Me._realObject
End Function


Public Sub Add(mdePosRef As belteBex.MdePositionReferenz) Implements belteBex.MdePosReferenzen.Add
' Needs this assembly's MdePositionReferenz class; a foreign implementation of the COM interface
' fails the cast and Nothing fails at GetRealObject.
_realObject.Add(CType(mdePosRef, MdePositionReferenz).GetRealObject)
End Sub

Public Sub AddWithKey(mdePosRef As belteBex.MdePositionReferenz, key As String) Implements belteBex.MdePosReferenzen.AddWithKey
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        _realObject.Add(CType(mdePosRef, MdePositionReferenz).GetRealObject)
    End Sub


Public Shadows ReadOnly Property Item(Index As Integer) As belteBex.MdePositionReferenz Implements belteBex.MdePosReferenzen.Item
Get
' Reads the slot once to test for Nothing and again to wrap it; each non-empty read produces a
' fresh MdePositionReferenz.
If _realObject(Index) Is Nothing Then Return Nothing
Return New MdePositionReferenz(_realObject(Index))
End Get
End Property

Public Shadows ReadOnly Property Count As Integer Implements belteBex.MdePosReferenzen.Count
Get
Return _realObject.Count
End Get
End Property

Public Function oItemByKey(key As String) As belteBex.MdePositionReferenz Implements belteBex.MdePosReferenzen.oItemByKey
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        If _realObject(key) Is Nothing Then Return Nothing
        Return New MdePositionReferenz(_realObject(key))
End Function

''' <summary>
''' The caller's index goes to RemoveAt without adjustment.
''' </summary>
Shadows Sub Remove(index As Integer) Implements belteBex.MdePosReferenzen.Remove
_realObject.RemoveAt(index)
End Sub


''' <summary>
''' Reached from all three GetEnumerator members, so COM For Each and .NET enumeration behave alike.
''' </summary>
Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdePosReferenzen.GetEnumerator
Return MyBase.GetEnumerator()
End Function

Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
Return Me.GetEnumerator1
End Function

Public Shadows Function GetEnumerator() As System.Collections.IEnumerator
Return Me.GetEnumerator1
End Function

Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
Get
Return Me._realObject.GetEnumerator
End Get
End Property

''' <summary>
''' Key lookup used by the base class, applying HandleString before indexing just as oItemByKey
''' does.
''' </summary>
Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz
Get
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
End Get
End Property

''' <summary>
''' The live collection is returned, so base class changes land in _realObject.
''' </summary>
Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz)
Get
Return Me._realObject
End Get
End Property

End Class
