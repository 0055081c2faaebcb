' Exposes the bill-of-materials positions of an MDE document position as a COM collection by
' wrapping the real collection in _realObject. Each entry is an MDE document position: Add unwraps
' an incoming MdeBelegPosition, while Item and oItemByKey wrap each real entry in a new
' MdeBelegPosition. Enumeration and keyed access in VBCollectionBase run through the protected
' overrides, which give it the real enumerator, key lookup and list.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.Guid("f91110ec-dd4c-402a-823e-ec7a66cc1d97")>
<ProgId("belteBex.MdePositionStuecklisten")>
<ComDefaultInterface(GetType(belteBex._MdePositionStuecklisten))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdePositionStuecklisten
Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of MdeBelegPosition, belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition)
Implements belteBex.MdePositionStuecklisten

    ''' <summary>
    ''' Shared with the caller when passed to the constructor, otherwise a new empty collection.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionStuecklisten

    Sub New()
        Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdePositionStuecklisten
    End Sub

    Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionStuecklisten)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionStuecklisten
        Return Me._realObject
    End Function


    Public Sub Add(oMdePos As belteBex.MdeBelegPosition) Implements belteBex.MdePositionStuecklisten.Add
        ' The cast accepts only this assembly's MdeBelegPosition class; any other implementation
        ' of the COM interface throws InvalidCastException and Nothing fails at GetRealObject.
        _realObject.Add(CType(oMdePos, Interop.MdeBelegPosition).GetRealObject)
    End Sub

Public Sub AddWithKey(oMdePos As belteBex.MdeBelegPosition, sKey As String) Implements belteBex.MdePositionStuecklisten.AddWithKey
Throw New NotImplementedException("AddWithKey ist nicht implementiert")
End Sub

Public Shadows ReadOnly Property Item(Index As Integer) As belteBex.MdeBelegPosition Implements belteBex.MdePositionStuecklisten.Item
Get
' Empty slots return Nothing, and each other read creates a separate wrapper around the real
' position.
If _realObject(Index) Is Nothing Then Return Nothing
            Return New MdeBelegPosition(_realObject(Index))
        End Get
    End Property
    Public Shadows ReadOnly Property Count As Integer Implements belteBex.MdePositionStuecklisten.Count
        Get
            Return _realObject.Count
        End Get
    End Property

Public Function oItemByKey(sKey As String) As belteBex.MdeBelegPosition Implements belteBex.MdePositionStuecklisten.oItemByKey
Sagede.Core.Tools.COMInteropHelper.HandleString(sKey)
' A key with no entry yields Nothing rather than an empty wrapper.
If _realObject(sKey) Is Nothing Then Return Nothing
        Return New MdeBelegPosition(_realObject(sKey))
    End Function

    ''' <summary>
    ''' Removes by the wrapped list's own index numbering, with no offset added.
    ''' </summary>
    Shadows Sub Remove(lIndex As Integer) Implements belteBex.MdePositionStuecklisten.Remove
        _realObject.RemoveAt(lIndex)
    End Sub


''' <summary>
''' The COM, IEnumerable and public GetEnumerator members all converge here on the base class
''' enumerator.
''' </summary>
Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdePositionStuecklisten.GetEnumerator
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

Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition
Get
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
End Get
End Property

''' <summary>
''' The base class receives the live collection, so its edits apply directly to _realObject.
''' </summary>
Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition)
Get
Return Me._realObject
End Get
End Property

End Class
