' Exposes a .NET warehouse-booking builder for mobile data capture documents to COM clients by
' wrapping one inner belnetor.OfficeLine.Wawi.MDE.MdeBuildLager instance and forwarding every
' property and method to it. Incoming COM arguments are unwrapped with DirectCast to the concrete
' interop wrapper followed by GetRealObject, and returned inner objects are wrapped in their
' matching interop classes, with Nothing passed straight through. Progress and status events from
' the inner object are caught through the WithEvents field and re-raised with plain parameters.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports OLWI90 = Sagede.OfficeLine.Wawi.BelegEngine.Interop
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Engine.Interop
Imports OLTOOL90 = Sagede.OfficeLine.Wawi.Tools.Interop
Imports Sagede.Core.Tools
Imports belnetor.OfficeLine.Integration

''' <summary>
''' With ClassInterfaceType.None no class interface is generated, so COM clients reach this object
''' only through the interfaces it implements, with _MdeBuildLager as the default interface and
''' __MdeBuildLager as the event source.
''' </summary>
<ProgId("belteBex.MdeBuildLager")>
<ComDefaultInterface(GetType(belteBex._MdeBuildLager))>
<ComSourceInterfaces(GetType(belteBex.__MdeBuildLager))>
<Guid("9065a1eb-7e42-4141-bbc9-0bbdfca1759b")>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdeBuildLager
    Implements belteBex.MdeBuildLager

#Region " Shared Variables "
#End Region

#Region " Object Variables "
    ''' <summary>
    ''' Every member of this class reads or writes through this field, so it must be set before any
    ''' call; a Nothing value makes each forwarded member throw NullReferenceException.
    ''' </summary>
    Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildLager
    ''' <summary>
    ''' Each notification has two declarations: a public event and a private event that implements
    ''' the matching COM event interface member.
    ''' </summary>
    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
    Private Event ComMeterInit As belteBex.__MdeBuildLager_MeterInitEventHandler Implements belteBex.__MdeBuildLager_Event.MeterInit
    Public Event MeterUpdate()
    Private Event ComMeterUpdate As belteBex.__MdeBuildLager_MeterUpdateEventHandler Implements belteBex.__MdeBuildLager_Event.MeterUpdate
    Public Event MeterRemove()
    Private Event ComMeterRemove As belteBex.__MdeBuildLager_MeterRemoveEventHandler Implements belteBex.__MdeBuildLager_Event.MeterRemove
    Public Event StatusInit(ByVal sText As String)
    Private Event ComStatusInit As belteBex.__MdeBuildLager_StatusInitEventHandler Implements belteBex.__MdeBuildLager_Event.StatusInit
    Public Event StatusRemove()
    Private Event ComStatusRemove As belteBex.__MdeBuildLager_StatusRemoveEventHandler Implements belteBex.__MdeBuildLager_Event.StatusRemove

    ''' <summary>
    ''' Unpacks the event arguments into plain values, so for example a meter started with MaxSteps
    ''' 50 arrives as lCount = 50.
    ''' </summary>
    Private Sub _realObject_MeterInit(sender As Object, e As TaskMeterInitEventArgs) Handles _realObject.MeterInit
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub
    Private Sub _realObject_MeterUpdate(sender As Object, e As TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        RaiseEvent MeterUpdate()
    End Sub
    Private Sub _realObject_MeterRemove(sender As Object, e As EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub
    ''' <summary>
    ''' The inner StatusSet event is surfaced under the name StatusInit.
    ''' </summary>
    Private Sub _realObject_StatusInit(sender As Object, e As TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub
    ''' <summary>
    ''' The inner StatusReset event is surfaced under the name StatusRemove.
    ''' </summary>
    Private Sub _realObject_StatusRemove(sender As Object, e As EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub
#End Region

#Region " Constructor & Destructor "
    ''' <summary>
    ''' Used when COM creates the object through its ProgId; the inner builder is new and
    ''' uninitialized until bInitialize is called.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBuildLager()
    End Sub
    ''' <summary>
    ''' Wraps an existing inner builder; assigning the WithEvents field attaches the Handles
    ''' routines above to that instance.
    ''' </summary>
    Public Sub New(realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildLager)
        _realObject = realObject
    End Sub
#End Region

    ''' <summary>
    ''' Gives other .NET wrappers access to the inner builder, in the same way this class unwraps
    ''' its own arguments.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBuildLager
        Return _realObject
    End Function

    Public Property nBelegjahr() As Short Implements belteBex.MdeBuildLager.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
        Set(ByVal value As Short)
            _realObject.Belegjahr = value
        End Set
    End Property

    ''' <summary>
    ''' A new wrapper is constructed on every read, so two reads return distinct COM objects around
    ''' the same inner document.
    ''' </summary>
    Public ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg Implements belteBex.MdeBuildLager.oMdeBeleg
        Get
            If _realObject.MdeBeleg Is Nothing Then Return Nothing
            Return New MdeBeleg(_realObject.MdeBeleg)
        End Get
    End Property

    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdeBuildLager.oErrors
        Get
            If _realObject.Errors Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property

    Public ReadOnly Property oMdeBelegHelper() As belteBex.MdeBelegHelper Implements belteBex.MdeBuildLager.oMdeBelegHelper
        Get
            If _realObject.MdeBelegHelper Is Nothing Then Return Nothing
            Return New MdeBelegHelper(_realObject.MdeBelegHelper)
        End Get
    End Property

    Public Property bAutoVerarbeiten() As Boolean Implements belteBex.MdeBuildLager.bAutoVerarbeiten
        Get
            Return _realObject.AutoVerarbeiten
        End Get
        Set(ByVal value As Boolean)
            _realObject.AutoVerarbeiten = value
        End Set
    End Property

    Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements belteBex.MdeBuildLager.oMdeProtokoll
        Get
            If _realObject.MdeProtokoll Is Nothing Then Return Nothing
            Return New MdeProtokoll(_realObject.MdeProtokoll)
        End Get
    End Property

    Public ReadOnly Property bMitPaletten() As Boolean Implements belteBex.MdeBuildLager.bMitPaletten
        Get
            Return _realObject.MitPaletten
        End Get
    End Property

    Public Property bTrotzWarnungSpeichern() As Boolean Implements belteBex.MdeBuildLager.bTrotzWarnungSpeichern
        Get
            Return _realObject.TrotzWarnungSpeichern
        End Get
        Set(ByVal value As Boolean)
            _realObject.TrotzWarnungSpeichern = value
        End Set
    End Property

    Public Property lReferenzBelId() As Integer Implements belteBex.MdeBuildLager.lReferenzBelId
        Get
            Return _realObject.ReferenzBelId
        End Get
        Set(ByVal value As Integer)
            _realObject.ReferenzBelId = value
        End Set
    End Property

    Public ReadOnly Property oLagerbuchungen() As OLAbfILager90.LagerplatzBuchungen Implements belteBex.MdeBuildLager.oLagerbuchungen
        Get
            If _realObject.Lagerbuchungen Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.LagerplatzBuchungCollection(_realObject.Lagerbuchungen)
        End Get
    End Property

    Public ReadOnly Property oLagerFunctions() As OLAbfILager90.clsAbfLagerFunctions Implements belteBex.MdeBuildLager.oLagerFunctions
        Get
            If _realObject.LagerFunctions Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerFunctions(_realObject.LagerFunctions)
        End Get
    End Property

    ''' <summary>
    ''' The getter wraps the inner job on each read; the setter accepts Nothing to clear the job.
    ''' </summary>
    Public Property oLagerJob() As OLAbfILager90.clsAbfLagerJob Implements belteBex.MdeBuildLager.oLagerJob
        Get
            If _realObject.LagerJob Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerJob(_realObject.LagerJob)
        End Get
        Set(ByVal value As OLAbfILager90.clsAbfLagerJob)
            If value Is Nothing Then
                _realObject.LagerJob = Nothing
            Else
                ' Only an AbfLagerJob wrapper can be unwrapped here; any other implementation of
                ' clsAbfLagerJob causes DirectCast to throw InvalidCastException.
                _realObject.LagerJob = DirectCast(value, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerJob).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' The pallet wrapper is created at run time from a type name through ObjectFactory.Create and
    ''' returned as Object, so COM callers bind to it late.
    ''' </summary>
    Public ReadOnly Property oQuellPaletten() As Object Implements belteBex.MdeBuildLager.oQuellPaletten
        Get
            If _realObject.QuellPaletten Is Nothing Then Return Nothing
            Dim strType As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"
            Return ObjectFactory.Create(strType, _realObject.QuellPaletten)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same wrapper type name as oQuellPaletten, applied to the target pallets.
    ''' </summary>
    Public ReadOnly Property oZielPaletten() As Object Implements belteBex.MdeBuildLager.oZielPaletten
        Get
            If _realObject.ZielPaletten Is Nothing Then Return Nothing
            Dim strType As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"
            Return ObjectFactory.Create(strType, _realObject.ZielPaletten)
        End Get
    End Property

    ''' <summary>
    ''' Uses a different wrapper type name from the source and target pallets, applied to the pallet
    ''' print collection.
    ''' </summary>
    Public ReadOnly Property oPrintPaletten() As Object Implements belteBex.MdeBuildLager.oPrintPaletten
        Get
            If _realObject.PrintPaletten Is Nothing Then Return Nothing
            Dim strType As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletteDruckCol"
            Return ObjectFactory.Create(strType, _realObject.PrintPaletten)
        End Get
    End Property

    ''' <summary>
    ''' Each interop argument must be the concrete wrapper type named in its DirectCast, otherwise
    ''' InvalidCastException is thrown before the inner Initialize runs; the Boolean result and any
    ''' errors collected in the passed ErrorCollection come from the inner builder.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean Implements belteBex.MdeBuildLager.bInitialize
        Return _realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nBelegjahr, DirectCast(mdeBeleg, belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg).GetRealObject, DirectCast(Errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject, bAutoVerarbeiten)
    End Function

    ''' <summary>
    ''' The add-in object is passed to the inner builder as is, without unwrapping.
    ''' </summary>
    Public Function bInitBeleg(ByVal addIn As Object) As Boolean Implements belteBex.MdeBuildLager.bInitBeleg
        Return _realObject.InitBeleg(addIn)
    End Function

    ''' <summary>
    ''' The position must be an MdeBelegPosition wrapper so that it can be unwrapped.
    ''' </summary>
    Public Function bAddPosition(ByVal mdePos As belteBex.MdeBelegPosition) As Boolean Implements belteBex.MdeBuildLager.bAddPosition
        Return _realObject.AddPosition(DirectCast(mdePos, MdeBelegPosition).GetRealObject)
    End Function

    ''' <summary>
    ''' Returns Nothing when the inner builder creates no booking; otherwise returns the booking
    ''' wrapped as AbfLagerplatzBuchung.
    ''' </summary>
    Public Function oAddLagerbuchung(ByVal mdePos As belteBex.MdeBelegPosition, ByVal lagerbewegungsart As String, ByVal bewegungsdatum As Date, ByVal referenz As String) As OLAbfILager90.clsAbfLagerplatzBuchung Implements belteBex.MdeBuildLager.oAddLagerbuchung
        ' Both string arguments from COM go through COMInteropHelper.HandleString before they are
        ' forwarded.
        Call COMInteropHelper.HandleString(lagerbewegungsart)
        Call COMInteropHelper.HandleString(referenz)
        Dim result As Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung = _realObject.AddLagerbuchung(DirectCast(mdePos, MdeBelegPosition).GetRealObject, lagerbewegungsart, bewegungsdatum, referenz)
        If result Is Nothing Then Return Nothing
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung(result)
    End Function

    Public Function bSaveLagerbuchungen(ByVal useOwnTransaction As Boolean, ByVal silentValidation As Boolean) As Boolean Implements belteBex.MdeBuildLager.bSaveLagerbuchungen
        ' The result is the Boolean returned by the inner SaveLagerbuchungen call.
        Return _realObject.SaveLagerbuchungen()
    End Function

    Public Sub SaveErrors() Implements belteBex.MdeBuildLager.SaveErrors
        Call _realObject.SaveErrors()
    End Sub

    ''' <summary>
    ''' Forwards to the inner MdeBelegVorbereiten and returns its Boolean result.
    ''' </summary>
    Public Function bMdeBelegVorbereiten() As Boolean Implements belteBex.MdeBuildLager.bMdeBelegVorbereiten
        Return _realObject.MdeBelegVorbereiten
    End Function

    ''' <summary>
    ''' This property implements no interface member, so COM clients using the declared interfaces
    ''' cannot see it; only .NET code holding the class can read it.
    ''' </summary>
    Public ReadOnly Property lDruckmodusPaletten() As abaIShared90.DruckModusBerichte
        Get
            Return _realObject.DruckmodusPaletten
        End Get
    End Property

    ''' <summary>
    ''' Like lDruckmodusPaletten, this property is outside the COM interfaces; it reads the pallet
    ''' print job id from the inner builder.
    ''' </summary>
    Public ReadOnly Property lPalettenDruckJobId() As Integer
        Get
            Return _realObject.PalettenDruckJobId
        End Get
    End Property
End Class
