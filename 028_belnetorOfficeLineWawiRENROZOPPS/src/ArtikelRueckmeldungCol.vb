' Presents a list of article feedbacks to COM as ArtikelRueckmeldung wrappers over a belnetor
' ArtikelRueckmeldungCol held in _realObject. Add, AddWithKey, Count, Remove, ItemByKey and Clear
' call the underlying collection directly, unwrapping items on the way in and wrapping them on the
' way out. Item and enumeration go through VBCollectionBase instead. The base class gets the
' underlying enumerator, key lookup and list from the three protected overrides at the end. Items
' passed in must be this assembly's ArtikelRueckmeldung class.
Imports Sagede.OfficeLine.Interop90
Imports System.Runtime.InteropServices
Imports brileVo
Imports Sagede.Core.Tools
<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldungCol")>
<ComDefaultInterface(GetType(brileVo.ArtikelRueckmeldungCol))>
<Guid("9409AA52-A3B2-48BE-952C-C403EBB7BD35")>
Public Class ArtikelRueckmeldungCol
    Inherits VBCollectionBase(Of ArtikelRueckmeldung, belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldung)
    Implements brileVo.ArtikelRueckmeldungCol

    ''' <summary>
    ''' Backing collection that the direct members use. Only GetRealList checks it for Nothing.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCol


    Public Sub New()

        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCol

    End Sub


    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCol)

        MyBase.New()
        _realObject = realObject

    End Sub


    ''' <summary>
    ''' Both GetEnumerator methods below return this, so COM For Each and .NET enumeration share one
    ''' base-class enumerator path.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator

        Return MyBase.GetEnumerator()

    End Function


    ''' <summary>
    ''' Kept private so it does not add to the public surface. It exists only to satisfy IEnumerable
    ''' and routes to the same enumerator as the COM method.
    ''' </summary>
    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        Return GetEnumerator1

    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements brileVo.ArtikelRueckmeldungCol.GetEnumerator

        Return GetEnumerator1()

    End Function

    Public Default Overloads ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldung Implements brileVo.ArtikelRueckmeldungCol.Item

        Get
            Return MyBase.Item(index)
        End Get
    End Property


    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCol

        Return _realObject

    End Function

    ''' <summary>
    ''' CType throws InvalidCastException if the caller passes any other implementation of the COM
    ''' interface.
    ''' </summary>
    Public Sub Add(ByVal artikelRueckmeldung As brileVo.ArtikelRueckmeldung) Implements brileVo.ArtikelRueckmeldungCol.Add

        _realObject.Add(CType(artikelRueckmeldung, ArtikelRueckmeldung).GetRealObject())

    End Sub

    ''' <summary>
    ''' The key is written onto the underlying item through CollectionKey before the item is added,
    ''' so it travels with that object. Adding an item that already has a key overwrites the earlier
    ''' key.
    ''' </summary>
    Public Sub AddWithKey(ByVal ArtikelRueckmeldung As brileVo.ArtikelRueckmeldung, ByVal key As String) Implements brileVo.ArtikelRueckmeldungCol.AddWithKey
        COMInteropHelper.HandleString(key)
        CType(ArtikelRueckmeldung, ArtikelRueckmeldung).GetRealObject.CollectionKey = key
        _realObject.Add(CType(ArtikelRueckmeldung, ArtikelRueckmeldung).GetRealObject)
    End Sub

    Public ReadOnly Property Count As Integer Implements brileVo.ArtikelRueckmeldungCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Looks the item up through the underlying collection's string indexer. A new
    ''' ArtikelRueckmeldung wrapper is built on every call.
    ''' </summary>
    Public Function ItemByKey(ByVal key As String) As brileVo.ArtikelRueckmeldung Implements brileVo.ArtikelRueckmeldungCol.ItemByKey
        COMInteropHelper.HandleString(key)
        Return New ArtikelRueckmeldung(_realObject.Item(key))
    End Function

    ''' <summary>
    ''' The index goes unchanged to IList.RemoveAt of the underlying list.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer) Implements brileVo.ArtikelRueckmeldungCol.Remove
        _realObject.RemoveAt(index)
    End Sub


    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator

        Get
            Return _realObject.GetEnumerator

        End Get
    End Property

    ''' <summary>
    ''' The base class's string index reaches the same string indexer that ItemByKey uses, so these
    ''' lookups are by key.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(index As String) As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldung

        Get
            COMInteropHelper.HandleString(index)
            Return _realObject.Item(index)

        End Get
    End Property

    ''' <summary>
    ''' Recreates an empty underlying collection when _realObject is Nothing, which happens if the
    ''' constructor taking an object was given Nothing. The members above read _realObject without
    ''' this check.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldung)

        Get
            If _realObject Is Nothing Then
                _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCol()
            End If

            Return _realObject

        End Get
    End Property
    Public Sub Clear() Implements brileVo.ArtikelRueckmeldungCol.Clear
        _realObject.Clear()
    End Sub

End Class
