' Wraps, for COM clients, an entity that pairs a ZusatzkostenBereichId with a Versandart under an
' Integer Id. Each property goes straight through to the entity. The Id is read-only and set only
' by SetId. The Mandant number is read from the entity's Mandant member. The Versandarten provider
' is not among these files, so how the wrappers are loaded and saved is not shown.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' Keep ProgId zalreTec.abaZkBerVersArtItem and the Guid unchanged so existing COM registrations
''' still resolve.
''' </summary>
<ProgId("zalreTec.abaZkBerVersArtItem"), ClassInterface(ClassInterfaceType.None), Guid("3656fcae-8150-42da-adc2-4a0167b124a5"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._abaZkBerVersArtItem))> _
Public Class ZusatzkostenBereicheVersandartenItem
    Inherits Object
    Implements zalreTec.abaZkBerVersArtItem

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheVersandartenItem

    ''' <summary>
    ''' Creation from COM gives the wrapper a new empty entity, so property access is valid
    ''' immediately.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        _realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheVersandartenItem()
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheVersandartenItem)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheVersandartenItem
        Return _realObject
    End Function


    Public Property bDirty As Boolean Implements abaZkBerVersArtItem.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(value As Boolean)
            _realObject.Dirty = value
        End Set
    End Property

    Public Sub Dispose() Implements abaZkBerVersArtItem.Dispose
        _realObject.Dispose()
    End Sub

    Public Sub Initialize(ByVal nMandantId As Short) Implements abaZkBerVersArtItem.Initialize
        _realObject.Initialize(nMandantId)
    End Sub

    ''' <summary>
    ''' lID has no setter on the COM side; changing the Id goes through SetId.
    ''' </summary>
    Public ReadOnly Property lID As Integer Implements abaZkBerVersArtItem.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    ''' <summary>
    ''' Hands newId unchanged to the entity's SetId, and lID returns it afterwards.
    ''' </summary>
    Public Sub SetId(newId As Integer) Implements abaZkBerVersArtItem.SetId
        _realObject.SetId(newId)
    End Sub

    Public Property lZusatzkostenBereichID As Integer Implements abaZkBerVersArtItem.lZusatzkostenBereichID
        Get
            Return _realObject.ZusatzkostenBereichId
        End Get
        Set(value As Integer)
            _realObject.ZusatzkostenBereichId = value
        End Set
    End Property

    Public Property sVersandart As String Implements abaZkBerVersArtItem.sVersandart
        Get
            Return _realObject.Versandart
        End Get
        Set(value As String)
            ' HandleString precedes the assignment, matching the other string setters in these
            ' wrappers.
            COMInteropHelper.HandleString(value)
            _realObject.Versandart = value
        End Set
    End Property

    Public ReadOnly Property nMandantId As Short Implements abaZkBerVersArtItem.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property

End Class
