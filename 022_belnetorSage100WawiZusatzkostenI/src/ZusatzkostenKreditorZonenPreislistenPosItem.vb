' Wraps a ZusatzkostenKreditorZonenPreislistenPosItem entity for COM. Each interface member
' forwards to the entity kept in _realObject, so the wrapper holds no state of its own. Code
' elsewhere can reach the entity through GetRealObject.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten
Imports Sagede.Core.Tools

''' <summary>
''' ClassInterfaceType.None makes COM see only the zalreTec interfaces, with _abaZkKredZnPrLPosItm
''' as the default. GetRealObject and the constructor that takes an entity are for .NET callers
''' only.
''' </summary>
<Guid("83ca43e3-337d-4b82-bd44-98506232f806"), ProgId("zalreTec.abaZkKredZnPrLPosItm"), ComDefaultInterface(GetType(zalreTec._abaZkKredZnPrLPosItm)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKreditorZonenPreislistenPosItem
    Implements zalreTec.abaZkKredZnPrLPosItm

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' Every member dereferences this field, so a wrapper around Nothing fails on its first call.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenKreditorZonenPreislistenPosItem

    ''' <summary>
    ''' COM creation requires this parameterless constructor. It gives the wrapper a new entity.
    ''' </summary>
    Public Sub New()
        _realObject = New Entities.ZusatzkostenKreditorZonenPreislistenPosItem
    End Sub

    ''' <summary>
    ''' Stores the given entity unchanged, without any check.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenKreditorZonenPreislistenPosItem)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As Entities.ZusatzkostenKreditorZonenPreislistenPosItem
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"
    ''' <summary>
    ''' Passed through in both directions; the wrapper never changes the flag by itself.
    ''' </summary>
    Public Property bDirty() As Boolean Implements zalreTec._abaZkKredZnPrLPosItm.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' _realObject still refers to the disposed entity afterwards.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec._abaZkKredZnPrLPosItm.Dispose

        _realObject.Dispose()

    End Sub

    ''' <summary>
    ''' Hands the Mandant number to the entity. nMandantId reads it back from the entity's Mandant,
    ''' which has no setter in this class.
    ''' </summary>
    Public Sub Initialize(ByVal nMandantId As Short) Implements zalreTec._abaZkKredZnPrLPosItm.Initialize

        _realObject.Initialize(nMandantId)

    End Sub

    ''' <summary>
    ''' Read-only for COM; SetId is the only way to change it from here.
    ''' </summary>
    Public ReadOnly Property lID() As Integer Implements zalreTec._abaZkKredZnPrLPosItm.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    Public Sub SetId(newId As Integer) Implements zalreTec._abaZkKredZnPrLPosItm.SetId
        _realObject.SetId(newId)
    End Sub

    ''' <summary>
    ''' Kept as a plain Integer. The wrapper does not check that the referenced Preisliste exists.
    ''' </summary>
    Public Property lPreislistenID() As Integer Implements zalreTec._abaZkKredZnPrLPosItm.lPreislistenID
        Get
            Return _realObject.PreislistenId
        End Get
        Set(ByVal Value As Integer)
            _realObject.PreislistenId = Value
        End Set
    End Property

    Public Property sKostenart() As String Implements zalreTec._abaZkKredZnPrLPosItm.sKostenart
        Get
            Return _realObject.Kostenart
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Kostenart = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given: no rounding, sign check or ordering against other positions happens in this
    ''' class.
    ''' </summary>
    Public Property cAbMenge() As Decimal Implements zalreTec._abaZkKredZnPrLPosItm.cAbMenge
        Get
            Return _realObject.AbMenge
        End Get
        Set(ByVal Value As Decimal)
            _realObject.AbMenge = Value
        End Set
    End Property

    ''' <summary>
    ''' Written straight into the entity with no rounding or range check.
    ''' </summary>
    Public Property cEinzelpreis() As Decimal Implements zalreTec._abaZkKredZnPrLPosItm.cEinzelpreis
        Get
            Return _realObject.Einzelpreis
        End Get
        Set(ByVal Value As Decimal)
            _realObject.Einzelpreis = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; returns the entity's Mandant.
    ''' </summary>
    Public ReadOnly Property nMandantId() As Short Implements zalreTec._abaZkKredZnPrLPosItm.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property
#End Region

End Class
