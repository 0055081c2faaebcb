' Wraps a ZusatzkostenKontoItem entity for COM. Every interface member reads or writes the entity
' kept in _realObject, and the wrapper adds no logic of its own. ZusatzkostenKontoItemDataprovider
' builds instances of this class on load and unwraps them through GetRealObject on save.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten
Imports Sagede.Core.Tools

''' <summary>
''' ClassInterfaceType.None limits COM callers to the zalreTec interfaces, with _abaZkKtoItem as the
''' default. GetRealObject is visible to .NET code only.
''' </summary>
<Guid("4a3fbe58-8151-483f-ae1a-065988381da2"), ProgId("zalreTec.abaZkKtoItem"), ComDefaultInterface(GetType(zalreTec._abaZkKtoItem)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKontoItem
    Implements zalreTec.abaZkKtoItem

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' Every member dereferences this field, so an instance built with Nothing fails on its first
    ''' call.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenKontoItem

    ''' <summary>
    ''' COM creation needs this parameterless constructor. It starts the wrapper with a new entity.
    ''' </summary>
    Public Sub New()
        _realObject = New Entities.ZusatzkostenKontoItem
    End Sub

    ''' <summary>
    ''' Stores a loaded entity unchanged; LoadKontoItem in the data provider uses it.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenKontoItem)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As Entities.ZusatzkostenKontoItem
        ' SaveKontoItem calls this after casting the COM interface back to this class.
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    Public Property bAktiv() As Boolean Implements zalreTec._abaZkKtoItem.bAktiv
        Get
            Return _realObject.Aktiv
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Aktiv = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed through in both directions; the wrapper never changes the flag on its own.
    ''' </summary>
    Public Property bDirty() As Boolean Implements zalreTec._abaZkKtoItem.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            _realObject.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' The reference to the disposed entity stays in _realObject afterwards.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec._abaZkKtoItem.Dispose
        _realObject.Dispose()
    End Sub

    ''' <summary>
    ''' The Mandant number goes to the entity. nMandantId later reads the entity's Mandant, which
    ''' has no setter in this class.
    ''' </summary>
    Public Sub Initialize(nMandantId As Short) Implements zalreTec._abaZkKtoItem.Initialize
        _realObject.Initialize(nMandantId)
    End Sub

    ''' <summary>
    ''' Read-only for COM. SetId is the only way to change the id from here.
    ''' </summary>
    Public ReadOnly Property lID() As Integer Implements zalreTec._abaZkKtoItem.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    Public Sub SetId(newId As Integer) Implements zalreTec._abaZkKtoItem.SetId
        _realObject.SetId(newId)
    End Sub

    Public Property sMemo() As String Implements zalreTec._abaZkKtoItem.sMemo
        Get
            Return _realObject.Memo
        End Get
        Set(ByVal Value As String)
            ' Every string setter here runs the value through COMInteropHelper.HandleString before
            ' it is stored, and sKto and sKtoGruppe follow the same pattern.
            COMInteropHelper.HandleString(Value)
            _realObject.Memo = Value
        End Set
    End Property

    Public Property sKto() As String Implements zalreTec._abaZkKtoItem.sKto
        Get
            Return _realObject.Kto
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Kto = Value
        End Set
    End Property

    Public Property sKtoGruppe() As String Implements zalreTec._abaZkKtoItem.sKtoGruppe
        Get
            Return _realObject.KtoGruppe
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KtoGruppe = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; returns the entity's Mandant.
    ''' </summary>
    Public ReadOnly Property nMandantId() As Short Implements zalreTec._abaZkKtoItem.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property
#End Region

End Class
