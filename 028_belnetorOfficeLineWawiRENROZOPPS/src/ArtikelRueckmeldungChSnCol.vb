Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' COM wrapper for the batches of an article feedback.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldungChCol")>
<ComDefaultInterface(GetType(brileVo.ArtikelRueckmeldungChCol))>
<Guid("c3a8e5d1-7b42-4f9a-b6e0-2d1f8c4a9e72")>
Public Class ArtikelRueckmeldungChCol
    Inherits VBCollectionBase(Of ArtikelRueckmeldungCharge, belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge)
    Implements brileVo.ArtikelRueckmeldungChCol

    ''' <summary>
    ''' The wrapped batch collection. Count, key lookup, enumeration and the list view below all
    ''' read it directly.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungChCol

    ''' <summary>
    ''' Used when COM creates the collection through its ProgId; the new underlying collection
    ''' starts with its own defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungChCol()
    End Sub

    ''' <summary>
    ''' Keeps the given collection by reference, so the wrapper always shows its current contents.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungChCol)
        MyBase.New()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungChCol
        Return _realObject
    End Function

    ''' <summary>
    ''' Read from the wrapped collection on each call, so it follows items added or removed there.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements brileVo.ArtikelRueckmeldungChCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Overloads hides the base Item with this one. It is typed as the COM interface and lets
    ''' VBCollectionBase pick and wrap the element by index.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldungCh Implements brileVo.ArtikelRueckmeldungChCol.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Being Private does not matter, because Implements binds this method to
    ''' IEnumerable.GetEnumerator. For-each loops therefore run on the base class enumerator.
    ''' </summary>
    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    ''' <summary>
    ''' The base class gets the raw enumerator of the wrapped collection from here.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Lookup by key goes to the wrapped collection's own Item(key), so its rules for unknown keys
    ''' apply.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge
        Get
            Return _realObject.Item(key)
        End Get
    End Property

    ''' <summary>
    ''' Returns the wrapped collection itself as the list, not a copy, so the base class sees live
    ''' contents.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge)
        Get
            Return _realObject
        End Get
    End Property
End Class

''' <summary>
''' COM wrapper for the serial numbers of an article feedback.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldungSnCol")>
<ComDefaultInterface(GetType(brileVo.ArtikelRueckmeldungSnCol))>
<Guid("e7b2c9f4-1a3d-4c8e-9f50-6b2a7d3e1c85")>
Public Class ArtikelRueckmeldungSnCol
    Inherits VBCollectionBase(Of ArtikelRueckmeldungSerienNr, belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr)
    Implements brileVo.ArtikelRueckmeldungSnCol

    ''' <summary>
    ''' The wrapped serial-number collection. Members below mirror ArtikelRueckmeldungChCol, with
    ''' serial numbers in place of batches.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSnCol

    Public Sub New()
        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSnCol()
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSnCol)
        MyBase.New()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSnCol
        Return _realObject
    End Function

    Public ReadOnly Property Count As Integer Implements brileVo.ArtikelRueckmeldungSnCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' As with the batch collection, the element is chosen and wrapped by VBCollectionBase and
    ''' returned as the COM interface.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldungSn Implements brileVo.ArtikelRueckmeldungSnCol.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr
        Get
            Return _realObject.Item(key)
        End Get
    End Property

    ''' <summary>
    ''' The live collection is handed to the base class without copying.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr)
        Get
            Return _realObject
        End Get
    End Property
End Class
