' Wraps one Zusatzkosten cost-type entity for COM clients. Every property reads or writes the
' matching member of the wrapped entity. A one-letter prefix follows the COM type: b Boolean, s
' String, l enum or Integer, n Short, c Decimal. String setters first pass the value through
' COMInteropHelper.HandleString. Instances come either from COM, which gets a fresh entity, or
' from ZusatzkostenArtItemDataprovider, which wraps a loaded entity and unwraps it again via
' GetRealObject when saving.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' Registered as zalreTec.abaZkArtItem with _abaZkArtItem as default interface. The Guid and ProgId
''' must stay stable for registered clients.
''' </summary>
<ProgId("zalreTec.abaZkArtItem"), ClassInterface(ClassInterfaceType.None), Guid("6de26b03-2dff-4bd9-ac7c-3432be74dc39"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._abaZkArtItem))> _
Public Class ZusatzkostenArtItem

    Inherits Object
    Implements zalreTec.abaZkArtItem

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenArtItem

    ''' <summary>
    ''' This is the COM creation path. Unlike the parameterless constructors of the helper bridges,
    ''' it creates an empty entity, so property access works straight away without a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        _realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenArtItem()
    End Sub

    ''' <summary>
    ''' The data provider uses this constructor to wrap entities it has loaded, so later property
    ''' writes go to that loaded entity.
    ''' </summary>
    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenArtItem)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenArtItem
        Return _realObject
    End Function

    Public Property bAktiv As Boolean Implements abaZkArtItem.bAktiv
        Get
            Return _realObject.Aktiv
        End Get
        Set(value As Boolean)
            _realObject.Aktiv = value
        End Set
    End Property

    ''' <summary>
    ''' Writable from COM, so a caller can set or clear the entity's Dirty flag directly.
    ''' </summary>
    Public Property bDirty As Boolean Implements abaZkArtItem.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(value As Boolean)
            _realObject.Dirty = value
        End Set
    End Property

    Public Property bMitRueckstellung As Boolean Implements zalreTec.abaZkArtItem.bMitRueckstellung
        Get
            Return _realObject.MitRueckstellung
        End Get
        Set(value As Boolean)
            _realObject.MitRueckstellung = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the entity's Dispose. The wrapper keeps its reference afterwards, so any later
    ''' call still reaches the disposed entity.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec.abaZkArtItem.Dispose
        _realObject.Dispose()
    End Sub

    ''' <summary>
    ''' The number goes to the entity unchanged. Initialize is the only member here that hands a
    ''' Mandant number to the entity; nMandantId below only reads one back.
    ''' </summary>
    Public Sub Initialize(ByVal nMandantId As Short) Implements zalreTec.abaZkArtItem.Initialize
        _realObject.Initialize(nMandantId)
    End Sub

    Public Property sKostenart As String Implements zalreTec.abaZkArtItem.sKostenart
        Get
            Return _realObject.Kostenart
        End Get
        Set(value As String)
            ' Every string setter in this class calls COMInteropHelper.HandleString before
            ' storing, so a new string property should follow the same step.
            COMInteropHelper.HandleString(value)
            _realObject.Kostenart = value
        End Set
    End Property

    Public Property sMemo As String Implements zalreTec.abaZkArtItem.sMemo
        Get
            Return _realObject.Memo
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Memo = value
        End Set
    End Property

    Public Property sBezeichnung As String Implements zalreTec.abaZkArtItem.sBezeichnung
        Get
            Return _realObject.Bezeichnung
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Bezeichnung = value
        End Set
    End Property

    ''' <summary>
    ''' A setter without a parameter list uses the implicit value. The zalreTec enum is assigned
    ''' straight to the entity's Preisfindung.
    ''' </summary>
    Public Property lPreisfindung As zalreTec.ZusatzkostenPreisfindung Implements zalreTec.abaZkArtItem.lPreisfindung
        Get
            Return _realObject.Preisfindung
        End Get
        Set
            _realObject.Preisfindung = value
        End Set
    End Property

    Public Property lZuordnungsart As zalreTec.ZusatzkostenZuordnungsarten Implements zalreTec.abaZkArtItem.lZuordnungsart
        Get
            Return _realObject.Zuordnungsart
        End Get
        Set
            _realObject.Zuordnungsart = value
        End Set
    End Property

    Public Property lUmlageverfahren As zalreTec.ZusatzkostenUmlageverfahren Implements zalreTec.abaZkArtItem.lUmlageverfahren
        Get
            Return _realObject.Umlageverfahren
        End Get
        Set
            _realObject.Umlageverfahren = value
        End Set
    End Property

    ''' <summary>
    ''' Short on the COM side, passed to Prioritaet as is.
    ''' </summary>
    Public Property nPrioritaet As Short Implements zalreTec.abaZkArtItem.nPrioritaet
        Get
            Return _realObject.Prioritaet
        End Get
        Set
            _realObject.Prioritaet = value
        End Set
    End Property

    ''' <summary>
    ''' The value is Decimal on both sides, so this wrapper passes MindestgewichtVE through without
    ''' rounding.
    ''' </summary>
    Public Property cMindestgewichtVE As Decimal Implements zalreTec.abaZkArtItem.cMindestgewichtVE
        Get
            Return _realObject.MindestgewichtVE
        End Get
        Set
            _realObject.MindestgewichtVE = value
        End Set
    End Property

    ''' <summary>
    ''' Shares its name and Integer type with lZusatzkostenBereichID on the Belegarten,
    ''' Lieferbedingungen and Versandarten item wrappers.
    ''' </summary>
    Public Property lZusatzkostenBereichID As Integer Implements zalreTec.abaZkArtItem.lZusatzkostenBereichID
        Get
            Return _realObject.ZusatzkostenBereichId
        End Get
        Set
            _realObject.ZusatzkostenBereichId = value
        End Set
    End Property

    Public Property sSachkonto As String Implements zalreTec.abaZkArtItem.sSachkonto
        Get
            Return _realObject.Sachkonto
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Sachkonto = value
        End Set
    End Property

    Public Property sGegenkonto As String Implements zalreTec.abaZkArtItem.sGegenkonto
        Get
            Return _realObject.Gegenkonto
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Gegenkonto = value
        End Set
    End Property

    Public Property sArtikelnummer As String Implements zalreTec.abaZkArtItem.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Artikelnummer = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only for COM. The value comes from the entity's MandantId and cannot be set through
    ''' this wrapper.
    ''' </summary>
    Public ReadOnly Property nMandantId As Short Implements zalreTec.abaZkArtItem.nMandantId
        Get
            Return _realObject.MandantId
        End Get
    End Property

    Public Property sRechnungskostenart As String Implements zalreTec.abaZkArtItem.sRechnungskostenart
        Get
            Return _realObject.Rechnungskostenart
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Rechnungskostenart = value
        End Set
    End Property
End Class
