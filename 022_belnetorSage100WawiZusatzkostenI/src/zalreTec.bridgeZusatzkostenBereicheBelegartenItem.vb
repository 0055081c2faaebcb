' Wraps, for COM clients, an entity that pairs a ZusatzkostenBereichId with a Belegkennzeichen
' under an Integer Id. Properties read and write the entity directly. lID is read-only and changes
' only through SetId. nMandantId comes from the entity's Mandant member.
' ZusatzkostenBereicheBelegartenItemDataprovider builds these wrappers on load and unwraps them on
' save.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' ProgId zalreTec.abaZkBerBelegartItem and the Guid must stay stable for registered COM clients.
''' </summary>
<ProgId("zalreTec.abaZkBerBelegartItem"), ClassInterface(ClassInterfaceType.None), Guid("36265916-778e-4ef1-9348-94a64fe8fede"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._abaZkBerBelegartItem))> _
Public Class ZusatzkostenBereicheBelegartenItem
    Inherits Object
    Implements zalreTec.abaZkBerBelegartItem

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheBelegartenItem

    ''' <summary>
    ''' The COM creation path creates a fresh, empty entity, so the properties can be used before
    ''' anything is loaded.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        _realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheBelegartenItem()
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheBelegartenItem)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenBereicheBelegartenItem
        Return _realObject
    End Function


    Public Property bDirty As Boolean Implements abaZkBerBelegartItem.bDirty
        Get
            Return _realObject.Dirty
        End Get
        Set(value As Boolean)
            _realObject.Dirty = value
        End Set
    End Property

    Public Sub Dispose() Implements abaZkBerBelegartItem.Dispose
        _realObject.Dispose()
    End Sub

    Public Sub Initialize(ByVal nMandantId As Short) Implements abaZkBerBelegartItem.Initialize
        _realObject.Initialize(nMandantId)
    End Sub

    ''' <summary>
    ''' Read-only, so COM code cannot assign lID as a property; SetId is the way to change it.
    ''' </summary>
    Public ReadOnly Property lID As Integer Implements abaZkBerBelegartItem.lID
        Get
            Return _realObject.Id
        End Get
    End Property

    ''' <summary>
    ''' Forwards newId unchanged to the entity, and lID then reads it back. The data provider's
    ''' LoadItem and DeleteItem take the same kind of Integer id.
    ''' </summary>
    Public Sub SetId(newId As Integer) Implements abaZkBerBelegartItem.SetId
        _realObject.SetId(newId)
    End Sub

    Public Property lZusatzkostenBereichID As Integer Implements abaZkBerBelegartItem.lZusatzkostenBereichID
        Get
            Return _realObject.ZusatzkostenBereichId
        End Get
        Set(value As Integer)
            _realObject.ZusatzkostenBereichId = value
        End Set
    End Property

    Public Property sBelegkennzeichen As String Implements abaZkBerBelegartItem.sBelegkennzeichen
        Get
            Return _realObject.Belegkennzeichen
        End Get
        Set(value As String)
            ' HandleString runs before the value reaches the entity, as in the other wrappers'
            ' string setters.
            COMInteropHelper.HandleString(value)
            _realObject.Belegkennzeichen = value
        End Set
    End Property

    Public ReadOnly Property nMandantId As Short Implements abaZkBerBelegartItem.nMandantId
        Get
            Return _realObject.Mandant
        End Get
    End Property

End Class
