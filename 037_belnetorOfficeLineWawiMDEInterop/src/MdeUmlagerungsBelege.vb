' Exposes a warehouse transfer (Umlagerung) object of type MdeKommLagerUmlagerungsBelege to COM
' clients by forwarding every method and property to the wrapped _realObject. Interop arguments
' such as Mandant, AbfMessage and ErrorCollection are cast to the Sagede interop classes and
' unwrapped with GetRealObject on the way in. Engine objects going out are wrapped in new interop
' objects. Progress and status events from the wrapped object are caught through its WithEvents
' field and re-raised in the simpler shapes the COM event interface declares.
Imports Sagede.OfficeLine.Engine
Imports Sagede.Core.Tools
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None exposes only the declared belteBex interfaces to COM, and
''' ComSourceInterfaces publishes the event interface so COM clients can sink MeterInit, StatusInit
''' and the other events.
''' </summary>
<ProgId("belteBex.MdeUmlagerungsBelege"), _
 ComDefaultInterface(GetType(belteBex._MdeUmlagerungsBelege)), _
 ComSourceInterfaces(GetType(belteBex.__MdeUmlagerungsBelege)), _
 Guid("e6f5d8d9-26db-4801-8d7b-380b77ce043e"), _
 ClassInterface(ClassInterfaceType.None)> _
Public Class MdeUmlagerungsBelege
    Implements belteBex.MdeUmlagerungsBelege

#Region "Events"
#Region "neue Aufbereitung der Events ( 9.00 )"

    ''' <summary>
    ''' Carries the meter caption and the total step count, so a client can size its progress bar
    ''' before any MeterUpdate arrives.
    ''' </summary>
    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
    ''' <summary>
    ''' Exists to satisfy the COM event interface member; the handlers below raise the public
    ''' MeterInit instead.
    ''' </summary>
    Private Event MeterInit1 As belteBex.__MdeUmlagerungsBelege_MeterInitEventHandler Implements belteBex.__MdeUmlagerungsBelege_Event.MeterInit

    ''' <summary>
    ''' Takes e.Message as the text and e.MaxSteps as the count, for example a "Belege buchen" meter
    ''' with 50 steps becomes MeterInit("Belege buchen", 50).
    ''' </summary>
    Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As TaskMeterInitEventArgs) Handles _realObject.MeterInit
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub

    Public Event MeterRemove()
    Private Event MeterRemove1 As belteBex.__MdeUmlagerungsBelege_MeterRemoveEventHandler Implements belteBex.__MdeUmlagerungsBelege_Event.MeterRemove

    Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub

    Public Event MeterUpdate()
    Private Event MeterUpdate1 As belteBex.__MdeUmlagerungsBelege_MeterUpdateEventHandler Implements belteBex.__MdeUmlagerungsBelege_Event.MeterUpdate

    ''' <summary>
    ''' The update arguments are dropped, so a COM client only learns that one more step was done
    ''' and must count steps itself against the MeterInit count.
    ''' </summary>
    Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        RaiseEvent MeterUpdate()
    End Sub

    Public Event StatusInit(ByVal sText As String)
    Private Event StatusInit1 As belteBex.__MdeUmlagerungsBelege_StatusInitEventHandler Implements belteBex.__MdeUmlagerungsBelege_Event.StatusInit

    ''' <summary>
    ''' The engine event is named StatusSet but is re-raised under the COM name StatusInit, passing
    ''' only the message text.
    ''' </summary>
    Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub

    Public Event StatusRemove()
    Private Event StatusRemove1 As belteBex.__MdeUmlagerungsBelege_StatusRemoveEventHandler Implements belteBex.__MdeUmlagerungsBelege_Event.StatusRemove

    ''' <summary>
    ''' The engine's StatusReset is mapped to the COM event StatusRemove.
    ''' </summary>
    Private Sub _realObject_StatusReset(ByVal sender As Object, ByVal e As EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub

    ''' <summary>
    ''' Declared directly as the interface's event, so it is not bridged from any _realObject
    ''' handler here.
    ''' </summary>
    Public Event MessageBox As belteBex.__MdeUmlagerungsBelege_MessageBoxEventHandler Implements belteBex.__MdeUmlagerungsBelege_Event.MessageBox

    ''' <summary>
    ''' WithEvents lets the Handles clauses above attach automatically whenever a new object is
    ''' assigned to this field, including in either constructor.
    ''' </summary>
    Private WithEvents _realObject As MdeKommLagerUmlagerungsBelege

#End Region
#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' The parameterless constructor is what COM creation through the ProgId uses, and it builds a
    ''' fresh engine object to wrap.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me._realObject = New MdeKommLagerUmlagerungsBelege
    End Sub

    ''' <summary>
    ''' Wraps an engine object created elsewhere, so events from that existing instance are
    ''' forwarded too.
    ''' </summary>
    Public Sub New(ByVal realObject As MdeKommLagerUmlagerungsBelege)
        MyBase.New()
        Me._realObject = realObject
    End Sub

#End Region

    ''' <summary>
    ''' Checks the mandatory arguments, unwraps each interop object to its engine counterpart and
    ''' passes the client's connection id from MultiUserServiceMain to Initialize. The Boolean
    ''' result comes straight from the engine.
    ''' </summary>
    Public Function bInitialize(ByVal oMan As OLSysIInterop90.Mandant, _
        ByVal oMsg As OLAbfIBasic90.AbfMessage, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean _
    Implements belteBex._MdeUmlagerungsBelege.bInitialize


        ' Argument Check
        If oMan Is Nothing Then Throw New ArgumentNullException("Mandant")
        ' A missing message object is rejected up front, because it is unwrapped unconditionally
        ' below; the error collection is optional.
        If oMsg Is Nothing Then Throw New ArgumentNullException("AbfMessage")

        ' Interop Type nach keine [in,out] Parameter daher statt
        'C_OLERROR_HELPER oErrors.SetRealObject(state)
        ' nur ein explizites Casting auf das Inetrop und GetRealObject anwenden
        Dim state As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing
        ' When no error collection is supplied, state stays Nothing and Initialize receives
        ' Nothing for it.
        If Not oErrors Is Nothing Then
            ' The CType only succeeds for the Sagede interop ErrorCollection class, so another COM
            ' implementation of the interface raises an InvalidCastException here.
            state = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' Ausfuehrung
        Return Me._realObject.Initialize(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, _
                                         CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject.MultiUserServiceMain.ConnectionId, _
                                         CType(oMsg, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject, _
                                         state)

    End Function

    ''' <summary>
    ''' Returns the engine's own validation verdict unchanged.
    ''' </summary>
    Public Function bValidate() As Boolean _
        Implements belteBex._MdeUmlagerungsBelege.bValidate
        Return _realObject.Validate()
    End Function

    Public Sub Prepare() _
  Implements belteBex._MdeUmlagerungsBelege.Prepare
        _realObject.Prepare()
    End Sub

    Public Function sGetStatusText() As String _
     Implements belteBex._MdeUmlagerungsBelege.sGetStatusText
        Return Me._realObject.GetStatusText()
    End Function

    Public Sub Execute() _
    Implements belteBex._MdeUmlagerungsBelege.Execute
        _realObject.Execute()
    End Sub

    Public Sub Dispose() _
     Implements belteBex._MdeUmlagerungsBelege.Dispose
        _realObject.Dispose()
    End Sub

#Region "Properties"

    Public Property sQuellbereich() As String _
        Implements belteBex._MdeUmlagerungsBelege.sQuellbereich
        Get
            Return _realObject.Quellbereich
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Quellbereich = Value
        End Set
    End Property

    ''' <summary>
    ''' The COM name is sZiellbereich while the engine property is Zielbereich; callers must keep
    ''' using the interface spelling.
    ''' </summary>
    Public Property sZiellbereich() As String _
    Implements belteBex._MdeUmlagerungsBelege.sZiellbereich
        Get
            Return _realObject.Zielbereich
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Zielbereich = Value
        End Set
    End Property

    Public Property sMdeBelegart() As String _
Implements belteBex._MdeUmlagerungsBelege.sMdeBelegart
        Get
            Return Me._realObject.MdeBelegart
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            Me._realObject.MdeBelegart = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, because the description comes from the engine side for the chosen MdeBelegart.
    ''' </summary>
    Public ReadOnly Property sMdeBelegartBez() As String _
Implements belteBex._MdeUmlagerungsBelege.sMdeBelegartBez
        Get
            Return Me._realObject.MdeBelegartBez
        End Get
    End Property

    Public Property sLagerbewegungsart() As String _
    Implements belteBex._MdeUmlagerungsBelege.sLagerbewegungsart
        Get
            Return Me._realObject.Lagerbewegungsart
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            Me._realObject.Lagerbewegungsart = Value
        End Set
    End Property

    Public ReadOnly Property sLagerbewegungsartBez() As String _
Implements belteBex._MdeUmlagerungsBelege.sLagerbewegungsartBez
        Get
            Return Me._realObject.LagerbewegungsartBez
        End Get
    End Property


    Public Property bMitDispoEinkauf() As Boolean _
    Implements belteBex._MdeUmlagerungsBelege.bMitDispoEinkauf
        Get
            Return Me._realObject.MitDispoEinkauf
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.MitDispoEinkauf = Value
        End Set
    End Property


    Public Property dtBedarfstermin() As Date _
    Implements belteBex._MdeUmlagerungsBelege.dtBedarfstermin
        Get
            Return Me._realObject.Bedarfstermin
        End Get
        Set(ByVal Value As Date)
            Me._realObject.Bedarfstermin = Value
        End Set
    End Property

    ''' <summary>
    ''' Byte limits the matchcode kind to 0 through 255 on both sides of the interface.
    ''' </summary>
    Public Property nMdeBelegmatchcodeArt() As Byte _
 Implements belteBex._MdeUmlagerungsBelege.nMdeBelegmatchcodeArt
        Get
            Return Me._realObject.MdeBelegmatchcodeArt
        End Get
        Set(ByVal Value As Byte)
            Me._realObject.MdeBelegmatchcodeArt = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new interop wrapper on every read, so two reads yield different COM
    ''' objects over the same engine collection; it returns Nothing when the engine holds none.
    ''' </summary>
    Public Property oErrors() As OLSysIInterop90.ErrorCollection _
    Implements belteBex._MdeUmlagerungsBelege.oErrors
        Get

            If Me._realObject.Errors Is Nothing Then Return Nothing

            Return New Sagede.OfficeLine.Interop90.ErrorCollection( _
            Me._realObject.Errors)

        End Get
        Set(ByVal Value As OLSysIInterop90.ErrorCollection)

            ' Unwraps the interop collection just as bInitialize does, so the engine keeps the
            ' engine-side object.
            Me._realObject.Errors = _
                CType(Value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End Set
    End Property

    Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll _
    Implements belteBex._MdeUmlagerungsBelege.oMdeProtokoll

        Get
            If Me._realObject.MdeProtokoll Is Nothing Then Return Nothing

            ' Each read returns a new MdeProtokoll wrapper around the engine protocol, or Nothing
            ' when there is none yet.
            Return New MdeProtokoll(Me._realObject.MdeProtokoll)
        End Get

    End Property

    Public ReadOnly Property oMdeSollBelege() As belteBex.MdeBelege _
        Implements belteBex._MdeUmlagerungsBelege.oMdeSollBelege

        Get
            If Me._realObject.MdeSollBelege Is Nothing Then Return Nothing

            ' Wraps the engine's target documents (Soll-Belege) in a new MdeBelege collection
            ' object per read, or returns Nothing when none exist.
            Return New MdeBelege(Me._realObject.MdeSollBelege)
        End Get

    End Property

    Public Property oMessage() As OLAbfIBasic90.AbfMessage _
       Implements belteBex._MdeUmlagerungsBelege.oMessage
        Get
            ' Builds a fresh interop AbfMessage around the engine message on every read.
            Return New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage( _
        Me._realObject.Message)

        End Get
        Set(ByVal Value As OLAbfIBasic90.AbfMessage)

            ' Stores the engine object behind the interop message, which requires the Sagede
            ' interop AbfMessage class.
            Me._realObject.Message = CType(Value, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject

        End Set
    End Property

#End Region


End Class
