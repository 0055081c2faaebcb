Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities

''' <summary>COM list over the costs of production orders (IRMKosten each).</summary>
<ProgId("abaIChargenKostenA90.IAuftragKostenCol")>
<ClassInterface(ClassInterfaceType.None)>
Public Class [IAuftragKostenCol]
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of [IRMKosten], RmKosten)
    Implements abaIChargenKostenA90.IAuftragKostenCol

    ''' <summary>
    ''' Holds the caller's list by reference, not a copy, so items added to or removed from that
    ''' list later show up in Count, Item and enumeration here.
    ''' </summary>
    Private ReadOnly _realobject As List(Of RmKosten)

    Public Sub New(ByVal realObject As List(Of RmKosten))
        _realobject = realObject
    End Sub

    ''' <summary>
    ''' Hands back the same list instance, so changes a caller makes to it also change what COM
    ''' clients see.
    ''' </summary>
    Public ReadOnly Property GetRealObject As List(Of RmKosten)
        Get
            Return _realobject
        End Get
    End Property

    ''' <summary>
    ''' Feeds the base collection the same list, so the base class and this wrapper always work on
    ''' one set of items.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of RmKosten)
        Get
            Return _realobject
        End Get
    End Property

    ''' <summary>
    ''' Each read creates a fresh enumerator over the live list; a List enumerator throws if the
    ''' list changes while it is being walked.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realobject.GetEnumerator()
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As RmKosten
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements abaIChargenKostenA90.IAuftragKostenCol.Count
        Get
            Return _realobject.Count
        End Get
    End Property

    ''' <summary>
    ''' Private, so this indexer is reachable only through the COM interface; it goes through the
    ''' base class indexer, whose generic arguments type the result as IRMKosten.
    ''' </summary>
    Private ReadOnly Property IAuftragKostenCol_Item(ByVal Index As Integer) As abaIChargenKostenA90.IRMKosten Implements abaIChargenKostenA90.IAuftragKostenCol.Item
        Get
            Return MyBase.Item(Index)
        End Get
    End Property

End Class
