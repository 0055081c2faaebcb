' Wraps, for COM clients, an entity that pairs a ZusatzkostenBereichId with a Lieferbedingung
' under an Integer Id. Reads and writes go straight to the entity. The Id can only be changed
' through SetId. The Mandant number is exposed read-only from the entity's Mandant member.
' ZusatzkostenBereicheLieferbedingungenItemDataprovider creates these wrappers when loading and
' unwraps them when saving.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' Registered clients depend on ProgId zalreTec.abaZkBerLiefBedItem and this Guid staying the same.
''' </summary>
<ProgId("zalreTec.abaZkBerLiefBedItem"), ClassInterface(ClassInterfaceType.None), Guid("1d63d0ec-c9dc-4b59-9b40-553a1de09016"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._abaZkBerLiefBedItem))> _
Public Class ZusatzkostenBereicheLieferbedingungenItem
    Inherits Object
    Implements zalreTec.abaZkBerLiefBedItem

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheLieferbedingungenItem

    ''' <summary>
    ''' Objects created by COM get an empty entity here, so their properties work before any load.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        _realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheLieferbedingungenItem()
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheLieferbedingungenItem)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheLieferbedingungenItem
        Return _realObject
    End Function


    Public Property bDirty As Boolean Implements abaZkBerLiefBedItem.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(value As Boolean)
            _realObject.Dirty = value
        End Set
    End Property

    Public Sub Dispose() Implements abaZkBerLiefBedItem.Dispose
        _realObject.Dispose()
    End Sub

    Public Sub Initialize(ByVal nMandantId As Short) Implements abaZkBerLiefBedItem.Initialize
        _realObject.Initialize(nMandantId)
    End Sub

    ''' <summary>
    ''' There is no setter, so assigning lID from COM is not possible; use SetId.
    ''' </summary>
    Public ReadOnly Property lID As Integer Implements abaZkBerLiefBedItem.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    ''' <summary>
    ''' Passes newId through to the entity, and lID reads it back. The provider's LoadItem and
    ''' DeleteItem address rows by an Integer id of the same kind.
    ''' </summary>
    Public Sub SetId(newId As Integer) Implements abaZkBerLiefBedItem.SetId
        _realObject.SetId(newId)
    End Sub

    Public Property lZusatzkostenBereichID As Integer Implements abaZkBerLiefBedItem.lZusatzkostenBereichID
        Get
            Return _realObject.ZusatzkostenBereichId
        End Get
        Set(value As Integer)
            _realObject.ZusatzkostenBereichId = value
        End Set
    End Property

    Public Property sLieferbedingung As String Implements abaZkBerLiefBedItem.sLieferbedingung
        Get
            Return _realObject.Lieferbedingung
        End Get
        Set(value As String)
            ' The string goes through HandleString first, like every string setter in these
            ' wrappers.
            COMInteropHelper.HandleString(value)
            _realObject.Lieferbedingung = value
        End Set
    End Property

    Public ReadOnly Property nMandantId As Short Implements abaZkBerLiefBedItem.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property

End Class
