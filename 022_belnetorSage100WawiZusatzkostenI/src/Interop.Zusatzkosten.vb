' Exposes the additional-cost reference entities and the provisions data layer to COM clients
' through thin wrapper classes. Each entity wrapper holds one entity object in _realObject and
' forwards its members to that object. The collection wrappers derive from VBCollectionBase and
' feed it the entity list, enumerator and key lookup through three protected overrides. Count,
' Add, Clear, key removal and the Contains checks call the entity collection directly. Incoming
' COM strings pass through COMInteropHelper.HandleString, and most outgoing strings go through
' ConversionHelper.ToString. Interface arguments are unwrapped with DirectCast plus GetRealObject,
' so they must be instances of the matching wrapper classes here.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' COM identity of the reference collection wrapper: registered clients create it by this Guid and
''' ProgId, and ComDefaultInterface selects the underscore interface as its default.
''' ClassInterfaceType.None generates no class interface, so COM reaches only members bound with
''' Implements; the rest are for .NET callers.
''' </summary>
<Guid("42d387c9-8569-4d3d-b9ee-ded3d62691be")>
<ProgId("zalreTec.abaZkRefErfCol")>
<ComDefaultInterface(GetType(zalreTec._abaZkRefErfCol))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenReferenzErfassungCollection
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of ZusatzkostenReferenzErfassungItem, belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungItem)
    Implements zalreTec.abaZkRefErfCol

    ''' <summary>
    ''' The entity collection that all members delegate to; the constructors are the only code here
    ''' that assigns it.
    ''' </summary>
    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungCollection

    ''' <summary>
    ''' COM creation through the ProgId needs this parameterless constructor; it starts with a new,
    ''' empty entity collection.
    ''' </summary>
    Public Sub New()
        Me._realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungCollection()
    End Sub

    ''' <summary>
    ''' Keeps a reference to the given entity collection, so changes made through this wrapper are
    ''' seen by any other holder of realObject.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungCollection)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Not bound to the COM interface; it lets .NET code reach the entity behind the wrapper, as
    ''' Add in other wrappers does.
    ''' </summary>
    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungCollection
        Return Me._realObject
    End Function

    Public ReadOnly Property Count As Integer Implements zalreTec.abaZkRefErfCol.Count
        Get
            Return Me._realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' The COM Item member is overloaded for Integer and String, and this property serves the
    ''' Integer form by leaving the index lookup to VBCollectionBase.
    ''' </summary>
    Public ReadOnly Property ItemByIndex(lIndex As Integer) As zalreTec.abaZkRefErfItem Implements zalreTec.abaZkRefErfCol.Item
        Get
            Return MyBase.Item(lIndex)
        End Get
    End Property

    ''' <summary>
    ''' The key passes through HandleString here and again in GetRealItem, which the base class
    ''' calls to find the entity.
    ''' </summary>
    Public ReadOnly Property ItemByKey(sKey As String) As zalreTec.abaZkRefErfItem Implements zalreTec.abaZkRefErfCol.Item
        Get
            COMInteropHelper.HandleString(sKey)
            Return MyBase.Item(sKey)
        End Get
    End Property

    ''' <summary>
    ''' Stores the entity behind oItem, not the wrapper. oItem must be a
    ''' ZusatzkostenReferenzErfassungItem from this file: another implementation of the interface
    ''' makes DirectCast throw InvalidCastException, and Nothing fails on the GetRealObject call.
    ''' </summary>
    Public Sub Add(oItem As zalreTec.abaZkRefErfItem) Implements zalreTec.abaZkRefErfCol.Add
        Me._realObject.Add(DirectCast(oItem, ZusatzkostenReferenzErfassungItem).GetRealObject())
    End Sub

    Public Sub Clear() Implements zalreTec.abaZkRefErfCol.Clear
        Me._realObject.Clear()
    End Sub

    ''' <summary>
    ''' Index removal goes through the base class, while RemoveByKey below calls the entity
    ''' collection itself.
    ''' </summary>
    Public Sub RemoveByIndex(lIndex As Integer) Implements zalreTec.abaZkRefErfCol.Remove
        MyBase.RemoveAt(lIndex)
    End Sub

    Public Sub RemoveByKey(sKey As String) Implements zalreTec.abaZkRefErfCol.Remove
        COMInteropHelper.HandleString(sKey)
        Me._realObject.RemoveByKey(sKey)
    End Sub

    ''' <summary>
    ''' Matching on the typ, belId and belPosId values is done entirely by the entity collection;
    ''' only typ needs string handling.
    ''' </summary>
    Public Function Contains(typ As String, belId As Integer, belPosId As Integer) As Boolean Implements zalreTec.abaZkRefErfCol.Contains
        COMInteropHelper.HandleString(typ)
        Return Me._realObject.Contains(typ, belId, belPosId)
    End Function

    ''' <summary>
    ''' Dispose der internen Collection
    ''' </summary>
    Public Sub Dispose() Implements zalreTec.abaZkRefErfCol.Dispose
        Me._realObject.Dispose()
    End Sub


    ''' <summary>
    ''' COM NewEnum and the private IEnumerable implementation both route to GetEnumerator1, so COM
    ''' and .NET For Each loops share the base-class enumerator. Shadows hides the inherited
    ''' GetEnumerator so this member can carry the COM Implements clause.
    ''' </summary>
    Public Shadows Function GetEnumerator() As System.Collections.IEnumerator Implements zalreTec.abaZkRefErfCol.NewEnum
        Return Me.GetEnumerator1()
    End Function

    Public Shadows Function GetEnumerator1() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator1()
    End Function

    ''' <summary>
    ''' Gives the base class the entity collection's own enumerator to build enumeration on.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return Me._realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' The base class calls this lookup for ItemByKey; it uses the entity collection's default
    ''' indexer with the string key.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungItem
        Get
            COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
        End Get
    End Property

    ''' <summary>
    ''' Hands the entity collection to the base class as its list; while _realObject is Nothing the
    ''' base receives Nothing.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungItem)
        Get
            If Me._realObject Is Nothing Then Return Nothing
            Return Me._realObject
        End Get
    End Property
End Class

''' <summary>
''' COM-creatable wrapper for one reference entry, registered the same way as the collection above.
''' </summary>
<Guid("54c2c014-796d-4a4c-905d-3ae034cffc5a")>
<ProgId("zalreTec.abaZkRefErfItem")>
<ComDefaultInterface(GetType(zalreTec._abaZkRefErfItem))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenReferenzErfassungItem
    Implements zalreTec.abaZkRefErfItem

    ''' <summary>
    ''' The wrapped entity; the properties below store nothing locally, so a set is visible at once
    ''' in any entity collection holding this entity.
    ''' </summary>
    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungItem

    Public Sub New()
        Me._realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungItem()
    End Sub

    Public Sub New(ByVal realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungItem)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungItem
        Return Me._realObject
    End Function

    ''' <summary>
    ''' Not bound to the COM interface, unlike sCollectionKey on the Zk item wrapper.
    ''' </summary>
    Public ReadOnly Property CollectionKey As String
        Get
            Return Me._realObject.CollectionKey
        End Get
    End Property

    ''' <summary>
    ''' The setter applies HandleString before storing. The getter returns the entity value
    ''' directly, while the other string getters here go through ConversionHelper.ToString.
    ''' </summary>
    Public Property sReferenzTyp As String Implements zalreTec.abaZkRefErfItem.sReferenzTyp
        Get
            Return Me._realObject.ReferenzTyp
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            Me._realObject.ReferenzTyp = value
        End Set
    End Property

    Public Property lReferenzBelPosId As Integer Implements zalreTec.abaZkRefErfItem.lReferenzBelPosId
        Get
            Return Me._realObject.ReferenzBelPosId
        End Get
        Set(value As Integer)
            Me._realObject.ReferenzBelPosId = value
        End Set
    End Property

    Public Property lReferenzBelId As Integer Implements zalreTec.abaZkRefErfItem.lReferenzBelId
        Get
            Return Me._realObject.ReferenzBelId
        End Get
        Set(value As Integer)
            Me._realObject.ReferenzBelId = value
        End Set
    End Property

    Public Property sReferenzBelegnummer As String Implements zalreTec.abaZkRefErfItem.sReferenzBelegnummer
        Get
            Return ConversionHelper.ToString(Me._realObject.ReferenzBelegnummer)
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            Me._realObject.ReferenzBelegnummer = value
        End Set
    End Property

    Public Property sReferenzText As String Implements zalreTec.abaZkRefErfItem.sReferenzText
        Get
            Return ConversionHelper.ToString(Me._realObject.ReferenzText)
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            Me._realObject.ReferenzText = value
        End Set
    End Property

    Public ReadOnly Property ReferenzKey As String Implements zalreTec.abaZkRefErfItem.ReferenzKey
        Get
            Return ConversionHelper.ToString(Me._realObject.ReferenzKey)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the entity has no Zusatzkosten collection. Otherwise each read builds a
    ''' new wrapper, so two reads give distinct COM objects over the same entity collection, and
    ''' edits through either are shared.
    ''' </summary>
    Public ReadOnly Property oZusatzkosten As zalreTec.abaZkRefErfZkCol Implements zalreTec.abaZkRefErfItem.oZusatzkosten
        Get
            If Me._realObject.Zusatzkosten Is Nothing Then
                Return Nothing
            End If

            Return New ZusatzkostenReferenzErfassungZkCollection(Me._realObject.Zusatzkosten)
        End Get
    End Property

    ''' <summary>
    ''' Does not use this instance; it calls the shared ZusatzkostenReferenz.GetReferenzKey on the
    ''' entity behind zr. zr must be this file's item class.
    ''' </summary>
    Public Function GetReferenzKey(zr As zalreTec.abaZkRefErfItem) As String
        Return belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenz.GetReferenzKey(DirectCast(zr, ZusatzkostenReferenzErfassungItem).GetRealObject)
    End Function

    ''' <summary>
    ''' oZr must be a ZusatzkostenReferenz wrapper so its entity can be passed on, and the filtered
    ''' entity collection comes back in a new wrapper. This method and the two that follow have no
    ''' Implements clause, so COM clients cannot call them.
    ''' </summary>
    Public Function GetZusatzkostenByZielReferenz(oZr As zalreTec.abaZkReferenz) As zalreTec.abaZkRefErfZkCol
        Return New ZusatzkostenReferenzErfassungZkCollection(Me._realObject.GetZusatzkostenByZielReferenz(DirectCast(oZr, ZusatzkostenReferenz).GetRealObject))
    End Function

    ''' <summary>
    ''' Both reference arguments are unwrapped the same way before the entity filters on the pair.
    ''' </summary>
    Public Function GetZusatzkostenByQuellUndZielReferenz(oZrQuell As zalreTec.abaZkReferenz, oZrZiel As zalreTec.abaZkReferenz) As zalreTec.abaZkRefErfZkCol
        Return New ZusatzkostenReferenzErfassungZkCollection(Me._realObject.GetZusatzkostenByQuellUndZielReferenz(DirectCast(oZrQuell, ZusatzkostenReferenz).GetRealObject, DirectCast(oZrZiel, ZusatzkostenReferenz).GetRealObject))
    End Function

    ''' <summary>
    ''' Same as GetZusatzkostenByZielReferenz, with sKostenart passed through HandleString and
    ''' handed to the entity as an extra filter value.
    ''' </summary>
    Public Function GetZusatzkostenByZielReferenz2(oZr As zalreTec.abaZkReferenz, sKostenart As String) As zalreTec.abaZkRefErfZkCol
        COMInteropHelper.HandleString(sKostenart)
        Return New ZusatzkostenReferenzErfassungZkCollection(Me._realObject.GetZusatzkostenByZielReferenz2(DirectCast(oZr, ZusatzkostenReferenz).GetRealObject, sKostenart))
    End Function

    ''' <summary>
    ''' Copies into the entity behind oDest, which must be this class; bDeep is passed through
    ''' unchanged and its effect is decided by the entity.
    ''' </summary>
    Public Sub CopyTo(ByVal oDest As zalreTec.abaZkRefErfItem, ByVal bDeep As Boolean) Implements zalreTec.abaZkRefErfItem.CopyTo
        Me._realObject.CopyTo(DirectCast(oDest, ZusatzkostenReferenzErfassungItem).GetRealObject, bDeep)
    End Sub

    ''' <summary>
    ''' The entity's Clone result gets a new wrapper, so the returned COM object is separate from
    ''' this one.
    ''' </summary>
    Public Function Clone() As zalreTec.abaZkRefErfItem Implements zalreTec.abaZkRefErfItem.Clone
        Return New ZusatzkostenReferenzErfassungItem(Me._realObject.Clone)
    End Function

End Class


''' <summary>
''' COM-creatable collection of Zk items, built on VBCollectionBase exactly like the reference
''' collection.
''' </summary>
<Guid("9d66dec9-79df-4589-8d5b-3954f091d2d8")>
<ProgId("zalreTec.abaZkRefErfZkCol")>
<ComDefaultInterface(GetType(zalreTec._abaZkRefErfZkCol))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenReferenzErfassungZkCollection
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of ZusatzkostenReferenzErfassungZkItem, belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkItem)
    Implements zalreTec.abaZkRefErfZkCol

    ''' <summary>
    ''' The entity collection that holds the Zk item entities. The item wrappers handed out through
    ''' Item and enumeration read from it.
    ''' </summary>
    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkCollection

    Public Sub New()
        Me._realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkCollection()
    End Sub

    Public Sub New(ByVal realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkCollection)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkCollection
        Return Me._realObject
    End Function

    Public ReadOnly Property Count As Integer Implements zalreTec.abaZkRefErfZkCol.Count
        Get
            Return Me._realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Index form of the overloaded COM Item, resolved by the base class.
    ''' </summary>
    Public ReadOnly Property ItemByIndex(lIndex As Integer) As zalreTec.abaZkRefErfZkItem Implements zalreTec.abaZkRefErfZkCol.Item
        Get
            Return MyBase.Item(lIndex)
        End Get
    End Property

    ''' <summary>
    ''' String form of Item; the base class reaches the entity through GetRealItem below.
    ''' </summary>
    Public ReadOnly Property ItemByKey(sKey As String) As zalreTec.abaZkRefErfZkItem Implements zalreTec.abaZkRefErfZkCol.Item
        Get
            COMInteropHelper.HandleString(sKey)
            Return MyBase.Item(sKey)
        End Get
    End Property

    ''' <summary>
    ''' oItem must be a ZusatzkostenReferenzErfassungZkItem from this file, and its entity is what
    ''' gets stored.
    ''' </summary>
    Public Sub Add(oItem As zalreTec.abaZkRefErfZkItem) Implements zalreTec.abaZkRefErfZkCol.Add
        Me._realObject.Add(DirectCast(oItem, ZusatzkostenReferenzErfassungZkItem).GetRealObject())
    End Sub

    Public Sub Clear() Implements zalreTec.abaZkRefErfZkCol.Clear
        Me._realObject.Clear()
    End Sub

    Public Sub RemoveByIndex(lIndex As Integer) Implements zalreTec.abaZkRefErfZkCol.Remove
        MyBase.RemoveAt(lIndex)
    End Sub

    Public Sub RemoveByKey(sKey As String) Implements zalreTec.abaZkRefErfZkCol.Remove
        COMInteropHelper.HandleString(sKey)
        Me._realObject.RemoveByKey(sKey)
    End Sub

    Public Sub Dispose() Implements zalreTec.abaZkRefErfZkCol.Dispose
        Me._realObject.Dispose()
    End Sub

    ''' <summary>
    ''' Checks the source reference side of the contained items using typ, belId and belPosId;
    ''' ContainsReferenzZiel below does the same for the target side.
    ''' </summary>
    Public Function ContainsReferenzQuelle(typ As String, belId As Integer, belPosId As Integer) As Boolean Implements zalreTec.abaZkRefErfZkCol.ContainsReferenzQuelle
        COMInteropHelper.HandleString(typ)
        Return Me._realObject.ContainsReferenzQuelle(typ, belId, belPosId)
    End Function

    Public Function ContainsReferenzZiel(typ As String, belId As Integer, belPosId As Integer) As Boolean Implements zalreTec.abaZkRefErfZkCol.ContainsReferenzZiel
        COMInteropHelper.HandleString(typ)
        Return Me._realObject.ContainsReferenzZiel(typ, belId, belPosId)
    End Function

    ''' <summary>
    ''' Same enumerator routing as the reference collection: COM and IEnumerable both end in the
    ''' base-class enumerator.
    ''' </summary>
    Public Shadows Function GetEnumerator() As System.Collections.IEnumerator Implements zalreTec.abaZkRefErfZkCol.NewEnum
        Return Me.GetEnumerator1()
    End Function

    Public Shadows Function GetEnumerator1() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator1()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return Me._realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' Resolves a key through the entity collection's default indexer.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkItem
        Get
            COMInteropHelper.HandleString(key)
            Return Me._realObject(key)
        End Get
    End Property

    ''' <summary>
    ''' Provides the entity collection to the base class as its list, or Nothing when none is held.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkItem)
        Get
            If Me._realObject Is Nothing Then Return Nothing
            Return Me._realObject
        End Get
    End Property

End Class

''' <summary>
''' ZusatzkostenReferenzErfassungszuordnung
''' </summary>
<Guid("dd93dafd-8254-429e-a651-3d7c55ecb1c7")>
<ProgId("zalreTec.abaZkRefErfZkItem")>
<ComDefaultInterface(GetType(zalreTec._abaZkRefErfZkItem))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenReferenzErfassungZkItem
    Implements zalreTec.abaZkRefErfZkItem

    ''' <summary>
    ''' The wrapped Zk item entity; every property of this class reads or writes it directly.
    ''' </summary>
    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkItem

    Public Sub New()
        Me._realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkItem()
    End Sub

    Public Sub New(ByVal realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkItem)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenzErfassungZkItem
        Return Me._realObject
    End Function

    ''' <summary>
    ''' Bound to the COM interface, so COM clients can read the key used for keyed lookup in the Zk
    ''' collection.
    ''' </summary>
    Public ReadOnly Property sCollectionKey As String Implements zalreTec.abaZkRefErfZkItem.sCollectionKey
        Get
            Return Me._realObject.CollectionKey
        End Get
    End Property

    Public Property bDirty As Boolean Implements zalreTec.abaZkRefErfZkItem.bDirty
        Get
            Return Me._realObject.Dirty
        End Get
        Set(value As Boolean)
            Me._realObject.Dirty = value
        End Set
    End Property

    ''' <summary>
    ''' String setters in this class apply HandleString first, and string getters return through
    ''' ConversionHelper.ToString.
    ''' </summary>
    Public Property sZkUuid As String Implements zalreTec.abaZkRefErfZkItem.sZkUuid
        Get
            Return ConversionHelper.ToString(Me._realObject.ZkUuid)
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            Me._realObject.ZkUuid = value
        End Set
    End Property
    Public Property lZkID As Integer Implements zalreTec.abaZkRefErfZkItem.lZkID
        Get
            Return Me._realObject.ZkId
        End Get
        Set(value As Integer)
            Me._realObject.ZkId = value
        End Set
    End Property

    Public Property lZkSplitID As Integer Implements zalreTec.abaZkRefErfZkItem.lZkSplitID
        Get
            Return Me._realObject.ZkSplitId
        End Get
        Set(value As Integer)
            Me._realObject.ZkSplitId = value
        End Set
    End Property

    Public Property sKostenart As String Implements zalreTec.abaZkRefErfZkItem.sKostenart
        Get
            Return ConversionHelper.ToString(Me._realObject.Kostenart)
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            Me._realObject.Kostenart = value
        End Set
    End Property

    Public Property sBezeichnung As String Implements zalreTec.abaZkRefErfZkItem.sBezeichnung
        Get
            Return ConversionHelper.ToString(Me._realObject.Bezeichnung)
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            Me._realObject.Bezeichnung = value
        End Set
    End Property

    ''' <summary>
    ''' Presence flag for the nullable GesamtBetragBeleg; cGesamtBetragBeleg alone cannot
    ''' distinguish an absent amount from zero.
    ''' </summary>
    Public Property bHatGesamtBetragBeleg As Boolean Implements zalreTec.abaZkRefErfZkItem.bHatGesamtBetragBeleg
        Get
            Return Me._realObject.GesamtBetragBeleg IsNot Nothing
        End Get
        Set(value As Boolean)
            ' Setting the flag to its current state does nothing, so assigning True keeps an
            ' existing amount such as 125.50 intact.
            If value = Me._realObject.GesamtBetragBeleg.HasValue Then
                Return
            End If
            ' Here value differs from HasValue. True on an absent amount starts it at 0, and False
            ' on a present amount clears it. Example: with 125.50 present, False clears it, and a
            ' later True gives 0, not 125.50.
            If value And Me._realObject.GesamtBetragBeleg Is Nothing Then
                Me._realObject.GesamtBetragBeleg = 0
            Else
                Me._realObject.GesamtBetragBeleg = Nothing
            End If
        End Set
    End Property

    Public Property cGesamtBetragBeleg As Decimal Implements zalreTec.abaZkRefErfZkItem.cGesamtBetragBeleg
        Get
            ' Returning Nothing from a Decimal property yields 0, so an absent amount reads as 0;
            ' COM callers should check bHatGesamtBetragBeleg first.
            If Me._realObject.GesamtBetragBeleg IsNot Nothing Then
                Return CType(Me._realObject.GesamtBetragBeleg, Decimal)
            End If
            Return Nothing
        End Get
        Set(value As Decimal)
            ' Any write, including 0, makes the amount present, so bHatGesamtBetragBeleg reads
            ' True afterwards.
            Me._realObject.GesamtBetragBeleg = value
        End Set
    End Property

    ''' <summary>
    ''' Betrag, Prozentsatz, GesamtBetrag, GesamtBetragLoad and the manual flags below are plain
    ''' pass-throughs; this wrapper does no recalculation between them.
    ''' </summary>
    Public Property cBetrag As Decimal Implements zalreTec.abaZkRefErfZkItem.cBetrag
        Get
            Return Me._realObject.Betrag
        End Get
        Set(value As Decimal)
            Me._realObject.Betrag = value
        End Set
    End Property

    Public Property cProzentsatz As Decimal Implements zalreTec.abaZkRefErfZkItem.cProzentsatz
        Get
            Return Me._realObject.Prozentsatz
        End Get
        Set(value As Decimal)
            Me._realObject.Prozentsatz = value
        End Set
    End Property

    Public Property cGesamtBetrag As Decimal Implements zalreTec.abaZkRefErfZkItem.cGesamtBetrag
        Get
            Return Me._realObject.GesamtBetrag
        End Get
        Set(value As Decimal)
            Me._realObject.GesamtBetrag = value
        End Set
    End Property

    Public Property cGesamtBetragLoad As Decimal Implements zalreTec.abaZkRefErfZkItem.cGesamtBetragLoad
        Get
            Return Me._realObject.GesamtBetragLoad
        End Get
        Set(value As Decimal)
            Me._realObject.GesamtBetragLoad = value
        End Set
    End Property


    Public Property bIstGesamtBetragManuell As Boolean Implements zalreTec.abaZkRefErfZkItem.bIstGesamtBetragManuell
        Get
            Return Me._realObject.IstGesamtBetragManuell
        End Get
        Set(value As Boolean)
            Me._realObject.IstGesamtBetragManuell = value
        End Set
    End Property


    Public Property bIstManuell As Boolean Implements zalreTec.abaZkRefErfZkItem.bIstManuell
        Get
            Return Me._realObject.IstManuell
        End Get
        Set(value As Boolean)
            Me._realObject.IstManuell = value
        End Set
    End Property

    Public Property bIstBetragManuell As Boolean Implements zalreTec.abaZkRefErfZkItem.bIstBetragManuell
        Get
            Return Me._realObject.IstBetragManuell
        End Get
        Set(value As Boolean)
            Me._realObject.IstBetragManuell = value
        End Set
    End Property


    Public Property bIstGesamtpreisAenderbar As Boolean Implements zalreTec.abaZkRefErfZkItem.bIstGesamtpreisAenderbar
        Get
            Return Me._realObject.IstGesamtpreisAenderbar
        End Get
        Set(value As Boolean)
            Me._realObject.IstGesamtpreisAenderbar = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns Nothing or a new wrapper around the source reference on each read. The
    ''' setter clears on Nothing; otherwise value must be a ZusatzkostenReferenz, and the entity
    ''' behind it is stored rather than a copy.
    ''' </summary>
    Public Property oZkReferenzQuelle As zalreTec.abaZkReferenz Implements zalreTec.abaZkRefErfZkItem.oZkReferenzQuelle
        Get
            If Me._realObject.ZusatzkostenReferenzQuelle Is Nothing Then
                Return Nothing
            End If

            Return New ZusatzkostenReferenz(Me._realObject.ZusatzkostenReferenzQuelle)
        End Get
        Set(value As zalreTec.abaZkReferenz)
            If value Is Nothing Then
                Me._realObject.ZusatzkostenReferenzQuelle = Nothing
            Else
                Me._realObject.ZusatzkostenReferenzQuelle = DirectCast(value, ZusatzkostenReferenz).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same handling as oZkReferenzQuelle, applied to the target reference.
    ''' </summary>
    Public Property oZkReferenzZiel As zalreTec.abaZkReferenz Implements zalreTec.abaZkRefErfZkItem.oZkReferenzZiel
        Get
            If Me._realObject.ZusatzkostenReferenzZiel Is Nothing Then
                Return Nothing
            End If

            Return New ZusatzkostenReferenz(Me._realObject.ZusatzkostenReferenzZiel)
        End Get
        Set(value As zalreTec.abaZkReferenz)
            If value Is Nothing Then
                Me._realObject.ZusatzkostenReferenzZiel = Nothing
            Else
                Me._realObject.ZusatzkostenReferenzZiel = DirectCast(value, ZusatzkostenReferenz).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' oDest must be this class; the entity performs the copy and interprets bDeep.
    ''' </summary>
    Public Sub CopyTo(ByVal oDest As zalreTec.abaZkRefErfZkItem, ByVal bDeep As Boolean) Implements zalreTec.abaZkRefErfZkItem.CopyTo
        Me._realObject.CopyTo(DirectCast(oDest, ZusatzkostenReferenzErfassungZkItem).GetRealObject, bDeep)
    End Sub

    ''' <summary>
    ''' The cloned entity gets a fresh wrapper, independent of this COM object.
    ''' </summary>
    Public Function Clone() As zalreTec.abaZkRefErfZkItem Implements zalreTec.abaZkRefErfZkItem.Clone
        Return New ZusatzkostenReferenzErfassungZkItem(Me._realObject.Clone)
    End Function

End Class

''' <summary>
''' COM-creatable collection wrapper for provision items, following the same base-class pattern as
''' the two collections above.
''' </summary>
<Guid("5af73f05-5054-4030-bc70-2021a357e48b")>
<ProgId("zalreTec.abaZkRueckstCol")>
<ComDefaultInterface(GetType(zalreTec._abaZkRueckstCol))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenRueckstellungenCollection
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of ZusatzkostenRueckstellungenItem, belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenItem)
    Implements zalreTec.abaZkRueckstCol

    ''' <summary>
    ''' The provisions entity collection that all members delegate to.
    ''' </summary>
    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenCollection

    Public Sub New()
        Me._realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenCollection()
    End Sub

    Public Sub New(ByVal realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenCollection)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenCollection
        Return Me._realObject
    End Function

    Public ReadOnly Property Count As Integer Implements zalreTec.abaZkRueckstCol.Count
        Get
            Return Me._realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Index form of the COM Item, resolved by VBCollectionBase.
    ''' </summary>
    Public ReadOnly Property ItemByIndex(lIndex As Integer) As zalreTec.abaZkRueckstItem Implements zalreTec.abaZkRueckstCol.Item
        Get
            Return MyBase.Item(lIndex)
        End Get
    End Property

    Public ReadOnly Property ItemByKey(sKey As String) As zalreTec.abaZkRueckstItem Implements zalreTec.abaZkRueckstCol.Item
        Get
            COMInteropHelper.HandleString(sKey)
            Return MyBase.Item(sKey)
        End Get
    End Property

    ''' <summary>
    ''' oItem must be a ZusatzkostenRueckstellungenItem wrapper, since its entity is what the
    ''' collection stores.
    ''' </summary>
    Public Sub Add(oItem As zalreTec.abaZkRueckstItem) Implements zalreTec.abaZkRueckstCol.Add
        Me._realObject.Add(DirectCast(oItem, ZusatzkostenRueckstellungenItem).GetRealObject())
    End Sub

    Public Sub Clear() Implements zalreTec.abaZkRueckstCol.Clear
        Me._realObject.Clear()
    End Sub

    Public Sub RemoveByIndex(lIndex As Integer) Implements zalreTec.abaZkRueckstCol.Remove
        MyBase.RemoveAt(lIndex)
    End Sub

    Public Sub RemoveByKey(sKey As String) Implements zalreTec.abaZkRueckstCol.Remove
        COMInteropHelper.HandleString(sKey)
        Me._realObject.RemoveByKey(sKey)
    End Sub

    Public Sub Dispose() Implements zalreTec.abaZkRueckstCol.Dispose
        Me._realObject.Dispose()
    End Sub

    Public Shadows Function GetEnumerator() As System.Collections.IEnumerator Implements zalreTec.abaZkRueckstCol.NewEnum
        Return Me.GetEnumerator1()
    End Function

    Public Shadows Function GetEnumerator1() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator1()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return Me._realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' The base class calls this for key lookups made through ItemByKey.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenItem
        Get
            COMInteropHelper.HandleString(key)
            ' The cast makes the call use the string-key Item of KeyedCollection, which throws
            ' KeyNotFoundException when no entry has that key.
            Return DirectCast(Me._realObject, System.Collections.ObjectModel.KeyedCollection(Of String, belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenItem)).Item(key)
        End Get
    End Property

    ''' <summary>
    ''' Exposes the entity collection to the base class as its list, or Nothing if none is held.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenItem)
        Get
            If Me._realObject Is Nothing Then Return Nothing
            Return Me._realObject
        End Get
    End Property

End Class

''' <summary>
''' COM-creatable entry point for loading, saving and querying provision items for a Mandant.
''' </summary>
<Guid("95092b97-3347-4616-a9bc-39ed1a2f44e2")>
<ProgId("zalreTec.abaZkRueckstItemDP")>
<ComDefaultInterface(GetType(zalreTec._abaZkRueckstItemDP))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenRueckstellungenDataprovider
    Implements zalreTec.abaZkRueckstItemDP

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenRueckstellungenData

    ''' <summary>
    ''' COM creation uses this constructor, which leaves _realObject Nothing.
    ''' </summary>
    Public Sub New()
    End Sub


    Public Sub New(ByVal realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenRueckstellungenData)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenRueckstellungenData
        Return Me._realObject
    End Function

    ''' <summary>
    ''' Converts the COM Mandant by casting it to the Interop90 Mandant and taking its real object,
    ''' then calls the shared generic Get with id and istBuchungserfassung. When nothing is found,
    ''' COM receives Nothing rather than an empty wrapper.
    ''' </summary>
    Public Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer, istBuchungserfassung As Boolean) As zalreTec.abaZkRueckstItem Implements zalreTec.abaZkRueckstItemDP.LoadItem
        Dim item As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenItem = ZusatzkostenRueckstellungenData.Get(Of belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenRueckstellungenItem)(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, id, istBuchungserfassung)
        If item Is Nothing Then
            Return Nothing
        End If
        Return New ZusatzkostenRueckstellungenItem(item)
    End Function

    ''' <summary>
    ''' Both man and item must be the concrete Interop90 classes for their casts to succeed. The
    ''' entity behind item is saved through the shared Save call.
    ''' </summary>
    Public Sub SaveItem(man As OLSysIInterop90.Mandant, item As zalreTec.abaZkRueckstItem, istBuchungserfassung As Boolean) Implements zalreTec.abaZkRueckstItemDP.SaveItem
        ZusatzkostenRueckstellungenData.Save(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(item, ZusatzkostenRueckstellungenItem).GetRealObject, istBuchungserfassung)
    End Sub

    ''' <summary>
    ''' sKreditor passes through HandleString, and bAuchAusgebuchte is forwarded unchanged to the
    ''' shared existence check.
    ''' </summary>
    Public Function gbKreditorZusatzkostenRueckstellungenExists(oMan As OLSysIInterop90.Mandant, sKreditor As String, bAuchAusgebuchte As Boolean) As Boolean Implements zalreTec.abaZkRueckstItemDP.gbKreditorZusatzkostenRueckstellungenExists
        COMInteropHelper.HandleString(sKreditor)
        Return ZusatzkostenRueckstellungenData.KreditorZusatzkostenRueckstellungenExists(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sKreditor, bAuchAusgebuchte)
    End Function

    ''' <summary>
    ''' Returns only the SQL text (DynamicSql) of the command that the data class builds; no query
    ''' is run here.
    ''' </summary>
    Public Function gsKreditorZusatzkostenRueckstellungenSelectCommand(oMan As OLSysIInterop90.Mandant, sKreditor As String, bAuchAusgebuchte As Boolean) As String Implements zalreTec.abaZkRueckstItemDP.gsKreditorZusatzkostenRueckstellungenSelectCommand
        COMInteropHelper.HandleString(sKreditor)
        Return ZusatzkostenRueckstellungenData.KreditorZusatzkostenRueckstellungenSelectCommand(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sKreditor, bAuchAusgebuchte).DynamicSql
    End Function

End Class
