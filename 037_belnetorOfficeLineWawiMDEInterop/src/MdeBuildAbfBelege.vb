' Exposes a .NET document-building object to COM clients by wrapping it and forwarding every call,
' property access and event to it. The wrapped instance lives in `_realObject` and is either
' created fresh or handed in by another wrapper. Events from the inner object are caught through
' `Handles` clauses, their event-args objects are flattened into plain parameters, and they are
' raised again under COM-facing names. Properties that return inner objects wrap them in matching
' interop wrappers on each read. Setters and methods unwrap incoming wrappers with `DirectCast`
' and `GetRealObject` before delegating.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' `ClassInterfaceType.None` means COM clients see only `_MdeBuildAbfBelege` as the default
''' interface, with `__MdeBuildAbfBelege` as the event source. The ProgId and Guid are how
''' registered clients locate the class, so changing them breaks existing callers.
''' </summary>
<ProgId("belteBex.MdeBuildAbfBelege"), _
 ComDefaultInterface(GetType(belteBex._MdeBuildAbfBelege)), _
 ComSourceInterfaces(GetType(belteBex.__MdeBuildAbfBelege)), _
 Guid("A0833BAE-E62B-47FF-B2B6-B8968BBB9DAE"), _
 ClassInterface(ClassInterfaceType.None)> _
Public Class MdeBuildAbfBelege
    Implements belteBex.MdeBuildAbfBelege
    ''' <summary>
    ''' `WithEvents` is what makes the `Handles` clauses below work: every object assigned here is
    ''' hooked up to them automatically. Every member dereferences this field, so a Nothing passed
    ''' to the second constructor surfaces later as a `NullReferenceException`.
    ''' </summary>
    Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildAbfBelege
    Public Delegate Sub MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Shadows Event MeterInit As MeterInitEventHandler
    Private Event MeterInit1 As belteBex.__MdeBuildAbfBelege_MeterInitEventHandler Implements belteBex.__MdeBuildAbfBelege_Event.MeterInit
    ''' <summary>
    ''' Drops the sender and splits the inner event args into message text and step count, so COM
    ''' handlers receive plain values.
    ''' </summary>
    Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub
    Public Delegate Sub MeterUpdateEventHandler()
    Public Shadows Event MeterUpdate As MeterUpdateEventHandler
    Private Event MeterUpdate1 As belteBex.__MdeBuildAbfBelege_MeterUpdateEventHandler Implements belteBex.__MdeBuildAbfBelege_Event.MeterUpdate
    ''' <summary>
    ''' The update args are ignored, so COM listeners get only a tick with no payload.
    ''' </summary>
    Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        RaiseEvent MeterUpdate()
    End Sub
    Public Delegate Sub MeterRemoveEventHandler()
    Public Shadows Event MeterRemove As MeterRemoveEventHandler
    Private Event MeterRemove1 As belteBex.__MdeBuildAbfBelege_MeterRemoveEventHandler Implements belteBex.__MdeBuildAbfBelege_Event.MeterRemove
    Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub
    Public Delegate Sub StatusInitEventHandler(ByVal sText As String)
    Public Shadows Event StatusInit As StatusInitEventHandler
    Private Event StatusInit1 As belteBex.__MdeBuildAbfBelege_StatusInitEventHandler Implements belteBex.__MdeBuildAbfBelege_Event.StatusInit
    ''' <summary>
    ''' The inner event is named `StatusSet` but is re-raised as `StatusInit`, so search for both
    ''' names when tracing status handling.
    ''' </summary>
    Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub
    Public Delegate Sub StatusRemoveEventHandler()
    Public Shadows Event StatusRemove As StatusRemoveEventHandler
    Private Event StatusRemove1 As belteBex.__MdeBuildAbfBelege_StatusRemoveEventHandler Implements belteBex.__MdeBuildAbfBelege_Event.StatusRemove
    ''' <summary>
    ''' The inner `StatusReset` event is surfaced under the name `StatusRemove`.
    ''' </summary>
    Private Sub _realObject_StatusRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub
    ''' <summary>
    ''' Used by COM activation through the ProgId, so each COM-created instance owns a brand-new
    ''' inner object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBuildAbfBelege()
    End Sub
    ''' <summary>
    ''' Lets other wrappers expose an inner object they already hold without creating a new one.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildAbfBelege)
        MyBase.New()
        _realObject = realObject
    End Sub
    ''' <summary>
    ''' Gives other wrappers the unwrapped object, in the same way `bInitialize` unwraps the
    ''' document and error wrappers it receives.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBuildAbfBelege
        Return _realObject
    End Function
    Public Property nBelegjahr() As Short Implements belteBex.MdeBuildAbfBelege.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
        Set(ByVal Value As Short)
            _realObject.Belegjahr = Value
        End Set
    End Property
    ''' <summary>
    ''' A new wrapper is built on every read, so two reads return different COM objects over the
    ''' same inner document. Nothing on the inner side passes through as Nothing.
    ''' </summary>
    Public ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg Implements belteBex.MdeBuildAbfBelege.oMdeBeleg
        Get
            If _realObject.MdeBeleg Is Nothing Then
                Return Nothing
            Else
                Return New MdeBeleg(_realObject.MdeBeleg)
            End If
        End Get
    End Property
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdeBuildAbfBelege.oErrors
        Get
            If _realObject.Errors Is Nothing Then
                Return Nothing
            Else
                ' Returns the `Sagede.OfficeLine.Interop90` wrapper class typed as the
                ' `OLSysIInterop90` interface.
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
            End If
        End Get
    End Property
    Public ReadOnly Property oMdeBelegHelper() As belteBex.MdeBelegHelper Implements belteBex.MdeBuildAbfBelege.oMdeBelegHelper
        Get
            If _realObject.MdeBelegHelper Is Nothing Then
                Return Nothing
            Else
                Return New MdeBelegHelper(_realObject.MdeBelegHelper)
            End If
        End Get
    End Property
    Public Property oBeleg() As OLAbfIBeleg90.AbfBeleg Implements belteBex.MdeBuildAbfBelege.oBeleg
        Get
            If _realObject.Beleg Is Nothing Then
                Return Nothing
            Else
                ' Same wrap-per-read pattern as the other object properties.
                Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(_realObject.Beleg)
            End If
        End Get
        Set(ByVal Value As OLAbfIBeleg90.AbfBeleg)
            ' Nothing clears the inner document. Any other value must be the concrete
            ' `Interop90.AbfBeleg` wrapper, because `DirectCast` throws `InvalidCastException` for
            ' any other implementation of the interface.
            If Value Is Nothing Then
                _realObject.Beleg = Nothing
            Else
                _realObject.Beleg = DirectCast(Value, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject
            End If
        End Set
    End Property
    Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements belteBex.MdeBuildAbfBelege.oMdeProtokoll
        Get
            If _realObject.MdeProtokoll Is Nothing Then
                Return Nothing
            Else
                Return New MdeProtokoll(_realObject.MdeProtokoll)
            End If
        End Get
    End Property
    Public Property bAutoVerarbeiten() As Boolean Implements belteBex.MdeBuildAbfBelege.bAutoVerarbeiten
        Get
            Return _realObject.AutoVerarbeiten
        End Get
        Set(ByVal Value As Boolean)
            _realObject.AutoVerarbeiten = Value
        End Set
    End Property
    Public ReadOnly Property bMitPaletten() As Boolean Implements belteBex.MdeBuildAbfBelege.bMitPaletten
        Get
            Return _realObject.MitPaletten
        End Get
    End Property
    Public Property bTrotzWarnungSpeichern() As Boolean Implements belteBex.MdeBuildAbfBelege.bTrotzWarnungSpeichern
        Get
            Return _realObject.TrotzWarnungSpeichern
        End Get
        Set(ByVal Value As Boolean)
            _realObject.TrotzWarnungSpeichern = Value
        End Set
    End Property
    ''' <summary>
    ''' Result is typed as `Object`, so COM callers bind to it late.
    ''' </summary>
    Public ReadOnly Property oQuellPaletten() As Object Implements belteBex.MdeBuildAbfBelege.oQuellPaletten
        Get
            If _realObject.QuellPaletten Is Nothing Then
                Return Nothing
            Else
                Dim params(0) As Object

                params(0) = _realObject.QuellPaletten
                ' `ObjectFactory.Create` gets the wrapper's type name and a one-element argument
                ' array holding the inner collection.
                Return belnetor.OfficeLine.Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten", params)
            End If
        End Get
    End Property
    Public ReadOnly Property oZielPaletten() As Object Implements belteBex.MdeBuildAbfBelege.oZielPaletten
        Get
            If _realObject.ZielPaletten Is Nothing Then
                Return Nothing
            Else
                ' Same pattern as `oQuellPaletten`, building the argument array inline.
                Return belnetor.OfficeLine.Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten", _
                New Object() {_realObject.ZielPaletten})
            End If
        End Get
    End Property
    Public ReadOnly Property oPrintPaletten() As Object Implements belteBex.MdeBuildAbfBelege.oPrintPaletten
        Get
            If _realObject.PrintPaletten Is Nothing Then
                Return Nothing
            Else
                ' Uses a different wrapper type name than the two properties above, matching the
                ' print collection.
                Return belnetor.OfficeLine.Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletteDruckCol", _
                New Object() {_realObject.PrintPaletten})
            End If
        End Get
    End Property
    Public Property lReferenzBelId() As Integer Implements belteBex.MdeBuildAbfBelege.lReferenzBelId
        Get
            Return _realObject.ReferenzBelId
        End Get
        Set(ByVal Value As Integer)
            _realObject.ReferenzBelId = Value
        End Set
    End Property
    ''' <summary>
    ''' Three arguments are unwrapped from their concrete wrapper classes; the year and the flag are
    ''' passed as given. A Nothing wrapper makes `DirectCast` yield Nothing, so the following
    ''' `GetRealObject` call throws `NullReferenceException`. A foreign implementation of an
    ''' interface throws `InvalidCastException` instead.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean Implements belteBex.MdeBuildAbfBelege.bInitialize
        Return _realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nBelegjahr, DirectCast(mdeBeleg, MdeBeleg).GetRealObject, DirectCast(Errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject, bAutoVerarbeiten)
    End Function
    Public Function bAddPosition(ByVal mdePos As belteBex.MdeBelegPosition, ByVal zusammenfassen As Boolean) As Boolean Implements belteBex.MdeBuildAbfBelege.bAddPosition
        ' The two middle parameters of the inner `AddPosition` are always passed as Nothing, so
        ' COM callers can only control the position and the merge flag.
        Return _realObject.AddPosition(DirectCast(mdePos, MdeBelegPosition).GetRealObject(), Nothing, Nothing, zusammenfassen)
    End Function
    Public Function bSaveBeleg(ByVal silentValidation As Boolean, ByVal useOwnTransaction As Boolean) As Boolean Implements belteBex.MdeBuildAbfBelege.bSaveBeleg
        ' Both flags and the Boolean result pass through unchanged.
        Return _realObject.SaveBeleg(silentValidation, useOwnTransaction)
    End Function
    Public Overloads Sub UpdateBelegStatus(ByVal istVerarbeitet As Boolean) Implements belteBex.MdeBuildAbfBelege.UpdateBelegStatus
        _realObject.UpdateBelegStatus(istVerarbeitet)
    End Sub
    Public Overloads Function bInitBeleg(ByVal addIn As Object) As Boolean Implements belteBex.MdeBuildAbfBelege.bInitBeleg
        ' The add-in reference is forwarded as an untyped object without any unwrapping.
        Return _realObject.InitBeleg(addIn)
    End Function
    Public Function bMdeBelegVorbereiten() As Boolean Implements belteBex.MdeBuildAbfBelege.bMdeBelegVorbereiten
        Return _realObject.MdeBelegVorbereiten
    End Function
    Public Sub SaveErrors() Implements belteBex.MdeBuildAbfBelege.SaveErrors
        _realObject.SaveErrors()
    End Sub
    ''' <summary>
    ''' The enum value comes from the inner object and is returned as-is, with no conversion.
    ''' </summary>
    Public ReadOnly Property lDruckmodusPaletten() As abaIShared90.DruckModusBerichte Implements belteBex.MdeBuildAbfBelege.lDruckmodusPaletten
        Get
            Return _realObject.DruckmodusPaletten
        End Get
    End Property
    Public ReadOnly Property lPalettenDruckJobId() As Integer Implements belteBex.MdeBuildAbfBelege.lPalettenDruckJobId
        Get
            Return _realObject.PalettenDruckJobId
        End Get
    End Property
End Class
