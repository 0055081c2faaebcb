' Wraps a ZusatzkostenKreditorZonenPreislistenItem entity for COM. Every property and method
' forwards to the entity held in _realObject, with no logic added.
' ZusatzkostenKreditorZonenPreislistenItemDataprovider creates these wrappers on load and unwraps
' them through GetRealObject on save. Saving is therefore limited to instances of this class.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten
Imports Sagede.Core.Tools

''' <summary>
''' ClassInterfaceType.None shows COM only the zalreTec interfaces, with _abaZkKredZonenPrLItm as
''' the default. GetRealObject is for .NET callers only.
''' </summary>
<Guid("78c86e3a-3d6c-4693-b03c-2b729a0c772d"), ProgId("zalreTec.abaZkKredZonenPrLItm"), ComDefaultInterface(GetType(zalreTec._abaZkKredZonenPrLItm)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKreditorZonenPreislistenItem
    Implements zalreTec.abaZkKredZonenPrLItm

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' Every member dereferences this field, so it must not be Nothing.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenKreditorZonenPreislistenItem

    ''' <summary>
    ''' The parameterless constructor that COM creation needs gives the wrapper a new entity.
    ''' </summary>
    Public Sub New()
        _realObject = New Entities.ZusatzkostenKreditorZonenPreislistenItem
    End Sub

    ''' <summary>
    ''' Keeps the given entity as it is; LoadItem in the data provider wraps loaded records through
    ''' this constructor.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenKreditorZonenPreislistenItem)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As Entities.ZusatzkostenKreditorZonenPreislistenItem
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"
    ''' <summary>
    ''' Passed through unchanged; the wrapper itself never sets or clears the flag.
    ''' </summary>
    Public Property bDirty() As Boolean Implements zalreTec._abaZkKredZonenPrLItm.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' After this call _realObject still refers to the disposed entity.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec._abaZkKredZonenPrLItm.Dispose

        _realObject.Dispose()

    End Sub

    ''' <summary>
    ''' Passes the Mandant number to the entity. nMandantId reads the entity's Mandant, which this
    ''' class cannot set.
    ''' </summary>
    Public Sub Initialize(ByVal nMandantId As Short) Implements zalreTec._abaZkKredZonenPrLItm.Initialize

        _realObject.Initialize(nMandantId)

    End Sub

    ''' <summary>
    ''' Read-only for COM; only SetId changes it from here.
    ''' </summary>
    Public ReadOnly Property lID() As Integer Implements zalreTec._abaZkKredZonenPrLItm.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    Public Sub SetId(newId As Integer) Implements zalreTec._abaZkKredZonenPrLItm.SetId
        _realObject.SetId(newId)
    End Sub

    ''' <summary>
    ''' Stored as a plain Integer. The wrapper does not check that a matching zone exists.
    ''' </summary>
    Public Property lZonenID() As Integer Implements zalreTec._abaZkKredZonenPrLItm.lZonenID
        Get
            Return _realObject.ZonenId
        End Get
        Set(ByVal Value As Integer)
            _realObject.ZonenId = Value
        End Set
    End Property

    Public Property sBezeichnung() As String Implements zalreTec._abaZkKredZonenPrLItm.sBezeichnung
        Get
            Return _realObject.Bezeichnung
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Bezeichnung = Value
        End Set
    End Property

    Public Property sGruppe() As String Implements zalreTec._abaZkKredZonenPrLItm.sGruppe
        Get
            Return _realObject.Gruppe
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Gruppe = Value
        End Set
    End Property

    ''' <summary>
    ''' Written straight into the entity without a range check.
    ''' </summary>
    Public Property dtGueltigVon() As Date Implements zalreTec._abaZkKredZonenPrLItm.dtGueltigVon
        Get
            Return _realObject.GueltigVon
        End Get
        Set(ByVal Value As Date)
            _realObject.GueltigVon = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, while nPreiseinheit below can be set. Writing nPreiseinheit through this wrapper
    ''' does nothing to lPreisquotient here, so any link between the two lies with the entity.
    ''' </summary>
    Public ReadOnly Property lPreisquotient() As Integer Implements zalreTec._abaZkKredZonenPrLItm.lPreisquotient
        Get
            Return _realObject.Preisquotient
        End Get
    End Property

    ''' <summary>
    ''' Stored as given; the wrapper applies no range check to the Short.
    ''' </summary>
    Public Property nPreiseinheit() As Short Implements zalreTec._abaZkKredZonenPrLItm.nPreiseinheit
        Get
            Return _realObject.Preiseinheit
        End Get
        Set(ByVal Value As Short)
            _realObject.Preiseinheit = Value
        End Set
    End Property

    Public Property sMemo() As String Implements zalreTec._abaZkKredZonenPrLItm.sMemo
        Get
            Return _realObject.Memo
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Memo = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; returns the entity's Mandant.
    ''' </summary>
    Public ReadOnly Property nMandantId() As Short Implements zalreTec._abaZkKredZonenPrLItm.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property
#End Region

End Class
