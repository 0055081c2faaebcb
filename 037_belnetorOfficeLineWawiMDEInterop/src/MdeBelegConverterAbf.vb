' A COM-visible wrapper lets COM clients use an MdeBelegConverterAbfBelege instance through the
' belteBex interfaces. Each property and method forwards to that held instance. Objects it returns
' are wrapped in new interop wrappers, and incoming wrappers are unwrapped with GetRealObject
' before they are passed on. Events from the held instance are caught through WithEvents and
' raised again with plain argument lists. Every string argument that is forwarded first goes
' through COMInteropHelper.HandleString.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports abaIShared90
Imports OLAbfIBasic90
Imports OLAbfITool90
Imports OLSysIInterop90
Imports belteBex
Imports Sagede.Core.Tools

''' <summary>
''' The GUID, ProgId and ClassInterfaceType.None fix how COM finds the class: clients see
''' _MdeBelegConverterAbf as its default interface and __MdeBelegConverterAbf as its event source,
''' not an interface generated from the public members.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("belteBex.MdeBelegConverterAbf"),  _
 System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(belteBex._MdeBelegConverterAbf)),  _
 System.Runtime.InteropServices.ComSourceInterfacesAttribute(GetType(belteBex.__MdeBelegConverterAbf)),  _
 System.Runtime.InteropServices.GuidAttribute("f48deab1-6cd1-44e9-b17e-455b53c60f13"),  _
 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)>  _
Public Class MdeBelegConverterAbf
	Implements belteBex.MdeBelegConverterAbf
	
	#Region "realObject"
	
	''' <summary>
	''' Instance this Interop-Class manage all calls
	''' </summary>
	Private WithEvents _realObject As MdeBelegConverterAbfBelege
	
	#End Region
	
	#Region "Constructor"
	
	''' <summary>
	''' Wrapper-Klasse instanzieren
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		
		'Instanz auf das echte klassenobjekt festlegen
		Me._realObject = New MdeBelegConverterAbfBelege
		
	End Sub
	
	''' <summary>
	''' Wapper-Klasse mit einem Objekt intiialisieren
	''' </summary>
	''' <param name="realObject">Das interne Realobjekt für die Wrapper-Klasse</param>
	''' <remarks></remarks>
	Public Sub New(ByVal realObject As MdeBelegConverterAbfBelege)
		' The given instance is stored without a null check, so a Nothing here makes every later
		' member fail when it reaches _realObject; assigning the WithEvents field also hooks the
		' Handles methods below to this instance.
		Me._realObject = realObject
	End Sub
	
	''' <summary>
	''' Hands out the same instance this wrapper holds, so other wrappers can unwrap it the way this
	''' class unwraps MdeBeleg and ErrorCollection.
	''' </summary>
	Public Function GetRealObject() As MdeBelegConverterAbfBelege
		Return Me._realObject
	End Function
	
	#End Region
	
	#Region "Events"
	
	''' <summary>
	''' The handlers below raise these public events; they use the COM-friendly signatures, with no
	''' sender or EventArgs.
	''' </summary>
	Public Event MessageBox(ByVal messageNumber As Integer, ByVal data As Object, ByRef result As Short)
	
	Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
	
	Public Event MeterRemove()
	
	Public Event MeterUpdate()
	
	Public Event StatusInit(ByVal sText As String)
	
	Public Event StatusRemove()
	
	''' <summary>
	''' These private events implement the members of the COM source interface under separate names,
	''' so they do not clash with the public events above.
	''' </summary>
	Private Event MessageBox1 As __MdeBelegConverterAbf_MessageBoxEventHandler Implements __MdeBelegConverterAbf_Event.MessageBox
	
	Private Event MeterInit1 As __MdeBelegConverterAbf_MeterInitEventHandler Implements __MdeBelegConverterAbf_Event.MeterInit
	
	Private Event MeterRemove1 As __MdeBelegConverterAbf_MeterRemoveEventHandler Implements __MdeBelegConverterAbf_Event.MeterRemove
	
	Private Event MeterUpdate1 As __MdeBelegConverterAbf_MeterUpdateEventHandler Implements __MdeBelegConverterAbf_Event.MeterUpdate
	
	Private Event StatusInit1 As __MdeBelegConverterAbf_StatusInitEventHandler Implements __MdeBelegConverterAbf_Event.StatusInit
	
	Private Event StatusRemove1 As __MdeBelegConverterAbf_StatusRemoveEventHandler Implements __MdeBelegConverterAbf_Event.StatusRemove
	
	''' <summary>
	''' Result is passed ByRef so a subscriber can answer the message box; VB copies the handler's
	''' value back into e.Result after the call if that property is writable.
	''' </summary>
	Private Sub _realobject_MessageBox(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs) Handles _realObject.MessageBox
		RaiseEvent MessageBox(e.MessageNumber, e.Data, e.Result)
	End Sub
	
	Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
		RaiseEvent MeterInit(e.Message, e.MaxSteps)
	End Sub
	
	Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As EventArgs) Handles _realObject.MeterRemove
		RaiseEvent MeterRemove()
	End Sub
	
	''' <summary>
	''' The step information in TaskMeterUpdateEventArgs is dropped, so COM subscribers only get a
	''' signal to advance the meter.
	''' </summary>
	Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
		RaiseEvent MeterUpdate()
	End Sub
	
	''' <summary>
	''' StatusSet and StatusReset on the held object map to the COM names StatusInit and
	''' StatusRemove.
	''' </summary>
	Private Sub _realObject_StatusSet(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
		RaiseEvent StatusInit(e.Message)
	End Sub
	
	Private Sub _realObject_StatusReset(ByVal sender As Object, ByVal e As EventArgs) Handles _realObject.StatusReset
		RaiseEvent StatusRemove()
	End Sub
	
	#End Region
	
	#Region "Properties"
	
	Public Property nBelegjahr() As Short Implements _MdeBelegConverterAbf.nBelegjahr
		Get
			
			Return _realObject.Belegjahr
			
		End Get
		Set(ByVal Value As Short)
			
			_realObject.Belegjahr = Value
			
		End Set
	End Property
	
	Public ReadOnly Property oMdeBelegArt() As belteBex.MdeBelegart Implements _MdeBelegConverterAbf.oMdeBelegArt
		Get
			
			' Each read builds a new MdeBelegart wrapper around the current object, so two reads
			' give two wrapper instances; Nothing stays Nothing rather than becoming an empty
			' wrapper.
			If _realObject.MdeBelegart Is Nothing Then
				Return Nothing
			Else
				Return New MdeBelegart(_realObject.MdeBelegart)
			End If
			
		End Get
	End Property
	
	Public ReadOnly Property lErfassungsart() As OLAbfITool90.AbfErfassungsart Implements _MdeBelegConverterAbf.lErfassungsart
		Get
			
			Return _realObject.Erfassungsart
			
		End Get
	End Property
	
	Public ReadOnly Property lModeAutoFreigabe() As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES Implements _MdeBelegConverterAbf.lModeAutoFreigabe
		Get
			
			Return _realObject.ModeAutoFreigabe
			
		End Get
	End Property
	
	Public ReadOnly Property bSuppressMessages() As Boolean Implements _MdeBelegConverterAbf.bSuppressMessages
		Get
			
			Return _realObject.SuppressMessages
			
		End Get
	End Property
	
	Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements _MdeBelegConverterAbf.oMdeProtokoll
		Get
			
			If _realObject.MdeProtokoll Is Nothing Then
				Return Nothing
			Else
				Return New MdeProtokoll(_realObject.MdeProtokoll)
			End If
			
		End Get
	End Property
	
	Public Property oErrors() As OLSysIInterop90.ErrorCollection Implements _MdeBelegConverterAbf.oErrors
		Get
			
			If _realObject.Errors Is Nothing Then
				Return Nothing
			Else
				Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
			End If
			
		End Get
		Set(ByVal Value As OLSysIInterop90.ErrorCollection)
			
			' The value is cast to the concrete Interop90.ErrorCollection, so another
			' implementation gives an InvalidCastException, and a Nothing value fails when
			' GetRealObject is called on it.
			_realObject.Errors = CType(Value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
			
		End Set
	End Property
	
	Public Property oMdeBeleg() As belteBex.MdeBeleg Implements _MdeBelegConverterAbf.oMdeBeleg
		Get
			
			If _realObject.MdeBeleg Is Nothing Then
				Return Nothing
			Else
				Return New MdeBeleg(_realObject.MdeBeleg)
			End If
			
		End Get
		Set(ByVal Value As belteBex.MdeBeleg)
			
			' Unlike oErrors, Nothing is handled here: it clears the held document instead of
			' being unwrapped.
			If Value Is Nothing Then
				_realObject.MdeBeleg = Nothing
			Else
				_realObject.MdeBeleg = CType(Value, MdeBeleg).GetRealObject()
			End If
			
		End Set
	End Property
	
	Public Property sTimestampText() As String Implements _MdeBelegConverterAbf.sTimestampText
		Get
			
			Return _realObject.TimestampText
			
		End Get
		Set(ByVal Value As String)
			
			' HandleString prepares the COM string before it is stored, the same step each
			' forwarding method takes for its string parameters.
			COMInteropHelper.HandleString(Value)
			
			_realObject.TimestampText = Value
			
		End Set
	End Property
	
	Public Property bTimestampsEnabled() As Boolean Implements _MdeBelegConverterAbf.bTimestampsEnabled
		Get
			
			Return _realObject.TimestampsEnabled
			
		End Get
		Set(ByVal Value As Boolean)
			
			' The interface gives the timestamp settings a setter, but they are read-only here:
			' any assignment throws NotSupportedException, and only the held object sets them.
			Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
			
		End Set
	End Property
	
	Public Property lTimestampLocation() As belteBex.MDE_TIMESTAMP_LOCATIONS Implements _MdeBelegConverterAbf.lTimestampLocation
		Get
			
			Return _realObject.TimestampLocation
			
		End Get
		Set(ByVal Value As belteBex.MDE_TIMESTAMP_LOCATIONS)
			
			Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
			
		End Set
	End Property
	
	Public Property sTimestampFilename() As String Implements _MdeBelegConverterAbf.sTimestampFilename
		Get
			
			Return _realObject.TimestampFilename
			
		End Get
		Set(ByVal Value As String)
			
			Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
			
		End Set
	End Property
	
	Public Property sTimestampDir() As String Implements _MdeBelegConverterAbf.sTimestampDir
		Get
			
			Return _realObject.TimestampDir
			
		End Get
		Set(ByVal Value As String)
			
			Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
			
		End Set
	End Property
	
	Public ReadOnly Property oPrintAbfBelege() As belteBex.AbfBelege Implements _MdeBelegConverterAbf.oPrintAbfBelege
		Get
			
			' Unlike the other object getters, there is no Nothing check, and each read wraps the
			' current collection in a new AbfBelege.
			Return New AbfBelege(_realObject.PrintAbfBelege)
			
		End Get
	End Property
	
	Public ReadOnly Property oPrintMdeBelege() As belteBex.MdeBelege Implements _MdeBelegConverterAbf.oPrintMdeBelege
		Get
			
			Return New MdeBelege(_realObject.PrintMdeBelege)
			
		End Get
	End Property
	
	Public Property oFilter() As abaIShared90.abaFilterCol Implements _MdeBelegConverterAbf.oFilter
		Get
			
			' The filter is wrapped anew on each read. Clients change the existing filter through
			' the returned collection, because assigning a new one throws.
			Return New belnetor.OfficeLine.Shared.Interop.FilterCollection(_realObject.Filter)
			
		End Get
		Set(ByVal Value As abaIShared90.abaFilterCol)
			
			Throw New NotSupportedException("Eigenschaft ist schreibgeschützt.")
			
		End Set
	End Property
	
	#End Region
	
	#Region "Functions"
	
	''' <summary>
	''' Mandant and AbfMessage are checked for Nothing, but oErrors is not, so a Nothing there fails
	''' at GetRealObject. All three wrappers must be the concrete Interop90 types, or the casts
	''' throw InvalidCastException. The Boolean comes straight from the held object's Initialize.
	''' </summary>
	Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal belegjahr As Short, ByVal mdeBelegart As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, ByVal lModeAutoFreigabe As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES, ByVal suppressMessages As Boolean, ByVal oMsg As OLAbfIBasic90.AbfMessage, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements _MdeBelegConverterAbf.bInitialize
		If man Is Nothing Then Throw New ArgumentNullException("Mandant")
		If oMsg Is Nothing Then Throw New ArgumentNullException("AbfMessage")
		COMInteropHelper.HandleString(mdeBelegart)
		Return _realObject.Initialize(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegjahr, mdeBelegart, lErfassungsart, lModeAutoFreigabe, suppressMessages, CType(oMsg, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject, CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
	End Function
	
	Public Function bSetMdeBelegart(ByVal mdeBelegart As String) As Boolean Implements _MdeBelegConverterAbf.bSetMdeBelegart
		COMInteropHelper.HandleString(mdeBelegart)
		' The second argument is fixed to True for every call made through COM.
		Return _realObject.SetMdeBelegart(mdeBelegart, True)
	End Function
	
	Public Function bBelegFreigabeAbf(ByVal sBelIdList As String, ByVal lPosMode As belteBex.MDE_BELEGFREIGABE_POS_MODES, ByVal sPosIdList As String, ByVal bAllBelege As Boolean, ByVal sMachineID4Beleg As String) As Boolean Implements _MdeBelegConverterAbf.bBelegFreigabeAbf
		COMInteropHelper.HandleString(sBelIdList)
		COMInteropHelper.HandleString(sPosIdList)
		COMInteropHelper.HandleString(sMachineID4Beleg)
		' The id lists, mode, all-documents flag and machine id go to the held object in the same
		' order; only the strings are prepared first.
		Return _realObject.BelegFreigabeAbf(sBelIdList, lPosMode, sPosIdList, bAllBelege, sMachineID4Beleg)
	End Function
	
	Public Function bBelegFreigabeAbfDelete(ByVal referenzBelId As Integer) As Boolean Implements _MdeBelegConverterAbf.bBelegFreigabeAbfDelete
		' The reference id is passed on unchanged, and the success flag comes from the held
		' object.
		Return _realObject.BelegFreigabeAbfDelete(referenzBelId)
	End Function
	
	Public Sub Dispose()
		' This disposes the held converter, but the wrapper keeps its reference, so later calls
		' through this wrapper still reach the disposed instance.
		_realObject.Dispose()
	End Sub
	
	#End Region
	
End Class
