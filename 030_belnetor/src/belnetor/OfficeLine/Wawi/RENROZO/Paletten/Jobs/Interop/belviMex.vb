' Exposes a set of .NET business objects from the Jobs namespace to COM clients through thin
' wrapper classes, one per COM interface. Each wrapper holds a private reference to its real
' object or real collection and forwards property reads, writes and method calls to it. Interop
' types are unwrapped with GetRealObject on the way in and wrapped in newly created interop
' objects on the way out. The collection wrappers derive from VBCollectionBase and supply its data
' through the overridden GetRealEnumerator, GetRealList and GetRealItem, creating an empty real
' collection on demand. Most parameterless constructors leave the real object unset, so COM
' clients must call Initialize before using the forwarding members. VerarbeitenManager also relays
' progress events from the real manager to COM event sinks.
Imports System.Runtime.InteropServices

Imports Sagede.OfficeLine.Interop90
Imports belviMex

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.Interop

#Region "OLPaletten Collections"

#Region "PalettenKeys"

''' <summary>
''' COM-creatable wrapper around a real PaletteKey. With ClassInterfaceType.None, COM clients see
''' only the members of the _IPaletteKey default interface, not a generated class interface.
''' </summary>
<Guid("027BB46A-0060-47db-BA5C-FB486C801A8E")>
<ProgId("belviMex.IPaletteKey")>
<ComDefaultInterface(GetType(_IPaletteKey))>
<ClassInterface(ClassInterfaceType.None)>
Public Class PaletteKey
Implements IPaletteKey

    ''' <summary>
    ''' Stays Nothing after the parameterless constructor. Every interface member except Initialize
    ''' dereferences it, so reading belegJahr, versandeinheit or ToString before Initialize throws a
    ''' NullReferenceException.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PaletteKey

    ''' <summary>
    ''' COM activation needs a public parameterless constructor. The wrapped key is supplied later
    ''' by Initialize.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Used when a real key already exists, for example by PalettenKeys.oItemByKey.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PaletteKey)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Not part of IPaletteKey. PalettenKeys.Add calls it so that the real key, not this wrapper,
    ''' is stored in the real collection.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PaletteKey
        Return _realObject
    End Function

    Public ReadOnly Property belegJahr() As System.Int16 Implements IPaletteKey.belegJahr
        Get
            Return _realObject.BelegJahr
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh real key each time it is called. A reference obtained earlier through
    ''' GetRealObject keeps pointing at the previous key.
    ''' </summary>
    Public Sub Initialize(ByVal versandeinheit As System.String, ByVal belegJahr As System.Int16) Implements IPaletteKey.Initialize
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PaletteKey(versandeinheit, belegJahr)
    End Sub

    ''' <summary>
    ''' COM callers going through IPaletteKey get the real key's own ToString text.
    ''' </summary>
    Public Overloads Function ToString() As System.String Implements IPaletteKey.ToString
        Return _realObject.ToString()
    End Function

    Public ReadOnly Property versandeinheit() As System.String Implements IPaletteKey.versandeinheit
        Get
            Return _realObject.Versandeinheit
        End Get
    End Property

End Class


''' <summary>
''' COM collection of PaletteKey wrappers backed by a real PalettenKeys collection. Its inherited
''' collection behaviour reads the real data through the three overridden properties at the end of
''' the class.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ComDefaultInterface(GetType(_IPalettenKeys))>
<Guid("BBF504F8-F56B-4c82-89CD-AF9A3142017A")>
<ProgId("belviMex.IPalettenKeys")> Public Class PalettenKeys
Inherits VBCollectionBase(Of PaletteKey, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PaletteKey)
Implements IPalettenKeys

    ''' <summary>
    ''' The parameterless constructor fills this field, so it is Nothing only when the second
    ''' constructor was given Nothing. The lazy checks below cover that case.
    ''' </summary>
    Private _realCollection As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys

    Public Sub New()
        _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys
    End Sub

    Public Sub New(ByVal realCollection As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys)
        _realCollection = realCollection
    End Sub

    ''' <summary>
    ''' Looks the key up by string directly in the real collection, because GetRealItem does not
    ''' support string keys. A new wrapper is created on every call, so repeated lookups return
    ''' distinct COM objects. What an unknown key does is up to the real collection's indexer.
    ''' </summary>
    Public Function oItemByKey(ByVal sKey As System.String) As belviMex.IPaletteKey Implements belviMex.IPalettenKeys.oItemByKey
        Return New PaletteKey(Me._realCollection(sKey))
    End Function

    ''' <summary>
    ''' CObj makes the call bind to the base class's Item overload that takes Object, instead of
    ''' this Int32 overload. How the index is interpreted is the base class's rule.
    ''' </summary>
    Public Overloads ReadOnly Property Item(ByVal Index As System.Int32) As belviMex.IPaletteKey Implements belviMex.IPalettenKeys.Item
        Get
            Return MyBase.Item(CObj(Index))
        End Get
    End Property

    ''' <summary>
    ''' Separate name because GetEnumerator is already taken by the COM interface member. The base
    ''' enumerator obtains its data from GetRealEnumerator.
    ''' </summary>
    Public Overloads Function GetEnumerator1() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator
    End Function

    ''' <summary>
    ''' Explicit IEnumerable implementation so that .NET For Each over this wrapper uses the same
    ''' base enumerator as COM.
    ''' </summary>
    Private Overloads Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator1()
    End Function

    ''' <summary>
    ''' Creates an empty real collection first when none exists, so enumerating an unset collection
    ''' yields nothing rather than failing inside GetRealEnumerator.
    ''' </summary>
    Public Overloads Function GetEnumerator() As System.Collections.IEnumerator Implements belviMex.IPalettenKeys.GetEnumerator
        If _realCollection Is Nothing Then
            _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys
        End If
        Return Me.GetEnumerator1()
    End Function

    ''' <summary>
    ''' Reads the count kept by the base class rather than asking the real collection.
    ''' </summary>
    Public ReadOnly Property Count() As System.Int32 Implements belviMex.IPalettenKeys.Count
        Get
            Return MyBase.nCount
        End Get
    End Property

    ''' <summary>
    ''' A Nothing item raises ArgumentNullException. DirectCast accepts only this assembly's
    ''' PaletteKey class, so any other IPaletteKey implementation causes an InvalidCastException.
    ''' Only the unwrapped real key is added; later Item reads return wrappers produced by the base
    ''' class.
    ''' </summary>
    Public Overloads Sub Add(ByVal oItem As belviMex.IPaletteKey) Implements belviMex.IPalettenKeys.Add
        If oItem Is Nothing Then Throw New ArgumentNullException("PaletteKey")
        If _realCollection Is Nothing Then
            _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys
        End If

        Dim BusinessModelItem As PaletteKey = DirectCast(oItem, PaletteKey)
        _realCollection.Add(BusinessModelItem.GetRealObject())
    End Sub

    ''' <summary>
    ''' Removal goes through the base class's RemoveAt, which uses the base class's index
    ''' convention.
    ''' </summary>
    Public Overloads Sub Remove(ByVal index As System.Int32) Implements belviMex.IPalettenKeys.Remove
        MyBase.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' Hidden from COM by ComVisible(False) even though it implements an interface member.
    ''' PalettenRueckmeldungen.Split uses it to pass the real key collection onward.
    ''' </summary>
    <ComVisible(False)> Public ReadOnly Property GetRealObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys Implements IPalettenKeys.GetRealObject
        Get
            Return _realCollection
        End Get
    End Property


    ''' <summary>
    ''' Does not create the collection itself. The COM GetEnumerator makes sure _realCollection
    ''' exists before this runs.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return _realCollection.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Lookup by string key is not offered here and yields Nothing for every key. oItemByKey goes
    ''' to the real collection instead.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(ByVal index As System.String) As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PaletteKey
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString( index )
            Return Nothing 'Not supported
        End Get
    End Property

    ''' <summary>
    ''' Creates an empty real collection on first use, so the list-based base operations always have
    ''' a target.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PaletteKey)
        Get
            If _realCollection Is Nothing Then
                _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenKeys
            End If
            Return _realCollection
        End Get
    End Property

End Class

#End Region

#Region "PalettenRueckmeldungen"


''' <summary>
''' COM collection of PalettenRueckmeldung wrappers. Unlike PalettenKeys, its parameterless
''' constructor leaves _realCollection unset. The collection members create an empty one on demand,
''' but the business members (bSave, Split, properties and so on) dereference it directly and
''' therefore need Initialize first.
''' </summary>
<Guid("C012A5F0-7935-4C90-AA39-975FB34B6BF2")> _
<ProgId("belviMex.IPalRueckmeldungen")> _
<ComDefaultInterface(GetType(_IPalRueckmeldungen))> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class PalettenRueckmeldungen
Inherits VBCollectionBase(Of PalettenRueckmeldung, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung)
Implements IPalRueckmeldungen

    ''' <summary>
    ''' Nothing until Initialize runs, the wrapping constructor is used, or one of the lazy
    ''' collection members creates an empty instance.
    ''' </summary>
    Private _realCollection As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen

    Public Sub New()
    End Sub

    Public Sub New(ByVal realCollection As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen)
        _realCollection = realCollection
    End Sub


    ''' <summary>
    ''' CObj routes the call to the base class's Object overload of Item, in the same way as
    ''' PalettenKeys.Item.
    ''' </summary>
    Public Overloads ReadOnly Property Item(ByVal index As System.Int32) As belviMex.IPalRueckmeldung Implements belviMex.IPalRueckmeldungen.Item
        Get
            Return MyBase.Item(CObj(index))
        End Get
    End Property

    Public Overloads Function GetEnumerator1() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator
    End Function

    Private Overloads Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator1()
    End Function

    ''' <summary>
    ''' Creating an empty real collection first means enumeration before Initialize yields nothing
    ''' instead of failing in GetRealEnumerator.
    ''' </summary>
    Public Overloads Function GetEnumerator() As System.Collections.IEnumerator Implements belviMex.IPalRueckmeldungen.GetEnumerator
        If _realCollection Is Nothing Then
            _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen
        End If
        Return Me.GetEnumerator1()
    End Function

    Public ReadOnly Property Count() As System.Int32 Implements belviMex.IPalRueckmeldungen.Count
        Get
            Return MyBase.nCount
        End Get
    End Property

    ''' <summary>
    ''' Rejects Nothing. CType to the concrete wrapper class fails with InvalidCastException for any
    ''' foreign IPalRueckmeldung implementation. The unwrapped real entry is what gets stored.
    ''' </summary>
    Public Overloads Sub Add(ByVal Item As belviMex.IPalRueckmeldung) Implements belviMex.IPalRueckmeldungen.Add
        If Item Is Nothing Then Throw New ArgumentNullException("IPalRueckmeldung")
        If _realCollection Is Nothing Then
            _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen
        End If
        Dim obj As PalettenRueckmeldung = CType(Item, PalettenRueckmeldung)
        _realCollection.Add(obj.GetRealObject())
    End Sub

    Public Overloads Sub Remove(ByVal index As System.Int32) Implements belviMex.IPalRueckmeldungen.Remove
        MyBase.RemoveAt(index)
    End Sub

    <ComVisible(False)> Public ReadOnly Property GetRealObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen Implements IPalRueckmeldungen.GetRealObject
        Get
            Return _realCollection
        End Get
    End Property

    ''' <summary>
    ''' Relies on GetEnumerator or GetRealList having created _realCollection beforehand.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return _realCollection.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' String-key lookup is not provided and returns Nothing for every key.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(ByVal index As System.String) As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString( index )
            Return Nothing 'not supported
        End Get
    End Property

    ''' <summary>
    ''' Creates an empty real collection on demand, so base list operations work even before
    ''' Initialize.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung)
        Get
            If _realCollection Is Nothing Then
                _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen
            End If
            Return _realCollection
        End Get
    End Property

    ''' <summary>
    ''' The COM ErrorCollection must be the Sagede interop ErrorCollection class, because its real
    ''' collection is extracted and handed to processRueckmeldungen. The Boolean result is passed
    ''' back unchanged.
    ''' </summary>
    Public Overloads Function bProcessRueckmeldungen(ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements belviMex.IPalRueckmeldungen.bProcessRueckmeldungen
        Return _realCollection.processRueckmeldungen(CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    Public Overloads Function bSave() As Boolean Implements belviMex.IPalRueckmeldungen.bSave
        Return _realCollection.bSave()
    End Function

    Public Overloads Property gbModeEinzelPalete() As Boolean Implements belviMex.IPalRueckmeldungen.gbModeEinzelPalete
        Get
            Return _realCollection.gbModeEinzelPalete
        End Get
        Set(ByVal value As Boolean)
            _realCollection.gbModeEinzelPalete = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the real collection with a new one built from the unwrapped Mandant and the given
    ''' values. Entries added to this wrapper before this call are no longer reachable through it.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lFaBelId As System.Int32, ByVal cMengeLager As System.Decimal, ByVal cMengeBasis As System.Decimal, ByVal bMitUnterbaugruppen As System.Boolean, ByVal lEtikettenJobId As System.Int32) Implements belviMex.IPalRueckmeldungen.Initialize
        _realCollection = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldungen(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lFaBelId, cMengeLager, cMengeBasis, bMitUnterbaugruppen, lEtikettenJobId)
    End Sub

    Public Overloads Sub InitRueckmeldungenForPalette(ByVal sVersandeinheit As System.String, ByVal nBelegJahr As System.Int16) Implements belviMex.IPalRueckmeldungen.InitRueckmeldungenForPalette
        ' Requires Initialize first, because _realCollection is dereferenced without a check.
        _realCollection.InitRueckmeldungenForPalette(sVersandeinheit, nBelegJahr)
    End Sub

    Public Overloads Sub SetRueckmeldungenEtikettenJobId(ByVal lEtikettenJobId As System.Int32) Implements belviMex.IPalRueckmeldungen.SetRueckmeldungenEtikettenJobId
        _realCollection.SetRueckmeldungenEtikettenJobId(lEtikettenJobId)
    End Sub

    ''' <summary>
    ''' Reads and writes EtikettenJobId on the real collection only. Entries are changed through
    ''' SetRueckmeldungenEtikettenJobId, a separate call on the real collection.
    ''' </summary>
    Public Overloads Property lEtikettenJobId() As System.Int32 Implements belviMex.IPalRueckmeldungen.lEtikettenJobId
        Get
            Return _realCollection.EtikettenJobId
        End Get
        Set(ByVal value As System.Int32)
            _realCollection.EtikettenJobId = value
        End Set
    End Property

    Public Overloads Property nBelegJahr() As System.Int16 Implements belviMex.IPalRueckmeldungen.nBelegJahr
        Get
            Return _realCollection.nBelegJahr
        End Get
        Set(ByVal value As System.Int16)
            _realCollection.nBelegJahr = value
        End Set
    End Property

    ''' <summary>
    ''' When the real collection returns Nothing, COM also receives Nothing. Wrapping Nothing would
    ''' instead hand out an object that fails on its first member access.
    ''' </summary>
    Public Overloads Function oAddPalettenRueckmeldung() As belviMex.IPalRueckmeldung Implements belviMex.IPalRueckmeldungen.oAddPalettenRueckmeldung
        Dim result As PalettenRueckmeldung = Nothing
        Dim oPalRueckmeldung As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung
        oPalRueckmeldung = _realCollection.oAddPalettenRueckmeldung()
        If oPalRueckmeldung Is Nothing Then
            result = Nothing
        Else
            result = New PalettenRueckmeldung(oPalRueckmeldung)
        End If
        Return result
    End Function

    ''' <summary>
    ''' The COM name differs from the real method, which is Verarbeiten2.
    ''' </summary>
    Public Overloads Sub RueckmeldungenVerarbeiten2(ByVal lFaBelId As System.Int32) Implements belviMex.IPalRueckmeldungen.RueckmeldungenVerarbeiten2
        _realCollection.Verarbeiten2(lFaBelId)
    End Sub

    ''' <summary>
    ''' The keys argument must be this assembly's PalettenKeys wrapper; its real collection is
    ''' unwrapped through the COM-hidden GetRealObject. All other values pass through unchanged.
    ''' </summary>
    Public Overloads Sub Split(ByVal nAnzahlPaletten As System.Int16, ByVal cMengeProPaletteBasis As System.Decimal, ByVal cAnbrPalRestMengeBasis As System.Decimal, ByVal PalettenKeys As belviMex.IPalettenKeys, ByVal nBelegJahr As Short) Implements belviMex.IPalRueckmeldungen.Split
        _realCollection.Split(nAnzahlPaletten, cMengeProPaletteBasis, cAnbrPalRestMengeBasis, CType(PalettenKeys, PalettenKeys).GetRealObject, nBelegJahr)
    End Sub

    Public Overloads Property sVersandeinheit() As System.String Implements belviMex.IPalRueckmeldungen.sVersandeinheit
        Get
            Return _realCollection.sVersandeinheit
        End Get
        Set(ByVal value As System.String)
            _realCollection.sVersandeinheit = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the real collection's InitDefault.
    ''' </summary>
    Public Overloads Sub InitRueckmeldungenDefault() Implements belviMex.IPalRueckmeldungen.InitRueckmeldungenDefault
        _realCollection.InitDefault()
    End Sub


    ''' <summary>
    ''' Each read builds a new interop ErrorCollection around the real Errors, so two reads give two
    ''' distinct COM objects.
    ''' </summary>
    Public ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection Implements belviMex.IPalRueckmeldungen.Errors
        Get
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realCollection.Errors)
        End Get
    End Property

End Class

#End Region

#End Region

#Region "PalettenRueckmeldung"

''' <summary>
''' COM-creatable wrapper around a single real PalettenRueckmeldung. Most members are plain
''' pass-throughs to the fields of the same name.
''' </summary>
<Guid("A39A1647-3332-45A3-9679-53DAB9A9B725")> _
<ProgId("belviMex.IPalRueckmeldung")> _
<ComDefaultInterface(GetType(_IPalRueckmeldung))> _
<ClassInterface(ClassInterfaceType.None)>
Public Class PalettenRueckmeldung
Implements IPalRueckmeldung

    ''' <summary>
    ''' Nothing until Initialize or the wrapping constructor supplies it. Every interface member
    ''' dereferences it.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung

    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung)
        _realObject = realObject
    End Sub


    ''' <summary>
    ''' Not part of the COM interface. PalettenRueckmeldungen.Add uses it to store the real entry.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung
        Return _realObject
    End Function

    Public Overloads Function bSave() As Boolean Implements belviMex.IPalRueckmeldung.bSave
        Return _realObject.bSave()
    End Function

    Public Overloads Function bSetArtikel(ByVal sArtikel As System.String, ByVal lAuspraegungId As System.Int32) As Boolean Implements belviMex.IPalRueckmeldung.bSetArtikel
        Return _realObject.bSetArtikel(sArtikel, lAuspraegungId)
    End Function

    ''' <summary>
    ''' A missing real collection comes back to COM as Nothing rather than as a wrapper around
    ''' Nothing. Every read creates a new ChargenEintragCollection wrapper.
    ''' </summary>
    Public Overloads Property Chargen() As OLAbfILager90.ChargenEintraege Implements belviMex.IPalRueckmeldung.Chargen
        Get
            If _realObject.chargen Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(_realObject.chargen)
        End Get
        Set(ByVal value As OLAbfILager90.ChargenEintraege)
            ' The value must be the LagerEngine interop ChargenEintragCollection class, whose real
            ' collection is stored.
            _realObject.chargen = CType(value, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        End Set
    End Property

    Public Overloads Property cLagerbestand() As System.Decimal Implements belviMex.IPalRueckmeldung.cLagerbestand
        Get
            Return _realObject.cLagerbestand
        End Get
        Set(ByVal value As System.Decimal)
            _realObject.cLagerbestand = value
        End Set
    End Property

    Public Overloads Property cMengeBasis() As System.Decimal Implements belviMex.IPalRueckmeldung.cMengeBasis
        Get
            Return _realObject.cMengeBasis
        End Get
        Set(ByVal value As System.Decimal)
            _realObject.cMengeBasis = value
        End Set
    End Property

    Public Overloads Property cMengeLager() As System.Decimal Implements belviMex.IPalRueckmeldung.cMengeLager
        Get
            Return _realObject.cMengeLager
        End Get
        Set(ByVal value As System.Decimal)
            _realObject.cMengeLager = value
        End Set
    End Property

    Public ReadOnly Property CollectionKey() As System.String Implements belviMex.IPalRueckmeldung.CollectionKey
        Get
            Return _realObject.CollectionKey
        End Get
    End Property

    Public Overloads Property cUmrechnungsFaktorLME() As System.Decimal Implements belviMex.IPalRueckmeldung.cUmrechnungsFaktorLME
        Get
            Return _realObject.cUmrechnungsFaktorLME
        End Get
        Set(ByVal value As System.Decimal)
            _realObject.cUmrechnungsFaktorLME = value
        End Set
    End Property

    Public Overloads Sub Delete() Implements belviMex.IPalRueckmeldung.Delete
        _realObject.Delete()
    End Sub

    Public ReadOnly Property HatVarianten() As Boolean Implements belviMex.IPalRueckmeldung.HatVarianten
        Get
            Return _realObject.HatVarianten
        End Get
    End Property

    ''' <summary>
    ''' Builds a new real entry from the unwrapped Mandant and the four ids, discarding any entry
    ''' wrapped before.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lFaBelId As System.Int32, ByVal lParentFaBelId As System.Int32, ByVal lFaBelPosId As System.Int32, ByVal lEtikettenJobId As System.Int32) Implements belviMex.IPalRueckmeldung.Initialize
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.PalettenRueckmeldung(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lFaBelId, lParentFaBelId, lFaBelPosId, lEtikettenJobId)
    End Sub

    Public ReadOnly Property lFaBelId() As System.Int32 Implements belviMex.IPalRueckmeldung.lFaBelId
        Get
            Return _realObject.lFaBelId
        End Get
    End Property

    Public ReadOnly Property lFaBelPosId() As System.Int32 Implements belviMex.IPalRueckmeldung.lFaBelPosId
        Get
            Return _realObject.lFaBelPosId
        End Get
    End Property

    Public Overloads Property lPalettenRueckmeldungID() As System.Int32 Implements belviMex.IPalRueckmeldung.lPalettenRueckmeldungID
        Get
            Return _realObject.lPalettenRueckmeldungID
        End Get
        Set(ByVal value As System.Int32)
            _realObject.lPalettenRueckmeldungID = value
        End Set
    End Property

    Public ReadOnly Property lParentFaBelId() As System.Int32 Implements belviMex.IPalRueckmeldung.lParentFaBelId
        Get
            Return _realObject.lParentFaBelId
        End Get
    End Property

    ''' <summary>
    ''' The COM name lPlatzId maps onto the real LagerplatzID.
    ''' </summary>
    Public Overloads Property lPlatzId() As System.Int32 Implements belviMex.IPalRueckmeldung.lPlatzId
        Get
            Return _realObject.LagerplatzID
        End Get
        Set(ByVal value As System.Int32)
            _realObject.LagerplatzID = value
        End Set
    End Property

    Public Overloads Property lRueckmeldungID() As System.Int32 Implements belviMex.IPalRueckmeldung.lRueckmeldungID
        Get
            Return _realObject.lRueckmeldungID
        End Get
        Set(ByVal value As System.Int32)
            _realObject.lRueckmeldungID = value
        End Set
    End Property

    Public Overloads Property lStID() As System.Int32 Implements belviMex.IPalRueckmeldung.lStID
        Get
            Return _realObject.lStID
        End Get
        Set(ByVal value As System.Int32)
            _realObject.lStID = value
        End Set
    End Property

    Public Overloads Property nBelegJahr() As System.Int16 Implements belviMex.IPalRueckmeldung.nBelegJahr
        Get
            Return _realObject.nBelegJahr
        End Get
        Set(ByVal value As System.Int16)
            _realObject.nBelegJahr = value
        End Set
    End Property

    Public Overloads Property nDezimalstellenBasis() As System.Int16 Implements belviMex.IPalRueckmeldung.nDezimalstellenBasis
        Get
            Return _realObject.nDezimalstellenBasis
        End Get
        Set(ByVal value As System.Int16)
            _realObject.nDezimalstellenBasis = value
        End Set
    End Property

    Public Overloads Property nDezimalstellenLager() As System.Int16 Implements belviMex.IPalRueckmeldung.nDezimalstellenLager
        Get
            Return _realObject.nDezimalstellenLager
        End Get
        Set(ByVal value As System.Int16)
            _realObject.nDezimalstellenLager = value
        End Set
    End Property

    Public Overloads Property PosType() As System.Int32 Implements belviMex.IPalRueckmeldung.PosType
        Get
            Return _realObject.PosType
        End Get
        Set(ByVal value As System.Int32)
            _realObject.PosType = value
        End Set
    End Property

    Public Overloads Property sArtikelnummer() As System.String Implements belviMex.IPalRueckmeldung.sArtikelnummer
        Get
            Return _realObject.sArtikelnummer
        End Get
        Set(ByVal value As System.String)
            _realObject.sArtikelnummer = value
        End Set
    End Property

    ''' <summary>
    ''' Shares the real AuspraegungId with lAuspraegungId further down, so a write through either
    ''' name is visible through the other.
    ''' </summary>
    Public Overloads Property AuspraegungId() As System.Int32 Implements belviMex.IPalRueckmeldung.AuspraegungId
        Get
            Return _realObject.AuspraegungId
        End Get
        Set(ByVal value As System.Int32)
            _realObject.AuspraegungId = value
        End Set
    End Property

    Public Overloads Property sBezeichnung1() As System.String Implements belviMex.IPalRueckmeldung.sBezeichnung1
        Get
            Return _realObject.sBezeichnung1
        End Get
        Set(ByVal value As System.String)
            _realObject.sBezeichnung1 = value
        End Set
    End Property

    Public Overloads Property sBezeichnung2() As System.String Implements belviMex.IPalRueckmeldung.sBezeichnung2
        Get
            Return _realObject.sBezeichnung2
        End Get
        Set(ByVal value As System.String)
            _realObject.sBezeichnung2 = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Chargen: Nothing when the real SerienNr is Nothing, otherwise a new wrapper
    ''' on each read. The setter expects the LagerEngine SeriennummernEintragCollection class.
    ''' </summary>
    Public Overloads Property SerienNrn() As OLAbfILager90.SeriennummernEintraege Implements belviMex.IPalRueckmeldung.SerienNrn
        Get
            If _realObject.SerienNr Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(_realObject.SerienNr)
        End Get
        Set(ByVal value As OLAbfILager90.SeriennummernEintraege)
            _realObject.SerienNr = CType(value, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        End Set
    End Property

    Public Property sLagermengeneinheit As String Implements IPalRueckmeldung.sLagermengeneinheit
        Get
            Return _realObject.sLagermengeneinheit
        End Get
        Set(Value As String)
            _realObject.sLagermengeneinheit = Value
        End Set
    End Property

    Public Overloads Property sVersandeinheit() As System.String Implements belviMex.IPalRueckmeldung.sVersandeinheit
        Get
            Return _realObject.sVersandeinheit
        End Get
        Set(ByVal value As System.String)
            _realObject.sVersandeinheit = value
        End Set
    End Property

    Public ReadOnly Property Kurzbezeichnung As String Implements IPalRueckmeldung.Kurzbezeichnung
        Get
            Return _realObject.Kurzbezeichnung
        End Get
    End Property

    ''' <summary>
    ''' A second COM name for the same real AuspraegungId as the AuspraegungId property.
    ''' </summary>
    Public Property lAuspraegungId As Integer Implements IPalRueckmeldung.lAuspraegungId
        Get
            Return _realObject.AuspraegungId
        End Get
        Set(Value As Integer)
            _realObject.AuspraegungId = Value
        End Set
    End Property

    Public ReadOnly Property cReserviert As Decimal Implements IPalRueckmeldung.cReserviert
        Get
            Return _realObject.cReserviert
        End Get
    End Property

    Public ReadOnly Property cVerfuegbar As Decimal Implements IPalRueckmeldung.cVerfuegbar
        Get
            Return _realObject.cVerfuegbar
        End Get
    End Property


    ''' <summary>
    ''' Maps onto the real EtikettenJobId.
    ''' </summary>
    Public Property lEtikettenJobId As Integer Implements IPalRueckmeldung.lEtikettenJobId
        Get
            Return _realObject.EtikettenJobId
        End Get
        Set(Value As Integer)
            _realObject.EtikettenJobId = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the real entry's RefreshReservierung.
    ''' </summary>
    Public Sub RefreshReservierung() Implements IPalRueckmeldung.RefreshReservierung
        _realObject.RefreshReservierung()
    End Sub

    Public ReadOnly Property cReserviertAndereProdAuftraege As Decimal Implements IPalRueckmeldung.cReserviertAndereProdAuftraege
        Get
            Return _realObject.cReserviertAndereProdAuftraege
        End Get
    End Property


    Public ReadOnly Property cReserviertUrsprung As Decimal Implements IPalRueckmeldung.cReserviertUrsprung
        Get
            Return _realObject.cReserviertUrsprung
        End Get
    End Property


End Class
#End Region

#Region "Verarbeiten Job"
''' <summary>
''' COM wrapper around the real VerarbeitenManager. ComSourceInterfaces exposes events named after
''' the __IVerarbeitenJob members to COM clients as connection-point events.
''' </summary>
<Guid("4790BA80-D60E-49C9-8AFF-8D953C7D26DE")> _
<ProgId("belviMex.IVerarbeitenJob")> _
<ComDefaultInterface(GetType(_IVerarbeitenJob))> _
<ComSourceInterfaces(GetType(__IVerarbeitenJob))> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class VerarbeitenManager
    Implements IVerarbeitenJob

    ''' <summary>
    ''' WithEvents lets the Handles clause below bind to whatever instance is assigned. When
    ''' Initialize assigns a new manager, VB moves the handler from the old instance to the new one.
    ''' </summary>
    Private WithEvents _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.VerarbeitenManager

    Public Sub New()

    End Sub

    Public Sub New(realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.VerarbeitenManager)
        _realObject = realObject
    End Sub


    ''' <summary>
    ''' This member has no Implements clause, so with ClassInterfaceType.None it is reachable from
    ''' .NET callers but not through IVerarbeitenJob.
    ''' </summary>
    Public Overloads Sub Execute1(ByVal faBelId As Integer, ByVal varianteProduktion As String, ByVal jobID As Integer, ByVal versandeinheit As String,
                                  ByVal belegJahr As Short, ByVal lagerBewegungsart As String, ByVal istManuellGescannt As Boolean)

        _realObject.Execute1(faBelId, varianteProduktion, jobID, versandeinheit, belegJahr, lagerBewegungsart,
                              istManuellGescannt)
    End Sub

    Public Overloads Sub Execute2(faId As Integer, varianteProduktion As String) Implements IVerarbeitenJob.Execute2
        _realObject.Execute2(faId, varianteProduktion)
    End Sub

    ''' <summary>
    ''' Creates the real manager from the unwrapped Mandant. This must run before Execute1,
    ''' Execute2, oErrors or bSilentMode, all of which dereference _realObject.
    ''' </summary>
    Public Overloads Sub Initialize(Man As OLSysIInterop90.Mandant, protokoll As Boolean, silentMode As Boolean) Implements IVerarbeitenJob.Initialize
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.VerarbeitenManager(CType(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, protokoll, silentMode)

    End Sub


    ''' <summary>
    ''' Each read wraps the real Errors in a new interop ErrorCollection.
    ''' </summary>
    Public ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements IVerarbeitenJob.oErrors
        Get
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)

        End Get
    End Property

    ''' <summary>
    ''' Satisfies the __IVerarbeitenJob_Event interface. COM sinks are matched by event name against
    ''' the source interface, which is the public Progress event below.
    ''' </summary>
    Private Event Progress1 As __IVerarbeitenJob_ProgressEventHandler Implements __IVerarbeitenJob_Event.Progress

    ''' <summary>
    ''' The bCancel argument is ByRef so that an event sink can ask for the run to stop.
    ''' </summary>
    Public Event Progress(ByVal lTick As Integer, ByVal lTicks As Integer, ByVal sText As String, ByRef bCancel As Boolean)

    ''' <summary>
    ''' Turns ProgressEventArgs into positional arguments. Because VB copies a ByRef property
    ''' argument back after the call, a sink that sets bCancel to True writes that value into
    ''' e.Abort when Abort is settable.
    ''' </summary>
    Private Sub _realObject_Progress(sender As Object, e As belnetor.OfficeLine.Integration.ProgressEventArgs) Handles _realObject.Progress
        RaiseEvent Progress(e.Tick, e.Ticks, e.CurrentStatus, e.Abort)
    End Sub


    ''' <summary>
    ''' Maps onto the real SilentMode, which Initialize also sets through its silentMode argument.
    ''' </summary>
    Public Property bSilentMode() As Boolean Implements IVerarbeitenJob.bSilentMode
        Get
            Return _realObject.SilentMode
        End Get
        Set(ByVal value As Boolean)
            _realObject.SilentMode = value
        End Set
    End Property

End Class
#End Region

End Namespace
