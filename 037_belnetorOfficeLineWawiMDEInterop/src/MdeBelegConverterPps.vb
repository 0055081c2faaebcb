' Exposes a business-logic MDE document converter to COM clients as a thin wrapper that forwards
' every property and method to one wrapped object. Incoming interop objects are unwrapped through
' their GetRealObject methods, and returned business objects are wrapped in new interop wrappers,
' so COM callers only ever see interop types. Events of the wrapped object are caught by
' WithEvents handlers and raised again as flat events whose parameters are primitive values. Some
' timestamp settings can be read through this class but not written.
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None stops .NET from generating a class interface, so COM clients see only
''' the default interface _MdeBelegConverterPps and the event source interface
''' __MdeBelegConverterPps. The Guid is the registered CLSID and must stay stable for clients
''' already bound to it.
''' </summary>
<ProgId("belteBex.MdeBelegConverterPps"), _
 ComDefaultInterface(GetType(belteBex._MdeBelegConverterPps)), _
 ComSourceInterfaces(GetType(belteBex.__MdeBelegConverterPps)), _
 Guid("31957f58-76cb-420a-86b4-21358af82e16"), _
 ClassInterface(ClassInterfaceType.None)> _
Public Class MdeBelegConverterPps
    Implements belteBex.MdeBelegConverterPps

#Region "Constructors"
    ''' <summary>
    ''' The parameterless constructor is the one COM uses when a client creates the object by
    ''' ProgId, so the wrapper then owns a fresh business object.
    ''' </summary>
    Public Sub New()
        _realObject = New BusinessLogic.MdeBelegConverterPps()
    End Sub
    ''' <summary>
    ''' Lets .NET code wrap a business object that already exists instead of creating a new one.
    ''' </summary>
    Public Sub New(ByVal realObject As BusinessLogic.MdeBelegConverterPps)
        _realObject = realObject
    End Sub
#End Region

#Region "Realobject casting"
    ''' <summary>
    ''' WithEvents is what makes the Handles clauses below bind, and assigning a different object
    ''' here moves those handlers to it.
    ''' </summary>
    Private WithEvents _realObject As BusinessLogic.MdeBelegConverterPps
    ''' <summary>
    ''' Other wrappers call this to unwrap an instance, just as this class unwraps MdeBeleg and
    ''' ErrorCollection values.
    ''' </summary>
    Public Function GetRealObject() As BusinessLogic.MdeBelegConverterPps
        Return _realObject
    End Function
#End Region

#Region "Events"

    ' ordinary events
    Public Event MessageBox(ByVal messageNumber As Integer, ByVal data As Object, ByRef result As Short)
    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
    Public Event MeterRemove()
    Public Event MeterUpdate()
    Public Event StatusInit(ByVal sText As String)
    Public Event StatusRemove()

    ''' <summary>
    ''' These private events implement the members of the COM event interface with its own handler
    ''' delegate types.
    ''' </summary>
    Private Event MessageBox1 As belteBex.__MdeBelegConverterPps_MessageBoxEventHandler Implements belteBex.__MdeBelegConverterPps_Event.MessageBox
    Private Event MeterInit1 As belteBex.__MdeBelegConverterPps_MeterInitEventHandler Implements belteBex.__MdeBelegConverterPps_Event.MeterInit
    Private Event MeterRemove1 As belteBex.__MdeBelegConverterPps_MeterRemoveEventHandler Implements belteBex.__MdeBelegConverterPps_Event.MeterRemove
    Private Event MeterUpdate1 As belteBex.__MdeBelegConverterPps_MeterUpdateEventHandler Implements belteBex.__MdeBelegConverterPps_Event.MeterUpdate
    Private Event StatusInit1 As belteBex.__MdeBelegConverterPps_StatusInitEventHandler Implements belteBex.__MdeBelegConverterPps_Event.StatusInit
    Private Event StatusRemove1 As belteBex.__MdeBelegConverterPps_StatusRemoveEventHandler Implements belteBex.__MdeBelegConverterPps_Event.StatusRemove

    ' MessageBox
    Private Sub _realobject_MessageBox(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs) Handles _realObject.MessageBox
        ' e.Result is a property passed to a ByRef parameter, so VB writes back any value a
        ' handler assigns to result, and that is how the client's answer reaches the business
        ' object.
        RaiseEvent MessageBox(e.MessageNumber, e.Data, e.Result)
    End Sub
    ' MeterInit
    Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
        ' MaxSteps becomes lCount, the number of steps the client's progress meter should expect.
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub
    ' MeterRemove
    Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub
    ' MeterUpdate
    Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        ' The update arguments are dropped, so clients receive only a tick for each step.
        RaiseEvent MeterUpdate()
    End Sub
    ' StatusInit
    Private Sub _realObject_StatusSet(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
        ' StatusSet is published under the name StatusInit, and StatusReset below under the name
        ' StatusRemove.
        RaiseEvent StatusInit(e.Message)
    End Sub
    ' StatusRemove
    Private Sub _realObject_StatusReset(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub

#End Region

#Region "Properties"
    ' &bs; Eigenschaft "Belegjahr". (nBelegjahr)
    Public Property nBelegjahr() As Short Implements belteBex._MdeBelegConverterPps.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
        Set(ByVal value As Short)
            _realObject.Belegjahr = value
        End Set
    End Property
    '--
    ' &bs; Eigenschaft "MdeBelegart". (oMdeBelegArt)
    Public ReadOnly Property oMdeBelegArt() As belteBex.MdeBelegart Implements belteBex._MdeBelegConverterPps.oMdeBelegArt
        Get
            ' The Nothing check returns Nothing to COM instead of a wrapper around nothing. Each
            ' read builds a new wrapper, so two reads give two COM objects over the same business
            ' object.
            If _realObject.MdeBelegart Is Nothing Then
                Return Nothing
            Else
                Return New MdeBelegart(_realObject.MdeBelegart)
            End If
        End Get
    End Property
    '--
    ' &bs; Eigenschaft "Erfassungsart". (lErfassungsart)
    Public ReadOnly Property lErfassungsart() As OLAbfITool90.AbfErfassungsart Implements belteBex._MdeBelegConverterPps.lErfassungsart
        Get
            Return _realObject.Erfassungsart
        End Get
    End Property
    '--
    ' &bs; Eigenschaft "ModeAutoFreigabe". (lModeAutoFreigabe)
    Public ReadOnly Property lModeAutoFreigabe() As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES Implements belteBex._MdeBelegConverterPps.lModeAutoFreigabe
        Get
            Return _realObject.ModeAutoFreigabe
        End Get
    End Property
    '--
    ' &bs; Eigenschaft "SuppressMessages". (bSuppressMessages)
    Public ReadOnly Property bSuppressMessages() As Boolean Implements belteBex._MdeBelegConverterPps.bSuppressMessages
        Get
            Return _realObject.SuppressMessages
        End Get
    End Property
    '--
    ' &bs; Eigenschaft "MdeProtokoll". (oMdeProtokoll)
    Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements belteBex._MdeBelegConverterPps.oMdeProtokoll
        Get
            ' This uses the same Nothing check and new wrapper for each read as oMdeBelegArt.
            If _realObject.MdeProtokoll Is Nothing Then
                Return Nothing
            Else
                Return New MdeProtokoll(_realObject.MdeProtokoll)
            End If
        End Get
    End Property
    '--
    ' &bs; Eigenschaft "Errors". (oErrors)
    Public Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex._MdeBelegConverterPps.oErrors
        Get
            ' The getter wraps the business collection in a new Interop90.ErrorCollection on each
            ' read.
            If _realObject.Errors Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
            End If
        End Get
        Set(ByVal value As OLSysIInterop90.ErrorCollection)
            ' Unlike the oMdeBeleg setter, there is no Nothing branch, so value must be a
            ' non-Nothing Interop90.ErrorCollection. Any other implementation of the interface
            ' fails the cast.
            _realObject.Errors = CType(value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End Set
    End Property
    '--
    ' &bs; Eigenschaft "MdeBeleg". (oMdeBeleg)
    Public Property oMdeBeleg() As belteBex.MdeBeleg Implements belteBex._MdeBelegConverterPps.oMdeBeleg
        Get
            If _realObject.MdeBeleg Is Nothing Then
                Return Nothing
            Else
                Return New MdeBeleg(_realObject.MdeBeleg)
            End If
        End Get
        Set(ByVal value As belteBex.MdeBeleg)
            ' Nothing is passed through as a plain clear, so the unwrap below only runs on a real
            ' object.
            If value Is Nothing Then
                _realObject.MdeBeleg = Nothing
            Else
                ' The cast requires the wrapper class defined in this assembly, not any
                ' implementation of belteBex.MdeBeleg.
                _realObject.MdeBeleg = (CType(value, MdeBeleg)).GetRealObject()
            End If
        End Set
    End Property
    '--
    ' &bs; Eigenschaft "Timestamp". (sTimestampText)
    Public Property sTimestampText() As String Implements belteBex._MdeBelegConverterPps.sTimestampText
        Get
            Return _realObject.TimestampText
        End Get
        Set(ByVal value As String)
            ' HandleString is applied to every incoming string that this class forwards, always
            ' before it reaches the business object.
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.TimestampText = value
        End Set
    End Property
    '--
    ' &bs; Eigenschaft "TimestampsEnabled". (bTimestampsEnabled)
    Public Property bTimestampsEnabled() As Boolean Implements belteBex._MdeBelegConverterPps.bTimestampsEnabled
        Get
            Return _realObject.TimestampsEnabled
        End Get
        Set(ByVal value As Boolean)
            ' The interface declares these timestamp properties read/write, so the setters must
            ' exist, but every write raises NotSupportedException for the COM client. Only the
            ' text of the timestamp can be set.
            Throw New System.NotSupportedException("Eigenschaft ist schreibgeschützt.")
        End Set
    End Property
    '--
    ' &bs; Eigenschaft "TimestampLocation". (lTimestampLocation)
    Public Property lTimestampLocation() As belteBex.MDE_TIMESTAMP_LOCATIONS Implements belteBex._MdeBelegConverterPps.lTimestampLocation
        Get
            Return _realObject.TimestampLocation
        End Get
        Set(ByVal value As belteBex.MDE_TIMESTAMP_LOCATIONS)
            Throw New System.NotSupportedException("Eigenschaft ist schreibgeschützt.")
        End Set
    End Property
    '--
    ' &bs; Eigenschaft "TimestampFilename". (sTimestampFilename)
    Public Property sTimestampFilename() As String Implements belteBex._MdeBelegConverterPps.sTimestampFilename
        Get
            Return _realObject.TimestampFilename
        End Get
        Set(ByVal value As String)
            Throw New System.NotSupportedException("Eigenschaft ist schreibgeschützt.")
        End Set
    End Property
    '--
    ' &bs; Eigenschaft "TimestampDir". (sTimestampDir)
    Public Property sTimestampDir() As String Implements belteBex._MdeBelegConverterPps.sTimestampDir
        Get
            Return _realObject.TimestampDir
        End Get
        Set(ByVal value As String)
            Throw New System.NotSupportedException("Eigenschaft ist schreibgeschützt.")
        End Set
    End Property
    ' &bs; Eigenschaft "PrintMdeBelege". (oPrintMdeBelege)
    Public ReadOnly Property oPrintMdeBelege() As belteBex.MdeBelege Implements belteBex._MdeBelegConverterPps.oPrintMdeBelege
        Get
            ' Unlike the other object properties, there is no Nothing check here, and the result
            ' is always a new MdeBelege wrapper.
            Return New MdeBelege(_realObject.PrintMdeBelege)
        End Get
    End Property
#End Region

#Region "Methods"
    ' &bs; Methode "Initialize". (bInitialize)
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal belegjahr As Short, ByVal mdeBelegart As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, ByVal lModeAutoFreigabe As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES, ByVal suppressMessages As Boolean, ByVal oMsg As OLAbfIBasic90.AbfMessage, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex._MdeBelegConverterPps.bInitialize

        ' man and oMsg are checked up front because they are unwrapped below. oErrors is unwrapped
        ' without a check, so it too must be a non-Nothing Interop90.ErrorCollection.
        If man Is Nothing Then
            Throw New ArgumentNullException("Mandant")
        End If

        If oMsg Is Nothing Then
            Throw New ArgumentNullException("AbfMessage")
        End If

        Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegart)

        ' Each interop argument is cast to its concrete Sagede interop class and unwrapped, and
        ' the scalar arguments pass through in the same order. The Boolean result comes straight
        ' from the business object.
        Return _realObject.Initialize(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegjahr, mdeBelegart, lErfassungsart, lModeAutoFreigabe, suppressMessages, CType(oMsg, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject, CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function
    '--
    ' &bs; Methode "SetMdeBelegart". (bSetMdeBelegart)
    Public Function bSetMdeBelegart(ByVal mdeBelegart As String) As Boolean Implements belteBex._MdeBelegConverterPps.bSetMdeBelegart

        Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegart)

        ' The new document type is passed as a string, and the Boolean result is returned
        ' unchanged.
        Return _realObject.SetMdeBelegart(mdeBelegart)
    End Function
    '--
    ' &bs; Methode "Dispose". ()
    Public Sub Dispose() Implements belteBex._MdeBelegConverterPps.Dispose

        ' Only the business object is disposed. The wrapper and its WithEvents binding remain, so
        ' later calls still reach the disposed object.
        _realObject.Dispose()
    End Sub
    '--
    ' &bs; Methode "BelegFreigabePps2". (bBelegFreigabePps2)
    Public Function bBelegFreigabePps2(ByVal nFreigabeModusPPS As belteBex.MDE_BELEGFREIGABE_PPS_MODES, ByVal sBelIdList As String, ByVal lPosMode As belteBex.MDE_BELEGFREIGABE_POS_MODES, ByVal sPosIdList As String, ByVal bAllBelege As Boolean, ByVal sMachineID4Beleg As String) As Boolean Implements belteBex._MdeBelegConverterPps.bBelegFreigabePps2

        Sagede.Core.Tools.COMInteropHelper.HandleString(sBelIdList)
        Sagede.Core.Tools.COMInteropHelper.HandleString(sPosIdList)
        Sagede.Core.Tools.COMInteropHelper.HandleString(sMachineID4Beleg)

        ' The argument order differs between the two interfaces: the COM signature puts
        ' nFreigabeModusPPS first, while the business method takes sBelIdList first. Keeping this
        ' swap is what stops a mode from being passed as an id list.
        Return _realObject.BelegFreigabePps2(sBelIdList, nFreigabeModusPPS, lPosMode, sPosIdList, bAllBelege, sMachineID4Beleg)
    End Function
#End Region

End Class
