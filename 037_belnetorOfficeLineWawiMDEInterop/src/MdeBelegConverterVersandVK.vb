' Exposes a .NET converter object to COM clients by wrapping it and forwarding every property,
' method and Dispose call to the instance held in _realObject. COM-typed arguments are cast back
' to their concrete interop wrapper classes and unwrapped with GetRealObject before they are
' passed in. Object-valued results travel the other way and are wrapped in a new interop wrapper
' on each read. Progress, status and message events from the wrapped object are caught through
' WithEvents handlers and re-raised as events with plain parameters. String arguments are passed
' through COMInteropHelper.HandleString before they reach the wrapped object.
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None stops Visual Basic from generating a class interface, so COM clients see
''' the members of the default interface named here, and the events through the source interface.
''' </summary>
<ClassInterface(ClassInterfaceType.None), _
ComSourceInterfaces(GetType(belteBex.__MdeBelegConverterVersandVK)), _
Guid("453E411D-9BBC-4E81-AA61-516992665FB3"), _
ComDefaultInterface(GetType(belteBex._MdeBelegConverterVersandVK)), _
ProgId("belteBex.MdeBelegConverterVersandVK")> _
Public Class MdeBelegConverterVersandVK
  Implements belteBex.MdeBelegConverterVersandVK

#Region "private Member"
  ''' <summary>
  ''' WithEvents lets the Handles clauses below attach to whichever instance is assigned here,
  ''' including the one passed to the second constructor.
  ''' </summary>
  Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegConverterVersandVk
#End Region

#Region "Constructor"
  Public Sub New()
    MyBase.New()
    ' The parameterless constructor, which COM activation uses, creates and owns a fresh wrapped
    ' instance.
    MyClass._realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegConverterVersandVk()
  End Sub

  ''' <summary>
  ''' Wraps an existing instance instead of creating one; every member dereferences this field, so a
  ''' Nothing argument makes later calls fail.
  ''' </summary>
  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegConverterVersandVk)
    MyBase.New()
    MyClass._realObject = realObject
  End Sub
#End Region

  ''' <summary>
  ''' Lets other interop wrappers unwrap this object, the same way this class unwraps Mandant,
  ''' AbfMessage, ErrorCollection and MdeBeleg.
  ''' </summary>
  Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelegConverterVersandVk
    Return MyClass._realObject
  End Function

#Region "Events"

  ''' <summary>
  ''' Event signatures flatten the wrapped object's EventArgs into plain parameters so COM clients
  ''' need no .NET argument types.
  ''' </summary>
  Public Event MessageBox(ByVal messageNumber As Integer, ByVal data As Object, ByRef result As Short)
  Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
  Public Event MeterRemove()
  Public Event MeterUpdate()
  Public Event StatusInit(ByVal sText As String)
  Public Event StatusRemove()

  ''' <summary>
  ''' These private events satisfy the members of the event interface that the class implements.
  ''' </summary>
  Private Event MessageBox1 As belteBex.__MdeBelegConverterVersandVK_MessageBoxEventHandler Implements belteBex.__MdeBelegConverterVersandVK_Event.MessageBox
  Private Event MeterInit1 As belteBex.__MdeBelegConverterVersandVK_MeterInitEventHandler Implements belteBex.__MdeBelegConverterVersandVK_Event.MeterInit
  Private Event MeterRemove1 As belteBex.__MdeBelegConverterVersandVK_MeterRemoveEventHandler Implements belteBex.__MdeBelegConverterVersandVK_Event.MeterRemove
  Private Event MeterUpdate1 As belteBex.__MdeBelegConverterVersandVK_MeterUpdateEventHandler Implements belteBex.__MdeBelegConverterVersandVK_Event.MeterUpdate
  Private Event StatusInit1 As belteBex.__MdeBelegConverterVersandVK_StatusInitEventHandler Implements belteBex.__MdeBelegConverterVersandVK_Event.StatusInit
  Private Event StatusRemove1 As belteBex.__MdeBelegConverterVersandVK_StatusRemoveEventHandler Implements belteBex.__MdeBelegConverterVersandVK_Event.StatusRemove

  ''' <summary>
  ''' Result is passed ByRef so a handler can set the answer; Visual Basic copies the value back
  ''' into e.Result when that property is writable.
  ''' </summary>
  Private Sub _realobject_MessageBox(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs) Handles _realObject.MessageBox
    RaiseEvent MessageBox(e.MessageNumber, e.Data, e.Result)
  End Sub

  Private Sub _realObject_MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
    ' MaxSteps becomes lCount, the number of steps the meter is initialised with.
    RaiseEvent MeterInit(e.Message, e.MaxSteps)
  End Sub

  Private Sub _realObject_MeterRemove(sender As Object, e As EventArgs) Handles _realObject.MeterRemove
    RaiseEvent MeterRemove()
  End Sub

  Private Sub _realObject_MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
    ' The update arguments carry no data through to COM, so clients only learn that a step
    ' happened.
    RaiseEvent MeterUpdate()
  End Sub

  ''' <summary>
  ''' StatusSet is surfaced under the name StatusInit, and StatusReset as StatusRemove.
  ''' </summary>
  Private Sub _realObject_StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
    RaiseEvent StatusInit(e.Message)
  End Sub

  Private Sub _realObject_StatusReset(sender As Object, e As EventArgs) Handles _realObject.StatusReset
    RaiseEvent StatusRemove()
  End Sub

#End Region

#Region "Properties"

  Public Property nBelegjahr() As Short Implements belteBex._MdeBelegConverterVersandVK.nBelegjahr
    Get
      Return MyClass._realObject.Belegjahr
    End Get
    Set(value As Short)
      MyClass._realObject.Belegjahr = value
    End Set
  End Property

  ''' <summary>
  ''' Returns Nothing when the wrapped object has no Belegart; otherwise each read creates a new
  ''' wrapper object.
  ''' </summary>
  Public ReadOnly Property oMdeBelegArt() As belteBex.MdeBelegart Implements belteBex._MdeBelegConverterVersandVK.oMdeBelegArt
    Get
      If MyClass._realObject.MdeBelegart Is Nothing Then
        Return Nothing
      Else
        Return New Interop.MdeBelegart(MyClass._realObject.MdeBelegart)
      End If
    End Get
  End Property

  Public ReadOnly Property lErfassungsart() As OLAbfITool90.AbfErfassungsart Implements belteBex._MdeBelegConverterVersandVK.lErfassungsart
    Get
      Return MyClass._realObject.Erfassungsart
    End Get
  End Property

  Public ReadOnly Property lModeAutoFreigabe() As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES Implements belteBex._MdeBelegConverterVersandVK.lModeAutoFreigabe
    Get
      Return MyClass._realObject.ModeAutoFreigabe
    End Get
  End Property

  Public ReadOnly Property bSuppressMessages() As Boolean Implements belteBex._MdeBelegConverterVersandVK.bSuppressMessages
    Get
      Return Me._realObject.SuppressMessages
    End Get
  End Property

  Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements belteBex._MdeBelegConverterVersandVK.oMdeProtokoll
    Get
      If MyClass._realObject.MdeProtokoll Is Nothing Then
        Return Nothing
      Else
        Return New Interop.MdeProtokoll(MyClass._realObject.MdeProtokoll)
      End If
    End Get
  End Property

  ''' <summary>
  ''' The getter wraps the wrapped object's Errors in a new ErrorCollection wrapper on every read.
  ''' </summary>
  Public Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex._MdeBelegConverterVersandVK.oErrors
    Get
      If MyClass._realObject.Errors Is Nothing Then
        Return Nothing
      Else
        Return New Sagede.OfficeLine.Interop90.ErrorCollection(MyClass._realObject.Errors)
      End If
    End Get
    Set(ByVal value As OLSysIInterop90.ErrorCollection)
      ' The DirectCast requires the concrete Interop90.ErrorCollection wrapper, so any other
      ' implementation of the interface throws InvalidCastException.
      MyClass._realObject.Errors = DirectCast(value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
    End Set
  End Property

  Public Property oMdeBeleg() As belteBex.MdeBeleg Implements belteBex._MdeBelegConverterVersandVK.oMdeBeleg
    Get
      If MyClass._realObject.MdeBeleg Is Nothing Then
        Return Nothing
      Else
        Return New Interop.MdeBeleg(MyClass._realObject.MdeBeleg)
      End If
    End Get
    Set(ByVal value As belteBex.MdeBeleg)
      ' Assigning Nothing clears the document on the wrapped object instead of unwrapping.
      If value Is Nothing Then
        MyClass._realObject.MdeBeleg = Nothing
      Else
        ' Only Interop.MdeBeleg instances can be unwrapped here; another implementation of the
        ' interface fails the cast.
        MyClass._realObject.MdeBeleg = DirectCast(value, Interop.MdeBeleg).GetRealObject()
      End If
    End Set
  End Property

  Public Property sTimestampText() As String Implements belteBex._MdeBelegConverterVersandVK.sTimestampText
    Get
      Return Me._realObject.TimestampText
    End Get
    Set(ByVal value As String)
      ' The value is passed through HandleString before it is stored, as every string argument in
      ' this class is.
      Sagede.Core.Tools.COMInteropHelper.HandleString(value)
      Me._realObject.TimestampText = value
    End Set
  End Property

  Public Property bTimestampsEnabled() As Boolean Implements belteBex._MdeBelegConverterVersandVK.bTimestampsEnabled
    Get
      Return Me._realObject.TimestampsEnabled
    End Get
    Set(ByVal value As Boolean)
      ' Timestamp settings can only be read through COM; the setter exists only because the
      ' interface declares one and always throws.
      Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
    End Set
  End Property


  Public Property lTimestampLocation() As belteBex.MDE_TIMESTAMP_LOCATIONS Implements belteBex._MdeBelegConverterVersandVK.lTimestampLocation
    Get
      Return Me._realObject.TimestampLocation
    End Get
    Set(ByVal value As belteBex.MDE_TIMESTAMP_LOCATIONS)
      Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
    End Set
  End Property

  Public Property sTimestampFilename() As String Implements belteBex._MdeBelegConverterVersandVK.sTimestampFilename
    Get
      Return Me._realObject.TimestampFilename
    End Get
    Set(ByVal value As String)
      Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
    End Set
  End Property

  Public Property sTimestampDir() As String Implements belteBex._MdeBelegConverterVersandVK.sTimestampDir
    Get
      Return Me._realObject.TimestampDir
    End Get
    Set(ByVal value As String)
      Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
    End Set
  End Property

  ''' <summary>
  ''' Each read wraps the wrapped object's current print list in a new AbfBelege wrapper.
  ''' </summary>
  Public ReadOnly Property oPrintAbfBelege() As belteBex.AbfBelege Implements belteBex._MdeBelegConverterVersandVK.oPrintAbfBelege
    Get
      Return New Interop.AbfBelege(Me._realObject.PrintAbfBelege)
    End Get
  End Property

  ''' <summary>
  ''' Each read wraps the wrapped object's current print list in a new MdeBelege wrapper.
  ''' </summary>
  Public ReadOnly Property oPrintMdeBelege() As belteBex.MdeBelege Implements belteBex._MdeBelegConverterVersandVK.oPrintMdeBelege
    Get
      Return New Interop.MdeBelege(Me._realObject.PrintMdeBelege)
    End Get
  End Property

#End Region

#Region "Methods"

  ''' <summary>
  ''' Throws ArgumentNullException for a missing Mandant or AbfMessage before anything is forwarded;
  ''' the other arguments are passed on unchanged, apart from string handling and unwrapping.
  ''' </summary>
  Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal belegjahr As Short, ByVal mdeBelegart As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, ByVal lModeAutoFreigabe As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES, ByVal suppressMessages As Boolean, ByVal oMsg As OLAbfIBasic90.AbfMessage, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex._MdeBelegConverterVersandVK.bInitialize
    If man Is Nothing Then
      Throw New ArgumentNullException("Mandant")
    End If

    If oMsg Is Nothing Then
      Throw New ArgumentNullException("AbfMessage")
    End If

    Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegart)

    ' Each COM argument is cast to its concrete interop wrapper and unwrapped, so objects created
    ' by other implementations of these interfaces fail with InvalidCastException.
    Return MyClass._realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegjahr, mdeBelegart, lErfassungsart, lModeAutoFreigabe, suppressMessages, DirectCast(oMsg, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject, DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
  End Function

  Public Function bSetMdeBelegart(ByVal mdeBelegart As String) As Boolean Implements belteBex._MdeBelegConverterVersandVK.bSetMdeBelegart
    Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegart)
    ' The second argument is always True here; COM callers cannot choose it.
    Return MyClass._realObject.SetMdeBelegart(mdeBelegart, True)
  End Function

  Public Sub Dispose() Implements belteBex._MdeBelegConverterVersandVK.Dispose
    MyClass._realObject.Dispose()
  End Sub


  ''' <summary>
  ''' The ID lists arrive as single strings and are forwarded as they are after string handling;
  ''' their format is left to the wrapped object.
  ''' </summary>
  Public Function bBelegFreigabeAbf(ByVal sBelIdList As String, ByVal lPosMode As belteBex.MDE_BELEGFREIGABE_POS_MODES, ByVal sPosIdList As String, _
                                    ByVal bAllBelege As Boolean, ByVal sMachineID4Beleg As String) As Boolean Implements belteBex._MdeBelegConverterVersandVK.bBelegFreigabeAbf
    Sagede.Core.Tools.COMInteropHelper.HandleString(sBelIdList)
    Sagede.Core.Tools.COMInteropHelper.HandleString(sPosIdList)
    Sagede.Core.Tools.COMInteropHelper.HandleString(sMachineID4Beleg)

    Return _realObject.BelegFreigabeAbf(sBelIdList, lPosMode, sPosIdList, bAllBelege, sMachineID4Beleg)
  End Function

  ''' <summary>
  ''' The reference ID is forwarded as given, and the wrapped object's success flag is returned.
  ''' </summary>
  Public Function bBelegFreigabeAbfDelete(ByVal referenzBelId As Integer) As Boolean Implements belteBex._MdeBelegConverterVersandVK.bBelegFreigabeAbfDelete
    Return _realObject.BelegFreigabeAbfDelete(referenzBelId)
  End Function

#End Region
End Class
