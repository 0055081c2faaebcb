' Lets COM clients manage the pallet references of an MDE position through a wrapper around the
' real pallet collection. Add and AddWithKey unwrap the incoming MdePositionRefPal to its real
' object before storing it; Item and oItemByKey do the reverse and wrap each stored entry on every
' read. The base VBCollectionBase drives enumeration and keyed access, reaching the data only via
' GetRealEnumerator, GetRealItem and GetRealList.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.Guid("5fb7fdeb-1580-400b-9d5c-841c7ac2ae8e")>
<ProgId("belteBex.MdePosRefPaletten")>
<ComDefaultInterface(GetType(belteBex._MdePosRefPaletten))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdePosRefPaletten
Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of Interop.MdePositionRefPal, belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal)
Implements belteBex.MdePosRefPaletten

    ''' <summary>
    ''' Holds the real collection; when passed into the constructor it is shared, not copied.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePosRefPaletten

    Sub New()
        Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdePosRefPaletten
    End Sub

    Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePosRefPaletten)
        Me._realObject = realObject
    End Sub

Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePosRefPaletten
Return Me._realObject
    End Function


    ''' <summary>
    ''' The cast requires this assembly's MdePositionRefPal class; any other object implementing the
    ''' COM interface throws InvalidCastException, and Nothing fails when GetRealObject is called.
    ''' </summary>
    Public Sub Add(mdePosRefPal As belteBex.MdePositionRefPal) Implements belteBex.MdePosRefPaletten.Add
        _realObject.Add(CType(mdePosRefPal, MdePositionRefPal).GetRealObject)
    End Sub

    Public Sub AddWithKey(mdePosRefPal As belteBex.MdePositionRefPal, key As String) Implements belteBex.MdePosRefPaletten.AddWithKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        _realObject.Add(CType(mdePosRefPal, MdePositionRefPal).GetRealObject)
    End Sub

    Public Shadows ReadOnly Property Item(Index As Integer) As belteBex.MdePositionRefPal Implements belteBex.MdePosRefPaletten.Item
        Get
            ' Nothing in the real collection stays Nothing; any other entry is wrapped anew, so
            ' repeated reads return different wrapper instances for the same entry.
            If _realObject(Index) Is Nothing Then Return Nothing
            Return New MdePositionRefPal(_realObject(Index))
        End Get
    End Property

    Public Shadows ReadOnly Property Count As Integer Implements belteBex.MdePosRefPaletten.Count
        Get
            Return _realObject.Count
        End Get
    End Property

Public Function oItemByKey(key As String) As belteBex.MdePositionRefPal Implements belteBex.MdePosRefPaletten.oItemByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        If _realObject(key) Is Nothing Then Return Nothing
        Return New MdePositionRefPal(_realObject(key))
    End Function

    ''' <summary>
    ''' The index reaches RemoveAt as given, with no conversion between numbering schemes.
    ''' </summary>
    Shadows Sub Remove(index As Integer) Implements belteBex.MdePosRefPaletten.Remove
        _realObject.RemoveAt(index)
    End Sub


''' <summary>
''' Both the interface-specific and the IEnumerable GetEnumerator route through here to the base
''' class.
''' </summary>
Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdePosRefPaletten.GetEnumerator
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
''' Lets the base class look up real entries by key after the HandleString call.
''' </summary>
Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal
Get
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
End Get
End Property

''' <summary>
''' The base class gets the live collection, not a snapshot.
''' </summary>
Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal)
Get
Return Me._realObject
End Get
End Property

End Class
