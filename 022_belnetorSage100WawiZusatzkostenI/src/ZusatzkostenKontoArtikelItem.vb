' Exposes a ZusatzkostenKontoArtikelItem entity to COM clients by forwarding every interface
' member to the one entity held in _realObject. Reads return the entity's values and writes go
' straight into it, so the wrapper holds no state beyond that reference. The matching data
' provider wraps loaded entities in this class, and on save unwraps them again through
' GetRealObject. Saving therefore works only with instances of this very class.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten
Imports Sagede.Core.Tools

''' <summary>
''' With ClassInterfaceType.None no class interface is generated. COM callers see only the
''' implemented zalreTec interfaces, with _abaZkKtoArtikelItem as the default. GetRealObject and the
''' constructor that takes an entity are reachable from .NET code only.
''' </summary>
<Guid("e7103569-d31d-449b-ba81-394e628b3863"), ProgId("zalreTec.abaZkKtoArtikelItem"), ComDefaultInterface(GetType(zalreTec._abaZkKtoArtikelItem)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKontoArtikelItem
    Implements zalreTec.abaZkKtoArtikelItem

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' This is the only field, and every member below dereferences it. It must therefore not be
    ''' Nothing, or the first member call throws NullReferenceException.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenKontoArtikelItem

    ''' <summary>
    ''' COM activation needs a public parameterless constructor, and this one gives the wrapper a
    ''' new entity of its own.
    ''' </summary>
    Public Sub New()
        _realObject = New Entities.ZusatzkostenKontoArtikelItem
    End Sub

    ''' <summary>
    ''' Stores the given entity as it is, without any check. The data provider's
    ''' LoadKontoArtikelItem uses this constructor to wrap a loaded record.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenKontoArtikelItem)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As Entities.ZusatzkostenKontoArtikelItem
        ' SaveKontoArtikelItem in the data provider calls this to reach the entity behind a COM
        ' reference.
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    Public Property bAktiv() As Boolean Implements zalreTec._abaZkKtoArtikelItem.bAktiv
        Get
            Return _realObject.Aktiv
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Aktiv = Value
        End Set
    End Property

    ''' <summary>
    ''' The wrapper never sets or clears this flag itself. Its meaning and upkeep lie entirely with
    ''' the entity.
    ''' </summary>
    Public Property bDirty() As Boolean Implements zalreTec._abaZkKtoArtikelItem.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no range check here. The wrapper also enforces no relation between
    ''' cBetrag and cProzentsatz.
    ''' </summary>
    Public Property cBetrag() As Decimal Implements zalreTec._abaZkKtoArtikelItem.cBetrag
        Get
            Return _realObject.Betrag
        End Get
        Set(ByVal Value As Decimal)
            _realObject.Betrag = Value
        End Set
    End Property

    Public Property cProzentsatz() As Decimal Implements zalreTec._abaZkKtoArtikelItem.cProzentsatz
        Get
            Return _realObject.Prozentsatz
        End Get
        Set(ByVal Value As Decimal)
            _realObject.Prozentsatz = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the entity. The wrapper keeps its reference afterwards, so later member calls
    ''' still reach the disposed entity.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec._abaZkKtoArtikelItem.Dispose

        _realObject.Dispose()

    End Sub

    ''' <summary>
    ''' The wrapper offers no setter for the Mandant. This call and the entity itself are the only
    ''' ways it can change, and nMandantId reads it back from the entity.
    ''' </summary>
    Public Sub Initialize(ByVal nMandantId As Short) Implements zalreTec._abaZkKtoArtikelItem.Initialize

        _realObject.Initialize(nMandantId)

    End Sub

    ''' <summary>
    ''' Read-only for COM: only SetId or SetId2 pass a new id to the entity.
    ''' </summary>
    Public ReadOnly Property lID() As Integer Implements zalreTec._abaZkKtoArtikelItem.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    ''' <summary>
    ''' Read-only; SetId2 is the only member in this class that passes a new value for it on.
    ''' </summary>
    Public ReadOnly Property lZusatzkostenKontoID() As Integer Implements zalreTec._abaZkKtoArtikelItem.lZusatzkostenKontoID
        Get
            Return _realObject.ZusatzkostenKontoId
        End Get
    End Property

    Public Property sArtikelnummer() As String Implements zalreTec._abaZkKtoArtikelItem.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
        Set(ByVal Value As String)
            ' Every string setter in this class sends the incoming value through
            ' COMInteropHelper.HandleString first and then stores Value. Keep that order for new
            ' string properties.
            COMInteropHelper.HandleString(Value)
            _realObject.Artikelnummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. The key comes from the entity and cannot be set through this wrapper.
    ''' </summary>
    Public ReadOnly Property sCollectionKey() As String Implements zalreTec._abaZkKtoArtikelItem.sCollectionKey
        Get
            Return _realObject.CollectionKey
        End Get
    End Property

    Public Sub SetId(newId As Integer) Implements zalreTec._abaZkKtoArtikelItem.SetId
        _realObject.SetId(newId)
    End Sub

    ''' <summary>
    ''' COM interfaces cannot carry overloads, so the entity's two-argument SetId is published under
    ''' the separate name SetId2.
    ''' </summary>
    Public Sub SetId2(newId As Integer, newZusatzkostenKontoId As Integer) Implements zalreTec._abaZkKtoArtikelItem.SetId2
        _realObject.SetId(newId, newZusatzkostenKontoId)
    End Sub

    Public Property sMemo() As String Implements zalreTec._abaZkKtoArtikelItem.sMemo
        Get
            Return _realObject.Memo
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Memo = Value
        End Set
    End Property

    Public Property sSachkonto() As String Implements zalreTec._abaZkKtoArtikelItem.sSachkonto
        Get
            Return _realObject.Sachkonto
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Sachkonto = Value
        End Set
    End Property

    Public Property sGegenkonto() As String Implements zalreTec._abaZkKtoArtikelItem.sGegenkonto
        Get
            Return _realObject.Gegenkonto
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Gegenkonto = Value
        End Set
    End Property

    Public Property sKostenart() As String Implements zalreTec._abaZkKtoArtikelItem.sKostenart
        Get
            Return _realObject.Kostenart
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Kostenart = Value
        End Set
    End Property

    Public Property sKreditor() As String Implements zalreTec._abaZkKtoArtikelItem.sKreditor
        Get
            Return _realObject.Kreditor
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Kreditor = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; returns the entity's Mandant as a Short.
    ''' </summary>
    Public ReadOnly Property nMandantId() As Short Implements zalreTec._abaZkKtoArtikelItem.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property
#End Region

End Class
