' Wraps a ZusatzkostenKreditorZonenItem entity for COM, forwarding each property and method to the
' entity held in _realObject. The wrapper has no state of its own beyond that reference.
' ZusatzkostenKreditorZonenItemDataprovider creates it from loaded entities and unwraps it through
' GetRealObject when saving, so only instances of this class can be saved.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten
Imports Sagede.Core.Tools

''' <summary>
''' Because of ClassInterfaceType.None, COM sees only the zalreTec interfaces, with
''' _abaZkKredZonenItem as the default. GetRealObject and the constructor that takes an entity are
''' for .NET callers.
''' </summary>
<Guid("478c8117-7bb0-4b16-a40a-6e54d9717c41"), ProgId("zalreTec.abaZkKredZonenItem"), ComDefaultInterface(GetType(zalreTec._abaZkKredZonenItem)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKreditorZonenItem
    Implements zalreTec.abaZkKredZonenItem

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' Every member dereferences this field, so it must not be Nothing.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenKreditorZonenItem

    ''' <summary>
    ''' The public parameterless constructor lets COM create the object, and the wrapper gets a new
    ''' entity.
    ''' </summary>
    Public Sub New()
        _realObject = New Entities.ZusatzkostenKreditorZonenItem
    End Sub

    ''' <summary>
    ''' Keeps the given entity as it is; the data provider's LoadItem wraps loaded records this way.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenKreditorZonenItem)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As Entities.ZusatzkostenKreditorZonenItem
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"



    ''' <summary>
    ''' A pure pass-through; the wrapper itself never sets or clears the flag.
    ''' </summary>
    Public Property bDirty() As Boolean Implements zalreTec._abaZkKredZonenItem.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' _realObject keeps pointing at the disposed entity afterwards.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec._abaZkKredZonenItem.Dispose

        _realObject.Dispose()

    End Sub

    ''' <summary>
    ''' Hands the Mandant number to the entity. nMandantId reads the entity's Mandant, which has no
    ''' setter here.
    ''' </summary>
    Public Sub Initialize(ByVal nMandantId As Short) Implements zalreTec._abaZkKredZonenItem.Initialize

        _realObject.Initialize(nMandantId)

    End Sub

    ''' <summary>
    ''' Read-only for COM; changes go through SetId only.
    ''' </summary>
    Public ReadOnly Property lID() As Integer Implements zalreTec._abaZkKredZonenItem.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    Public Sub SetId(newId As Integer) Implements zalreTec._abaZkKredZonenItem.SetId
        _realObject.SetId(newId)
    End Sub

    Public Property sKreditor() As String Implements zalreTec._abaZkKredZonenItem.sKreditor
        Get
            Return _realObject.Kreditor
        End Get
        Set(ByVal Value As String)
            ' Every string setter in this class passes the value through
            ' COMInteropHelper.HandleString before storing it. sZone, sBezeichnung and sMemo
            ' repeat the pattern.
            COMInteropHelper.HandleString(Value)
            _realObject.Kreditor = Value
        End Set
    End Property

    Public Property sZone() As String Implements zalreTec._abaZkKredZonenItem.sZone
        Get
            Return _realObject.Zone
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Zone = Value
        End Set
    End Property

    Public Property sBezeichnung() As String Implements zalreTec._abaZkKredZonenItem.sBezeichnung
        Get
            Return _realObject.Bezeichnung
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Bezeichnung = Value
        End Set
    End Property

    Public Property sMemo() As String Implements zalreTec._abaZkKredZonenItem.sMemo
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
    Public ReadOnly Property nMandantId() As Short Implements zalreTec._abaZkKredZonenItem.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property
#End Region

End Class
