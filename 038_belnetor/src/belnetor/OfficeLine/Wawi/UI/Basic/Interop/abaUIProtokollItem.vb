' Presents one protocol entry to COM callers by forwarding to a wrapped UiProtokollItem: its ID,
' message type, parent protocol, keys, message text and source. abaUIProtokoll creates these
' wrappers around the items returned by its AddError, AddInfo, AddWarning, AddItem and item
' lookups, one new wrapper per call. Message types cross the boundary by a numeric cast between
' drareLia.UITraceLevel and TraceLevel. String inputs pass through HandleString before they are
' stored. Initialize ties the item to a Mandant, and Save is forwarded as it is.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Shared
Imports Sagede.Core.Tools
Imports belnetor.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' Einzelne Meldung im Formatierungsprotokoll
    ''' </summary>
    <ProgId("drareLia.abaUIProtokollItem")>
    <ComDefaultInterface(GetType(drareLia._abaUIProtokollItem))>
    <Guid("99200aec-e278-4ef0-b70b-508b19eae180")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIProtokollItem
        Implements drareLia.abaUIProtokollItem

#Region " Interne Variablen und Properties "

        ''' <summary>
        ''' Every property reads or writes this object, and GetRealObject lets abaUIProtokoll and
        ''' other wrappers reach it.
        ''' </summary>
        Private _realObject As UiProtokollItem

        Public Sub New()
            _realObject = New UiProtokollItem
        End Sub

        ''' <summary>
        ''' Stores the given reference, so edits through this wrapper act on the same
        ''' UiProtokollItem the caller passed in.
        ''' </summary>
        Public Sub New(ByVal realObject As UiProtokollItem)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As UiProtokollItem
            Return _realObject
        End Function

#End Region

#Region " Public Functions "

        ''' <summary>
        ''' Erzeugt einen neuen Meldungseintrag im Protokoll ohne in DB zu speichern.
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        Public Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant) Implements drareLia.abaUIProtokollItem.Initialize
            ' oMan must be the interop Mandant class, or the CType throws InvalidCastException.
            Call _realObject.Initialize(CType(oMan, Mandant).GetRealObject)
        End Sub

        ''' <summary>
        ''' Speichert das Formatierungsprotokoll in die Datenbank
        ''' </summary>
        ''' <returns>Bei Erfolg True.</returns>
        Function bSave() As Boolean Implements drareLia.abaUIProtokollItem.bSave
            Return _realObject.Save()
        End Function

#End Region

#Region " Properties "

        ''' <summary>
        ''' Liefert die ID des Eintrags zurück
        ''' </summary>
        ReadOnly Property lID() As Integer Implements drareLia.abaUIProtokollItem.lID
            Get
                Return _realObject.Id
            End Get
        End Property

        ''' <summary>
        ''' Setzt/liefert den Meldungstyp
        ''' </summary>
        Property lMeldungsTyp() As drareLia.UITraceLevel Implements drareLia.abaUIProtokollItem.lMeldungsTyp
            Get
                ' An enum-to-enum CType keeps the numeric value, so UITraceLevel and TraceLevel
                ' members correspond only where their numbers are equal, and an undefined number
                ' passes through unchecked.
                Return CType(_realObject.MeldungsTyp, drareLia.UITraceLevel)
            End Get
            Set(ByVal Value As drareLia.UITraceLevel)
                _realObject.MeldungsTyp = CType(Value, TraceLevel)
            End Set
        End Property

        ''' <summary>
        ''' Setzt/liefert die Parent-Collection
        ''' </summary>
        Property oParent() As drareLia.abaUIProtokoll Implements drareLia.abaUIProtokollItem.oParent
            Get
                ' A new wrapper is built on every read, even when Parent is Nothing. Such a
                ' wrapper is not Nothing to COM, and its Count reports 0, because GetRealList puts
                ' a new empty UiProtokoll in the missing object's place.
                Return New abaUIProtokoll(_realObject.Parent)
            End Get
            Set(ByVal value As drareLia.abaUIProtokoll)
                ' Value must be an abaUIProtokoll from this assembly. Nothing clears the parent.
                If value Is Nothing Then
                    _realObject.Parent = Nothing
                Else
                    _realObject.Parent = CType(value, abaUIProtokoll).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Setzt/liefert CollectionKey des ProtokollItems.
        ''' </summary>
        Property sCollectionKey() As String Implements drareLia.abaUIProtokollItem.sCollectionKey
            Get
                ' CollectionKey and Key are separate members of the wrapped item, and this
                ' property touches only CollectionKey.
                Return _realObject.CollectionKey
            End Get
            Set(ByVal Value As String)
                ' Like every string setter in this class, the value passes through HandleString
                ' before it is stored.
                Call COMInteropHelper.HandleString(Value)

                _realObject.CollectionKey = Value
            End Set
        End Property

        ''' <summary>
        ''' Setzt/liefert den Key des Eintrags
        ''' </summary>
        Property sKey() As String Implements drareLia.abaUIProtokollItem.sKey
            Get
                Return _realObject.Key
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.Key = Value
            End Set
        End Property

        ''' <summary>
        ''' Setzt/liefert die Meldung
        ''' </summary>
        Property sMeldung() As String Implements drareLia.abaUIProtokollItem.sMeldung
            Get
                Return _realObject.Meldung
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.Meldung = Value
            End Set
        End Property

        ''' <summary>
        ''' Setzt/liefert die Quelle (Import/Export-Code)
        ''' </summary>
        Property sSource() As String Implements drareLia.abaUIProtokollItem.sSource
            Get
                Return _realObject.Source
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.Source = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
