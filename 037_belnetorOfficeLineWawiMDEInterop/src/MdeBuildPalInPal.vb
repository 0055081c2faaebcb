' Exposes an engine object to COM clients by holding one instance in _realObject and forwarding
' every property, method and event to it. Engine events are caught through Handles clauses and
' raised again as COM events whose arguments are flattened to plain values. Properties returning
' engine objects pass Nothing through unchanged and otherwise build a fresh interop wrapper on
' each read. bInitialize unwraps its interop arguments back to engine objects before forwarding,
' so callers must pass instances of the matching wrapper classes.
Imports Sagede.OfficeLine.Engine
Imports belteBex

<System.Runtime.InteropServices.ProgId("belteBex.MdeBuildPalInPal"), System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBuildPalInPal)), System.Runtime.InteropServices.ComSourceInterfaces(GetType(belteBex.__MdeBuildPalInPal)), System.Runtime.InteropServices.Guid("682f6a0e-39c6-44b4-96ba-6ed0ea5a79a5"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class MdeBuildPalInPal
	Implements belteBex.MdeBuildPalInPal

	''' <summary>
	''' WithEvents makes the Handles clauses below bind to whatever instance either constructor
	''' assigns; if Nothing is passed in, every forwarding member throws NullReferenceException when
	''' used.
	''' </summary>
	Private WithEvents _realObject As Wawi.MDE.MdeBuildPalInPal

#Region "Events"
	Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
	Private Event MeterInit1 As belteBex.__MdeBuildPalInPal_MeterInitEventHandler Implements belteBex.__MdeBuildPalInPal_Event.MeterInit

	Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As TaskMeterInitEventArgs) Handles _realObject.MeterInit
		' The engine's event-args object is reduced to its Message and MaxSteps values, so COM
		' handlers receive only a caption and a step count.
		RaiseEvent MeterInit(e.Message, e.MaxSteps)
	End Sub

	Public Event MeterUpdate()
	Private Event MeterUpdate1 As belteBex.__MdeBuildPalInPal_MeterUpdateEventHandler Implements belteBex.__MdeBuildPalInPal_Event.MeterUpdate

	Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
		' No data from the engine arguments is forwarded; subscribers only learn that one step has
		' passed.
		RaiseEvent MeterUpdate()
	End Sub

	Public Event MeterRemove()
	Private Event MeterRemove1 As belteBex.__MdeBuildPalInPal_MeterRemoveEventHandler Implements belteBex.__MdeBuildPalInPal_Event.MeterRemove

	Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As EventArgs) Handles _realObject.MeterRemove
		RaiseEvent MeterRemove()
	End Sub

	Public Event StatusInit(ByVal sText As String)
	Private Event StatusInit1 As belteBex.__MdeBuildPalInPal_StatusInitEventHandler Implements belteBex.__MdeBuildPalInPal_Event.StatusInit

	''' <summary>
	''' The engine's StatusSet event is surfaced to COM under the name StatusInit, carrying only its
	''' message text.
	''' </summary>
	Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As TaskStatusSetEventArgs) Handles _realObject.StatusSet
		RaiseEvent StatusInit(e.Message)
	End Sub

	Public Event StatusRemove()
	Private Event StatusRemove1 As belteBex.__MdeBuildPalInPal_StatusRemoveEventHandler Implements belteBex.__MdeBuildPalInPal_Event.StatusRemove

	''' <summary>
	''' The engine's StatusReset event is surfaced to COM under the name StatusRemove.
	''' </summary>
	Private Sub _realObject_StatusRemove(ByVal sender As Object, ByVal e As EventArgs) Handles _realObject.StatusReset
		RaiseEvent StatusRemove()
	End Sub
#End Region

	Public Sub New()
		_realObject = New Wawi.MDE.MdeBuildPalInPal
	End Sub

	''' <summary>
	''' Wraps an engine instance created elsewhere, so both sides share it and its events also reach
	''' this wrapper's subscribers.
	''' </summary>
	Public Sub New(ByVal realObject As Wawi.MDE.MdeBuildPalInPal)
		_realObject = realObject
	End Sub

	''' <summary>
	''' Lets other wrappers reach the engine instance directly, the same way bInitialize unwraps its
	''' MdeBeleg argument.
	''' </summary>
	Public Function GetRealObject() As Wawi.MDE.MdeBuildPalInPal
		Return _realObject
	End Function

	Public Property nBelegjahr() As Short Implements belteBex.MdeBuildBaseCore.nBelegjahr
		Get
			Return _realObject.Belegjahr
		End Get
		Set(ByVal Value As Short)
			_realObject.Belegjahr = Value
		End Set
	End Property

	Public ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg Implements belteBex.MdeBuildBaseCore.oMdeBeleg
		Get
			If _realObject.MdeBeleg Is Nothing Then Return Nothing
			' A new wrapper is built on every read, so two reads return two distinct wrapper
			' instances.
			Return New MdeBeleg(_realObject.MdeBeleg)
		End Get
	End Property

	Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdeBuildBaseCore.oErrors
		Get
			If _realObject.Errors Is Nothing Then Return Nothing
			' The engine error collection is wrapped in the interop ErrorCollection class, the
			' same concrete type that bInitialize later casts back.
			Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
		End Get
	End Property
	Public Property bAutoVerarbeiten() As Boolean Implements belteBex.MdeBuildBaseCore.bAutoVerarbeiten
		Get
			Return _realObject.AutoVerarbeiten
		End Get
		Set(ByVal Value As Boolean)
			_realObject.AutoVerarbeiten = value
		End Set
	End Property

	Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements belteBex.MdeBuildBaseCore.oMdeProtokoll
		Get
			If _realObject.MdeProtokoll Is Nothing Then Return Nothing
			Return New MdeProtokoll(_realObject.MdeProtokoll)
		End Get
	End Property

	Public ReadOnly Property bMitPaletten() As Boolean Implements belteBex.MdeBuildBaseCore.bMitPaletten
		Get
			Return _realObject.MitPaletten
		End Get
	End Property

	Public ReadOnly Property oQuellPaletten() As Object Implements belteBex.MdeBuildBaseCore.oQuellPaletten
		Get
			If _realObject.QuellPaletten Is Nothing Then Return Nothing
            ' The engine collection is passed to Integration.ObjectFactory.Create together with a
            ' type name string; because the property is typed Object, COM clients use the result
            ' late-bound.
            Return Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten", _realObject.QuellPaletten)
		End Get
	End Property

	Public Overloads ReadOnly Property oZielPaletten() As Object Implements belteBex.MdeBuildBaseCore.oZielPaletten
		Get
			If _realObject.ZielPaletten Is Nothing Then Return Nothing
            Return Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten", _realObject.ZielPaletten)
		End Get
	End Property

	Public ReadOnly Property oPrintPaletten() As Object Implements belteBex.MdeBuildBaseCore.oPrintPaletten
		Get
			If _realObject.PrintPaletten Is Nothing Then Return Nothing
            ' Same pattern as the source and target properties, but with a different type name
            ' string for the print collection.
            Return Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletteDruckCol", _realObject.PrintPaletten)
		End Get
	End Property

	Public Property lReferenzBelId() As Integer Implements belteBex.MdeBuildBase.lReferenzBelId
		Get
			Return _realObject.ReferenzBelId
		End Get
		Set(ByVal Value As Integer)
			_realObject.ReferenzBelId = Value
		End Set
	End Property

	Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean Implements belteBex.MdeBuildPalInPal.bInitialize
		' Each CType expects the concrete wrapper class behind the interface. An argument of
		' another implementing class throws InvalidCastException, and a Nothing argument makes the
		' following GetRealObject call throw NullReferenceException.
		Return _realObject.Initialize(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nBelegjahr, CType(mdeBeleg, MdeBeleg).GetRealObject(), CType(Errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject, bAutoVerarbeiten)
	End Function

	Public Function bInitBeleg(ByVal addIn As Object) As Object Implements belteBex.MdeBuildBase.bInitBeleg
		' Unlike bInitialize, the addIn argument is passed to the engine exactly as received,
		' without any unwrapping.
		Return _realObject.bInitBeleg(addIn)
	End Function

	Public Function bSavePaletten(ByVal useOwnTransaction As Boolean, ByVal silentValidation As Boolean) As Boolean Implements belteBex.MdeBuildPalInPal.bSavePaletten
		' Both flags go to the engine unchanged, and its Boolean result is returned directly.
		Return _realObject.SavePaletten(useOwnTransaction, silentValidation)
	End Function

	Public Sub SaveErrors() Implements belteBex.MdeBuildBaseCore.SaveErrors
		_realObject.SaveErrors()
	End Sub

	Public ReadOnly Property lDruckmodusPaletten() As abaIShared90.DruckModusBerichte Implements belteBex.MdeBuildBaseCore.lDruckmodusPaletten
		Get
			Return _realObject.DruckmodusPaletten
		End Get
	End Property

	Public ReadOnly Property lPalettenDruckJobId() As Integer Implements belteBex.MdeBuildBase.lPalettenDruckJobId
		Get
			Return _realObject.PalettenDruckJobId
		End Get
	End Property

End Class
