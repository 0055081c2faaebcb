' Wraps a ZusatzkostenKreditorZonenPlzItem entity for COM. Each property and method forwards to
' the entity kept in _realObject, and the wrapper holds no further state.
' ZusatzkostenKreditorZonenPlzItemDataprovider creates these wrappers when loading and unwraps
' them through GetRealObject when saving.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten
Imports Sagede.Core.Tools

<Guid("d6c88494-83fb-40be-b12d-cc8214431405"), ProgId("zalreTec.abaZkKredZonenPlzItm"), ComDefaultInterface(GetType(zalreTec._abaZkKredZonenPlzItm)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKreditorZonenPlzItem
    Implements zalreTec.abaZkKredZonenPlzItm

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' Every member dereferences this field, so a wrapper built around Nothing fails on its first
    ''' call.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenKreditorZonenPlzItem

    ''' <summary>
    ''' COM activation needs this parameterless constructor. It starts with a new entity.
    ''' </summary>
    Public Sub New()
        _realObject = New Entities.ZusatzkostenKreditorZonenPlzItem
    End Sub

    ''' <summary>
    ''' Stores a loaded entity unchanged; the data provider's LoadItem uses this constructor.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenKreditorZonenPlzItem)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As Entities.ZusatzkostenKreditorZonenPlzItem
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    ''' <summary>
    ''' Read and written straight through. The wrapper never changes the flag by itself.
    ''' </summary>
    Public Property bDirty() As Boolean Implements zalreTec._abaZkKredZonenPlzItm.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' The wrapper keeps its reference to the disposed entity afterwards.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec._abaZkKredZonenPlzItm.Dispose

        _realObject.Dispose()

    End Sub

    ''' <summary>
    ''' Hands the Mandant number to the entity. nMandantId reads it back from the entity's Mandant,
    ''' which has no setter here.
    ''' </summary>
    Public Sub Initialize(ByVal nMandantId As Short) Implements zalreTec._abaZkKredZonenPlzItm.Initialize

        _realObject.Initialize(nMandantId)

    End Sub

    ''' <summary>
    ''' Read-only for COM; SetId is the only way to change it from here.
    ''' </summary>
    Public ReadOnly Property lID() As Integer Implements zalreTec._abaZkKredZonenPlzItm.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    Public Sub SetId(newId As Integer) Implements zalreTec._abaZkKredZonenPlzItm.SetId
        _realObject.SetId(newId)
    End Sub

    ''' <summary>
    ''' Stored as a plain Integer. The wrapper does not check that a zone with this id exists.
    ''' </summary>
    Public Property lZonenID() As Integer Implements zalreTec._abaZkKredZonenPlzItm.lZonenID
        Get
            Return _realObject.ZonenId
        End Get
        Set(ByVal Value As Integer)
            _realObject.ZonenId = Value
        End Set
    End Property

    Public Property sLand() As String Implements zalreTec._abaZkKredZonenPlzItm.sLand
        Get
            Return _realObject.Land
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Land = Value
        End Set
    End Property

    ''' <summary>
    ''' Every string setter in this class passes the value through COMInteropHelper.HandleString
    ''' first. The wrapper neither compares sPlzVon with sPlzBis nor checks their format, so any
    ''' ordering rule lies outside this class.
    ''' </summary>
    Public Property sPlzVon() As String Implements zalreTec._abaZkKredZonenPlzItm.sPlzVon
        Get
            Return _realObject.PlzVon
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.PlzVon = Value
        End Set
    End Property

    Public Property sPlzBis() As String Implements zalreTec._abaZkKredZonenPlzItm.sPlzBis
        Get
            Return _realObject.PlzBis
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.PlzBis = Value
        End Set
    End Property

    Public Property sMemo() As String Implements zalreTec._abaZkKredZonenPlzItm.sMemo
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
    Public ReadOnly Property nMandantId() As Short Implements zalreTec._abaZkKredZonenPlzItm.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property
#End Region

End Class
