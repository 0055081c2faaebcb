' Exposes the serial number references of an MDE position as a COM collection that forwards to a
' real serial number collection. Adding unwraps an MdePositionRefSn wrapper, reading by index or
' key wraps the real entry in a new MdePositionRefSn. VBCollectionBase performs enumeration and
' keyed lookup using the protected overrides that give it the real enumerator, item and list.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.Guid("317c9f43-d3ba-4627-be6b-7a840ddb51e6")>
<ProgId("belteBex.MdePosRefSNummern")>
<ComDefaultInterface(GetType(belteBex._MdePosRefSNummern))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdePosRefSNummern
Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of Interop.MdePositionRefSn, belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn)
Implements belteBex.MdePosRefSNummern


''' <summary>
''' Shared with the caller when supplied through the constructor.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePosRefSNummern

Sub New()
Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdePosRefSNummern
End Sub

Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePosRefSNummern)
Me._realObject = realObject
End Sub

Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePosRefSNummern
Return Me._realObject
End Function


    Public Sub Add(mdePosRefSn As belteBex.MdePositionRefSn) Implements belteBex.MdePosRefSNummern.Add
        ' Throws InvalidCastException for any implementation of the COM interface other than this
        ' assembly's MdePositionRefSn.
        _realObject.Add(CType(mdePosRefSn, Interop.MdePositionRefSn).GetRealObject)
    End Sub

Public Shadows ReadOnly Property Item(Index As Integer) As belteBex.MdePositionRefSn Implements belteBex.MdePosRefSNummern.Item
Get
' A stored Nothing comes back as Nothing; every other read creates its own wrapper.
If _realObject(Index) Is Nothing Then Return Nothing
            Return New MdePositionRefSn(_realObject(Index))
        End Get
    End Property

Public Shadows ReadOnly Property Count As Integer Implements belteBex.MdePosRefSNummern.Count
Get
Return _realObject.Count
End Get
End Property

Public Function oItemByKey(key As String) As belteBex.MdePositionRefSn Implements belteBex.MdePosRefSNummern.oItemByKey
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        If _realObject(key) Is Nothing Then Return Nothing
        Return New MdePositionRefSn(_realObject(key))
    End Function

''' <summary>
''' Passed straight to RemoveAt, so indexes follow the wrapped list.
''' </summary>
Shadows Sub Remove(index As Integer) Implements belteBex.MdePosRefSNummern.Remove
_realObject.RemoveAt(index)
End Sub


''' <summary>
''' Single enumeration path shared by the COM, IEnumerable and public GetEnumerator members.
''' </summary>
Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdePosRefSNummern.GetEnumerator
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

Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn
Get
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
End Get
End Property

''' <summary>
''' Returns the live wrapped list for the base class to work on.
''' </summary>
Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn)
Get
Return Me._realObject
End Get
End Property

End Class
