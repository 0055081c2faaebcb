' Wraps the real collection of batch references of an MDE position so COM clients can add, read,
' look up, remove and enumerate its entries. Each entry is an MdePositionRefCh wrapper around a
' real batch reference: Add unwraps it, Item and oItemByKey create a new wrapper per read.
' VBCollectionBase handles enumeration and key access through the protected overrides, which hand
' it the real collection.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.Guid("a9d39a71-20e2-4257-b763-0332c1f31890")>
<ProgId("belteBex.MdePosRefChargen")>
<ComDefaultInterface(GetType(belteBex._MdePosRefChargen))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdePosRefChargen
Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of MdePositionRefCh, belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh)
Implements belteBex.MdePosRefChargen

''' <summary>
''' Either created empty by the parameterless constructor or shared with the caller of the other
''' one.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePosRefChargen

Sub New()
Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdePosRefChargen
End Sub

Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePosRefChargen)
Me._realObject = realObject
End Sub

Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePosRefChargen
Return Me._realObject
End Function


Public Sub Add(mdePosRefCh As belteBex.MdePositionRefCh) Implements belteBex.MdePosRefChargen.Add
' Only this assembly's MdePositionRefCh class passes the cast; other implementations of the COM
' interface raise InvalidCastException.
_realObject.Add(CType(mdePosRefCh, Interop.MdePositionRefCh).GetRealObject)
End Sub


Public Shadows ReadOnly Property Item(Index As Integer) As belteBex.MdePositionRefCh Implements belteBex.MdePosRefChargen.Item
Get
' Returns Nothing for an empty slot instead of wrapping it, and a new wrapper object on every call
' otherwise.
If _realObject(Index) Is Nothing Then Return Nothing
Return New MdePositionRefCh(_realObject(Index))
End Get
End Property

Public Shadows ReadOnly Property Count As Integer Implements belteBex.MdePosRefChargen.Count
Get
Return _realObject.Count
End Get
End Property

Public Function oItemByKey(key As String) As belteBex.MdePositionRefCh Implements belteBex.MdePosRefChargen.oItemByKey
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        If _realObject(key) Is Nothing Then Return Nothing
        Return New MdePositionRefCh(_realObject(key))
    End Function

''' <summary>
''' No offset is applied, so the index follows the wrapped collection's numbering.
''' </summary>
Shadows Sub Remove(index As Integer) Implements belteBex.MdePosRefChargen.Remove
_realObject.RemoveAt(index)
End Sub


    ''' <summary>
    ''' All three GetEnumerator members lead here, keeping one enumeration path for COM and .NET
    ''' callers.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdePosRefChargen.GetEnumerator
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
''' Same key handling as oItemByKey, used by the base class.
''' </summary>
Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh
Get
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
End Get
End Property

Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh)
Get
Return Me._realObject
End Get
End Property

End Class
