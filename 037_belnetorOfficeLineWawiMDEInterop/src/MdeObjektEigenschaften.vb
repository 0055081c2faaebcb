' Exposes a collection of MDE object properties to COM clients by wrapping the real collection
' held in _realObject and forwarding each call to it. Items cross the boundary as wrappers in both
' directions: Add unwraps a COM-side MdeObjektEigenschaft to its real object, while Item and
' oItemByKey wrap each real entry in a fresh MdeObjektEigenschaft. Enumeration runs through
' VBCollectionBase, which reaches the real data only through the three protected overrides at the
' end.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.Guid("3280b3ad-bfc9-4182-8d6e-a8b8efc7d520")>
<ProgId("belteBex.MdeObjektEigenschaften")>
<ComDefaultInterface(GetType(belteBex._MdeObjektEigenschaften))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdeObjektEigenschaften
Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of MdeObjektEigenschaft, belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft)
Implements belteBex.MdeObjektEigenschaften

''' <summary>
''' The constructor that takes a collection keeps that same reference, so changes made through this
''' wrapper are seen by every other holder of it.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaften

Sub New()
Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaften
End Sub

Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaften)
Me._realObject = realObject
End Sub

Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaften
Return Me._realObject
    End Function


    ''' <summary>
    ''' The argument must be this assembly's MdeObjektEigenschaft class, not just any implementation
    ''' of the COM interface, or the cast throws InvalidCastException; Nothing fails at the
    ''' GetRealObject call.
    ''' </summary>
    Public Sub Add(mdePosRef As belteBex.MdeObjektEigenschaft) Implements belteBex.MdeObjektEigenschaften.Add
        _realObject.Add(CType(mdePosRef, MdeObjektEigenschaft).GetRealObject)
    End Sub

    Public Sub AddWithKey(mdePosRef As belteBex.MdeObjektEigenschaft, key As String) Implements belteBex.MdeObjektEigenschaften.AddWithKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        _realObject.Add(CType(mdePosRef, MdeObjektEigenschaft).GetRealObject)
    End Sub

Public Shadows ReadOnly Property Item(Index As Integer) As belteBex.MdeObjektEigenschaft Implements belteBex.MdeObjektEigenschaften.Item
Get
' An empty slot maps to Nothing; otherwise each read builds a new wrapper, so two reads of the
' same index give distinct objects.
If _realObject(Index) Is Nothing Then Return Nothing
            Return New MdeObjektEigenschaft(_realObject(Index))
        End Get
    End Property

Public Shadows ReadOnly Property Count As Integer Implements belteBex.MdeObjektEigenschaften.Count
Get
Return _realObject.Count
End Get
End Property

Public Function oItemByKey(key As String) As belteBex.MdeObjektEigenschaft Implements belteBex.MdeObjektEigenschaften.oItemByKey
Sagede.Core.Tools.COMInteropHelper.HandleString(key)
If _realObject(key) Is Nothing Then Return Nothing
Return New MdeObjektEigenschaft(_realObject(key))
End Function

    ''' <summary>
    ''' The index is passed on unchanged, so callers must use the wrapped list's own numbering.
    ''' </summary>
    Shadows Sub Remove(index As Integer) Implements belteBex.MdeObjektEigenschaften.Remove
        _realObject.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' The COM GetEnumerator, the IEnumerable one and the shadowing public one all end here, so
    ''' every enumeration route shares the base class logic.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdeObjektEigenschaften.GetEnumerator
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

    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
        End Get
    End Property

    ''' <summary>
    ''' Hands the base class the wrapped collection itself, so edits through this list change
    ''' _realObject.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft)
        Get
            Return Me._realObject
        End Get
    End Property

End Class
