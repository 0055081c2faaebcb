' Exposes a Zusatzkosten Bereich entity to COM clients by wrapping one
' NSEntit.ZusatzkostenBereichItem and forwarding every interface member to it. The wrapper keeps
' no state of its own, so each property read or write lands directly on the wrapped entity, and
' any other wrapper around the same entity sees the change. String setters first hand the incoming
' value to COMInteropHelper.HandleString and then store it. ZusatzkostenBereichItemDataprovider
' builds instances of this class around loaded entities and unwraps them again through
' GetRealObject when saving.
Imports System
Imports CoreITools = Sagede.Core.Tools
Imports NSEntit = belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports System.Runtime.InteropServices


''' <summary>
''' ClassInterfaceType.None suppresses the generated class interface, so COM clients see
''' _abaZkBereichItem as the default interface, registered under the fixed Guid and ProgId.
''' </summary>
<ClassInterface(ClassInterfaceType.None), Guid("f571a97a-8057-47b6-8786-2bb8692af485"), ProgId("zalreTec.abaZkBereichItem"), ComDefaultInterface(GetType(zalreTec._abaZkBereichItem))> _
Public Class ZusatzkostenBereichItem
    Implements zalreTec.abaZkBereichItem


#Region "Fields"

    Private _realObject As NSEntit.ZusatzkostenBereichItem

#End Region


#Region "Constructor"

    ''' <summary>
    ''' COM creation needs this parameterless constructor; it gives the wrapper its own new entity.
    ''' </summary>
    Public Sub New()
        _realObject = New NSEntit.ZusatzkostenBereichItem()
    End Sub

    ''' <summary>
    ''' Stores the reference itself, so changes made through this wrapper modify the caller's
    ''' entity.
    ''' </summary>
    Public Sub New(ByVal realObject As NSEntit.ZusatzkostenBereichItem)
        _realObject = realObject
    End Sub

#End Region


#Region "Public properties"

    ''' <summary>
    ''' Lets other wrappers in this assembly reach the entity; SaveItem in the data provider depends
    ''' on it.
    ''' </summary>
    Public Function GetRealObject() As NSEntit.ZusatzkostenBereichItem
        Return _realObject
    End Function

#End Region


#Region "zalreTec.abaZkBereichItem Member"

    Public Property bAktiv As Boolean Implements zalreTec.abaZkBereichItem.bAktiv
        Get
            Return Me._realObject.Aktiv
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.Aktiv = Value
        End Set
    End Property

    Public Property bDirty As Boolean Implements zalreTec.abaZkBereichItem.bDirty
        Get
            Return Me._realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.Dirty = Value
        End Set
    End Property

    Public Sub Dispose() Implements zalreTec.abaZkBereichItem.Dispose
        Me._realObject.Dispose()
    End Sub

    Public Sub Initialize(ByVal nMandantId As Short) Implements zalreTec.abaZkBereichItem.Initialize
        Me._realObject.Initialize(nMandantId)
    End Sub

    ''' <summary>
    ''' lID is read-only here, so SetId is the only way for a COM client to change the identifier.
    ''' </summary>
    Public ReadOnly Property lID As Integer Implements zalreTec.abaZkBereichItem.lID
        Get
            Return Me._realObject.Id
        End Get
    End Property

    Public Sub SetId(ByVal newId As Integer) Implements zalreTec.abaZkBereichItem.SetId
        Me._realObject.SetId(newId)
    End Sub

    Public Property sMemo() As String Implements zalreTec.abaZkBereichItem.sMemo
        Get
            Return Me._realObject.Memo
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.Memo = Value
        End Set
    End Property

    Public Property sBereich() As String Implements zalreTec.abaZkBereichItem.sBereich
        Get
            Return Me._realObject.Bereich
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.Bereich = Value
        End Set
    End Property

    Public Property sBezeichnung() As String Implements zalreTec.abaZkBereichItem.sBezeichnung
        Get
            Return Me._realObject.Bezeichnung
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.Bezeichnung = Value
        End Set
    End Property

    ''' <summary>
    ''' nMandantId has no setter; the only Mandant value this wrapper passes to the entity is the
    ''' argument of Initialize.
    ''' </summary>
    Public ReadOnly Property nMandantId As Short Implements zalreTec.abaZkBereichItem.nMandantId
        Get
            Return Me._realObject.Mandant
        End Get
    End Property

#End Region

End Class
