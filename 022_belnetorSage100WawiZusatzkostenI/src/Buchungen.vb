' Presents an Entities.Buchungen list to COM as a collection of BuchungsItem wrappers that can be
' reached by index or by key. Count, Add, Clear, Dispose and RemoveByKey go straight to
' _realObject. Item, RemoveAt and enumeration go through VBCollectionBase, and the three overrides
' at the end hand that base class the inner list, enumerator and keyed lookup.
Imports System.Runtime.InteropServices

Imports zalreTec
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

<Guid("06dcdf86-4f2b-4d0d-b753-f57da1a77137")>
<ComDefaultInterface(GetType(zalreTec._Buchungen))>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("zalreTec.Buchungen")>
Public Class Buchungen
    Inherits VBCollectionBase(Of BuchungsItem, Entities.BuchungsItem)
    Implements zalreTec.Buchungen

    Private _realObject As Entities.Buchungen

    Public Sub New()
        _realObject = New Entities.Buchungen
    End Sub

    Public Sub New(ByVal realObject As Entities.Buchungen)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As Entities.Buchungen
        Return _realObject
    End Function

    Public ReadOnly Property Count As Integer Implements zalreTec.Buchungen.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' ItemByIndex and ItemByKey both implement the interface's Item, so COM sees one member that
    ''' takes either an index or a key.
    ''' </summary>
    Public ReadOnly Property ItemByIndex(ByVal lIndex As Integer) As zalreTec.BuchungsItem Implements zalreTec.Buchungen.Item
    Get
        Return MyBase.Item(lIndex)
    End Get
    End Property

    Public ReadOnly Property ItemByKey(ByVal sKey As String) As zalreTec.BuchungsItem Implements zalreTec.Buchungen.Item
    Get
        ' The key passes through HandleString here, and again inside GetRealItem.
        COMInteropHelper.HandleString(sKey)
        Return MyBase.Item(sKey)
    End Get
    End Property

    Public Function Add(ByVal oBuchung As zalreTec.BuchungsItem) As zalreTec.BuchungsItem Implements zalreTec.Buchungen.Add
        ' The argument must be this BuchungsItem class. The returned wrapper is a new object
        ' rather than the one passed in, although both share one inner item.
        Dim realItem As Entities.BuchungsItem = CType(oBuchung, BuchungsItem).GetRealObject
        _realObject.Add(realItem)
        Return New BuchungsItem(realItem)
    End Function

    Public Sub Clear() Implements zalreTec.Buchungen.Clear
        _realObject.Clear()
    End Sub

    Public Sub Dispose() Implements zalreTec.Buchungen.Dispose
        _realObject.Dispose()
    End Sub

    Public Sub RemoveByIndex(ByVal lIndex As Integer) Implements zalreTec.Buchungen.RemoveByIndex
        ' Removal by index goes through the base class, while RemoveByKey below goes to the inner
        ' list directly.
        MyBase.RemoveAt(lIndex)
    End Sub

    Public Sub RemoveByKey(ByVal sKey As String) Implements zalreTec.Buchungen.RemoveByKey
        COMInteropHelper.HandleString(sKey)
        _realObject.RemoveByKey(sKey)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements zalreTec.Buchungen.GetEnumerator
		' The COM enumerator and the IEnumerable enumerator both come from the base class's
		' GetEnumerator.
		Return GetEnumerator1()
    End Function

	Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return MyBase.GetEnumerator()
	End Function

	Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
		Get
			Return _realObject.GetEnumerator
		End Get
	End Property

	Protected Overrides ReadOnly Property GetRealItem(key As String) As Entities.BuchungsItem
		Get
			COMInteropHelper.HandleString(key)
			Return _realObject.Item(key)
		End Get
	End Property

	Protected Overrides ReadOnly Property GetRealList As IList(Of Entities.BuchungsItem)
		Get
			' Nothing stays Nothing. Otherwise the inner Buchungen itself serves as the list, so
			' base-class calls such as RemoveAt act on it directly.
			If _realObject Is Nothing Then
				Return Nothing
			Else
				Return _realObject
			End If
		End Get
	End Property
End Class
