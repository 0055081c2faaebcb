' Exposes a .NET build engine to COM clients by wrapping an IMdeBuildEngine held in _realObject.
' Each COM property and method forwards to the wrapped engine, unwrapping interop arguments with
' GetRealObject on the way in and wrapping results in new interop objects on the way out. The
' engine's progress and status events are re-raised as COM events with simple arguments. A COM
' client creates the object empty and must call bInitialize before any other member, because every
' other member dereferences _realObject.
Imports System.Runtime.InteropServices
Imports belteBex
Imports belnetor.OfficeLine.Wawi.MDE
Imports belnetor.OfficeLine.Integration

''' <summary>
''' This instance can be called from COM (VBScript, VBA)
''' </summary>
<ProgId("belteBex.MdeBuildEngine")>
<ComDefaultInterface(GetType(belteBex._MdeBuildEngine))>
<ComSourceInterfaces(GetType(belteBex.__MdeBuildEngine))>
<Guid("92005de4-59e2-448b-b652-a9f427860b4b")>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdeBuildEngineFactory
    Implements belteBex.MdeBuildEngine

    ''' <summary>
    ''' COM activation through the ProgId needs a public parameterless constructor; _realObject
    ''' stays Nothing until bInitialize assigns it.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Lets .NET code wrap an engine it already has, so bInitialize is not needed on this path.
    ''' </summary>
    Public Sub New(ByVal realObject As IMdeBuildEngine)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Because the field is WithEvents, each assignment here or in bInitialize moves the Handles
    ''' bindings below from the previous engine to the new one.
    ''' </summary>
    Private WithEvents _realObject As IMdeBuildEngine

    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer) Implements belteBex.__MdeBuildEngine_Event.MeterInit
    ''' <summary>
    ''' Flattens the event arguments to a string and an Integer that COM clients can receive, e.g. a
    ''' message and a MaxSteps of 50 become MeterInit(message, 50).
    ''' </summary>
    Private Sub _realObject_MeterInit(ByVal sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub

    Public Event MeterRemove() Implements belteBex.__MdeBuildEngine_Event.MeterRemove
    Private Sub _realObject_MeterRemove(ByVal sender As Object, e As EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub

    Public Event MeterUpdate() Implements belteBex.__MdeBuildEngine_Event.MeterUpdate
    ''' <summary>
    ''' The update arguments are dropped, so COM clients get only a signal that progress advanced.
    ''' </summary>
    Private Sub _realObject_MeterUpdate(ByVal sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        RaiseEvent MeterUpdate()
    End Sub

    Public Event StatusInit(ByVal sText As String) Implements belteBex.__MdeBuildEngine_Event.StatusInit

    ''' <summary>
    ''' The engine's StatusSet event is published to COM under the name StatusInit.
    ''' </summary>
    Private Sub _realObject_StatusInit(ByVal sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub

    Public Event StatusRemove() Implements belteBex.__MdeBuildEngine_Event.StatusRemove

    ''' <summary>
    ''' The engine's StatusReset event is published to COM under the name StatusRemove.
    ''' </summary>
    Private Sub _realObject_StatusReset(ByVal sender As Object, e As EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub

    ''' <summary>
    ''' Reads and writes go straight to the engine; a value set before bInitialize is not carried
    ''' over, because bInitialize replaces the engine.
    ''' </summary>
    Public Property nBelegjahr As Short Implements belteBex._MdeBuildEngine.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
        Set(value As Short)
            _realObject.Belegjahr = value
        End Set
    End Property

    ''' <summary>
    ''' Every interop argument must be the concrete interop class, or CType throws
    ''' InvalidCastException. oErrors may be Nothing, and then Nothing is passed on as the error
    ''' collection. The result is True whenever the call returns; failures surface only as
    ''' exceptions.
    ''' </summary>
    Public Function bInitialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal oMdeBeleg As belteBex.MdeBeleg, ByVal oErrors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean Implements belteBex._MdeBuildEngine.bInitialize
        Dim errors As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing
        If oErrors IsNot Nothing Then
           errors = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        ' Creates a new engine and replaces any engine held before. The parameter nBelegjahr
        ' shadows the property of the same name here.
        _realObject = belnetor.OfficeLine.Wawi.MDE.MdeBuildEngineFactory.CreateBuildEngine(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nBelegjahr, CType(oMdeBeleg, MdeBeleg).GetRealObject(), errors, bAutoVerarbeiten)
        Return True
    End Function

    Public Sub Execute() Implements belteBex._MdeBuildEngine.Execute
        _realObject.Execute()
    End Sub

    ''' <summary>
    ''' Not part of the COM interface; lets .NET callers reach the wrapped engine.
    ''' </summary>
    Public Function GetRealObject() As IMdeBuildEngine
        Return _realObject
    End Function

    Public Property bAutoVerarbeiten As Boolean Implements belteBex._MdeBuildEngine.bAutoVerarbeiten
        Get
            Return _realObject.AutoVerarbeiten
        End Get
        Set(value As Boolean)
            _realObject.AutoVerarbeiten = value
        End Set
    End Property

    Public Property bTrotzWarnungSpeichern As Boolean Implements belteBex._MdeBuildEngine.bTrotzWarnungSpeichern
        Get
            Return _realObject.TrotzWarnungSpeichern
        End Get
        Set(value As Boolean)
            _realObject.TrotzWarnungSpeichern = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new interop wrapper, so two reads return distinct COM objects over the
    ''' same engine collection.
    ''' </summary>
    Public ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements belteBex._MdeBuildEngine.oErrors
        Get
            If _realObject.Errors Is Nothing Then
                Return Nothing
            End If
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property


    Public ReadOnly Property oMdeBeleg As belteBex.MdeBeleg Implements belteBex._MdeBuildEngine.oMdeBeleg
        Get
            If _realObject.MdeBeleg Is Nothing Then
                Return Nothing
            End If
            Return New MdeBeleg(_realObject.MdeBeleg)
        End Get
    End Property

    Public ReadOnly Property oMdeProtokoll As belteBex.MdeProtokoll Implements belteBex._MdeBuildEngine.oMdeProtokoll
        Get
            If _realObject.MdeProtokoll Is Nothing Then
                Return Nothing
            End If
            Return New MdeProtokoll(_realObject.MdeProtokoll)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the engine has no source pallets. Otherwise the type name string and a
    ''' one-element argument array holding the engine's collection are passed to
    ''' ObjectFactory.Create.
    ''' </summary>
    Public ReadOnly Property oQuellPaletten As Object Implements belteBex._MdeBuildEngine.oQuellPaletten
        Get
            If _realObject.QuellPaletten Is Nothing Then
                Return Nothing
            End If
            If _realObject.QuellPaletten Is Nothing Then
                Return Nothing
            End If
            Dim progId As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"
            Return ObjectFactory.Create(progId, New Object() {_realObject.QuellPaletten})
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as oQuellPaletten, applied to the engine's target pallets.
    ''' </summary>
    Public ReadOnly Property oZielPaletten As Object Implements belteBex._MdeBuildEngine.oZielPaletten
        Get
            If _realObject.ZielPaletten Is Nothing Then
                Return Nothing
            End If
            If _realObject.ZielPaletten Is Nothing Then
                Return Nothing
            End If
            Dim progId As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"
            Return ObjectFactory.Create(progId, New Object() {_realObject.ZielPaletten})
        End Get
    End Property

    ''' <summary>
    ''' Uses a different type name string from the two pallet properties above and passes the
    ''' engine's print pallet collection as the only argument.
    ''' </summary>
    Public ReadOnly Property oPrintPaletten As Object Implements belteBex._MdeBuildEngine.oPrintPaletten
        Get
            If _realObject.PrintPaletten Is Nothing Then
                Return Nothing
            End If
            Dim progId As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletteDruckCol"
            Return ObjectFactory.Create(progId, New Object() {_realObject.PrintPaletten})
        End Get
    End Property

    ''' <summary>
    ''' The getter wraps the engine's Message without a Nothing check, unlike the object properties
    ''' above. The setter needs the concrete interop AbfMessage class so that GetRealObject can be
    ''' reached.
    ''' </summary>
    Public Property oMessage As OLAbfIBasic90.AbfMessage Implements belteBex._MdeBuildEngine.oMessage
        Get
            Return New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage(_realObject.Message)
        End Get
        Set(value As OLAbfIBasic90.AbfMessage)
            _realObject.Message = CType(value, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject
        End Set
    End Property

    Public Sub Prepare() Implements belteBex._MdeBuildEngine.Prepare
        _realObject.Prepare()
    End Sub


    ''' <summary>
    ''' Always returns a new wrapper, with no Nothing check on BelegResults.
    ''' </summary>
    Public ReadOnly Property oBelegResults As belteBex.MdeBelegResults Implements belteBex._MdeBuildEngine.oBelegResults
        Get
            Return New MdeBelegResults(_realObject.BelegResults)
        End Get
    End Property

    Public Property bSilentMode As Boolean Implements belteBex._MdeBuildEngine.bSilentMode
        Get
            Return _realObject.AutoVerarbeiten
        End Get
        Set(value As Boolean)
            _realObject.AutoVerarbeiten = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only pass-through of the engine's pallet print mode.
    ''' </summary>
    Public ReadOnly Property lDruckmodusPaletten As abaIShared90.DruckModusBerichte Implements belteBex._MdeBuildEngine.lDruckmodusPaletten
        Get
            Return _realObject.DruckModusPaletten
        End Get
    End Property

    ''' <summary>
    ''' Read-only pass-through of the engine's pallet print job id.
    ''' </summary>
    Public ReadOnly Property lPalettenDruckJobId As Integer Implements belteBex._MdeBuildEngine.lPalettenDruckJobId
        Get
            Return _realObject.PalettenDruckJobId
        End Get
    End Property
End Class
