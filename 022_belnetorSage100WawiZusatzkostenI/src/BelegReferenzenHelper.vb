' Gives COM clients the Zusatzkosten reference handling of Helper.BelegReferenzenHelper. Each
' instance holds one inner helper in _realObject and passes each call on to it or to a Shared
' member of its type. Incoming COM objects such as Mandant, AbfBeleg, AbfBelegPosition, references
' and collections are cast to their Interop90 or wrapper classes and unwrapped with GetRealObject.
' Inner results are wrapped again in new COM objects, and Nothing is returned as Nothing. All
' reading, locking and Referenzbeleg state lives in the inner helper; this class keeps nothing
' besides the reference to it.
Imports System.Runtime.InteropServices

Imports zalreTec
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Imports OLAbfIBeleg90
Imports OLReweIBuchung90
Imports OLSysIInterop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.Tools

<Guid("236664d4-5016-4389-ad64-207ca60b4837")>
<ComDefaultInterface(GetType(zalreTec._ZkBelegRefHelper))>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("zalreTec.ZkBelegRefHelper")>
Public Class BelegReferenzenHelper
	Implements zalreTec.ZkBelegRefHelper

	''' <summary>
	''' The inner helper that owns all state; through the second constructor several COM wrappers
	''' can share one inner helper.
	''' </summary>
	Private _realObject As Helper.BelegReferenzenHelper

	Public Sub New()
		' COM creation by ProgId needs this parameterless constructor, and it starts with a fresh
		' inner helper.
		_realObject = New Helper.BelegReferenzenHelper
	End Sub

	Public Sub New(ByVal realObject As Helper.BelegReferenzenHelper)
		_realObject = realObject
	End Sub

	''' <summary>
	''' Lets other wrappers reach the inner helper; Initialize uses it on the parent that is passed
	''' in.
	''' </summary>
	Public Function GetRealObject() As Helper.BelegReferenzenHelper
		Return _realObject
	End Function

	Public Sub Initialize(ByVal oParentBelegReferenzenHelper As zalreTec.ZkBelegRefHelper) Implements zalreTec.ZkBelegRefHelper.Initialize
		' The parent must be an instance of this class because it is cast to BelegReferenzenHelper
		' and only its inner helper is passed on. Another implementation of the interface fails
		' the cast, and Nothing fails at GetRealObject.
		_realObject.Initialize(CType(oParentBelegReferenzenHelper, BelegReferenzenHelper).GetRealObject)
	End Sub

	Public Sub ReadZusatzkostenReferenzenByBeleg(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements zalreTec.ZkBelegRefHelper.ReadZusatzkostenReferenzenByBeleg
		' ByBeleg and ByPos call the same inner method. This one passes the document with the
		' position slot set to Nothing, and ByPos passes the position with the document slot set
		' to Nothing.
		_realObject.ReadZusatzkostenReferenzen(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, Nothing)
	End Sub

	Public Sub ReadZusatzkostenReferenzenByPos(ByVal oMan As OLSysIInterop90.Mandant, ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.ZkBelegRefHelper.ReadZusatzkostenReferenzenByPos
		_realObject.ReadZusatzkostenReferenzen(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Nothing, CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
	End Sub

	Public Sub Clear() Implements zalreTec.ZkBelegRefHelper.Clear
		_realObject.Clear()
	End Sub

	Public Sub Dispose() Implements zalreTec.ZkBelegRefHelper.Dispose
		_realObject.Dispose()
	End Sub

	Public ReadOnly Property ZkReferenzen As zalreTec.abaZkReferenzCol Implements zalreTec.ZkBelegRefHelper.ZkReferenzen
	Get
		' Each read builds a new wrapper around whatever collection the inner helper returns at
		' that moment, so two reads give different COM objects; Nothing from the inner helper
		' stays Nothing.
		Dim realItems As Entities.ZusatzkostenReferenzCollection = _realObject.ZkReferenzen
		If realItems Is Nothing Then
			Return Nothing
		Else
			Return New ZusatzkostenReferenzCollection(realItems)
		End If
	End Get
	End Property

	Public ReadOnly Property ZkReferenzenLoad As zalreTec.abaZkReferenzCol Implements zalreTec.ZkBelegRefHelper.ZkReferenzenLoad
	Get
		' Same wrapping as ZkReferenzen, but over the inner helper's ZkReferenzenLoad collection.
		Dim realItems As Entities.ZusatzkostenReferenzCollection = _realObject.ZkReferenzenLoad
		If realItems Is Nothing Then
			Return Nothing
		Else
			Return New ZusatzkostenReferenzCollection(realItems)
		End If
	End Get
	End Property

	Public ReadOnly Property ZkReferenzErfassungCollection As zalreTec.abaZkRefErfCol Implements zalreTec.ZkBelegRefHelper.ZkReferenzErfassungCollection
	Get
		' Wraps the inner Erfassung collection anew on every read, with Nothing passed through
		' unchanged.
		Dim realItems As Entities.ZusatzkostenReferenzErfassungCollection = _realObject.ZkReferenzErfassungCollection
		If realItems Is Nothing Then
			Return Nothing
		Else
			Return New ZusatzkostenReferenzErfassungCollection(realItems)
		End If
	End Get
	End Property

	Public ReadOnly Property ZkReferenzErfassungCollectionLoad As zalreTec.abaZkRefErfCol Implements zalreTec.ZkBelegRefHelper.ZkReferenzErfassungCollectionLoad
	Get
		' Same pattern for the inner ZkReferenzErfassungCollectionLoad.
		Dim realItems As Entities.ZusatzkostenReferenzErfassungCollection = _realObject.ZkReferenzErfassungCollectionLoad
		If realItems Is Nothing Then
			Return Nothing
		Else
			Return New ZusatzkostenReferenzErfassungCollection(realItems)
		End If
	End Get
	End Property

	Public Sub FillZusatzkostenReferenz(ByVal oMan As OLSysIInterop90.Mandant, ByVal oZkReferenz As zalreTec.abaZkReferenz, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements zalreTec.ZkBelegRefHelper.FillZusatzkostenReferenz
		' Calls a Shared member of the inner type, so this instance's inner helper and its state
		' are not involved. oZkReferenz must be a ZusatzkostenReferenz wrapper for the cast to
		' succeed.
		Helper.BelegReferenzenHelper.FillZusatzkostenReferenz(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oZkReferenz, ZusatzkostenReferenz).GetRealObject, CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
	End Sub

	Public Sub FillZusatzkostenReferenz2(ByVal oMan As OLSysIInterop90.Mandant, ByVal oZkReferenz As zalreTec.abaZkReferenz, ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.ZkBelegRefHelper.FillZusatzkostenReferenz2
		' Same Shared call as FillZusatzkostenReferenz, but with a position; the type of the third
		' argument selects the inner overload.
		Helper.BelegReferenzenHelper.FillZusatzkostenReferenz(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oZkReferenz, ZusatzkostenReferenz).GetRealObject, CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
	End Sub

	Public Sub ReadZusatzkostenReferenzErfassungByBeleg(ByVal oMan As OLSysIInterop90.Mandant, ByVal beleg As OLAbfIBeleg90.AbfBeleg) Implements zalreTec.ZkBelegRefHelper.ReadZusatzkostenReferenzErfassungByBeleg
		' Mirrors the ZkReferenzen reads: the document is passed here, and ByPos passes the
		' position instead, with the other slot Nothing.
		_realObject.ReadZusatzkostenReferenzErfassung(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(beleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, Nothing)
	End Sub

	Public Sub ReadZusatzkostenReferenzErfassungByPos(ByVal oMan As OLSysIInterop90.Mandant, ByVal pos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.ZkBelegRefHelper.ReadZusatzkostenReferenzErfassungByPos
		_realObject.ReadZusatzkostenReferenzErfassung(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Nothing, CType(pos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
	End Sub

	Public Function GetZusatzkostenReferenzErfassungCollectionByZkReferenzQuelle(ByVal oZkCol As zalreTec.abaZkRefErfCol, ByVal oZkReferenz As zalreTec.abaZkReferenz) As zalreTec.abaZkRefErfCol Implements zalreTec.ZkBelegRefHelper.GetZusatzkostenReferenzErfassungCollectionByZkReferenzQuelle
		' The lookup runs on the collection given by the caller through a Shared inner member, not
		' on this instance's collections. oZkCol must be a ZusatzkostenReferenzErfassungCollection
		' wrapper, and a non-Nothing result is wrapped anew.
		Dim realItems As Entities.ZusatzkostenReferenzErfassungCollection = Helper.BelegReferenzenHelper.GetZusatzkostenReferenzErfassungCollectionByQuellReferenz(CType(oZkCol, ZusatzkostenReferenzErfassungCollection).GetRealObject, CType(oZkReferenz, ZusatzkostenReferenz).GetRealObject)
		If realItems Is Nothing Then
			Return Nothing
		Else
			Return New ZusatzkostenReferenzErfassungCollection(realItems)
		End If
	End Function

	Public Function GetZusatzkostenReferenzErfassungCollectionByZkReferenzZiel(ByVal oZkCol As zalreTec.abaZkRefErfCol, ByVal oZkReferenz As zalreTec.abaZkReferenz) As zalreTec.abaZkRefErfCol Implements zalreTec.ZkBelegRefHelper.GetZusatzkostenReferenzErfassungCollectionByZkReferenzZiel
		' As the Quelle variant, but the inner helper matches against the Ziel reference.
		Dim realItems As Entities.ZusatzkostenReferenzErfassungCollection = Helper.BelegReferenzenHelper.GetZusatzkostenReferenzErfassungCollectionByZielReferenz(CType(oZkCol, ZusatzkostenReferenzErfassungCollection).GetRealObject, CType(oZkReferenz, ZusatzkostenReferenz).GetRealObject)
		If realItems Is Nothing Then
			Return Nothing
		Else
			Return New ZusatzkostenReferenzErfassungCollection(realItems)
		End If
	End Function

	Public Function GetZusatzkostenReferenzErfassungCollectionByZkReferenzQuelleUndZiel(ByVal oZkCol As zalreTec.abaZkRefErfCol, ByVal oZkReferenzQuelle As zalreTec.abaZkReferenz, ByVal oZkReferenzZiel As zalreTec.abaZkReferenz) As zalreTec.abaZkRefErfCol Implements zalreTec.ZkBelegRefHelper.GetZusatzkostenReferenzErfassungCollectionByZkReferenzQuelleUndZiel
		' Takes both a Quelle and a Ziel reference; both must be ZusatzkostenReferenz wrappers,
		' although only their inner objects are used.
		Dim realItems As Entities.ZusatzkostenReferenzErfassungCollection = Helper.BelegReferenzenHelper.GetZusatzkostenReferenzErfassungCollectionByQuellUndZielReferenz(CType(oZkCol, ZusatzkostenReferenzErfassungCollection).GetRealObject, CType(oZkReferenzQuelle, ZusatzkostenReferenz).GetRealObject, CType(oZkReferenzZiel, ZusatzkostenReferenz).GetRealObject)
		If realItems Is Nothing Then
			Return Nothing
		Else
			Return New ZusatzkostenReferenzErfassungCollection(realItems)
		End If
	End Function

	Public Function AddZusatzkostenToBeleg(ByVal oMan As OLSysIInterop90.Mandant, ByVal oZkReferenzQuelle As zalreTec.abaZkReferenz, ByVal lBelId As Integer, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, ByVal sKostenart As String, ByVal lZkItemId As Integer, ByVal cBetrag As Decimal) As Boolean Implements zalreTec.ZkBelegRefHelper.AddZusatzkostenToBeleg
		' sKostenart goes through COMInteropHelper.HandleString before it reaches the inner
		' helper, the same step the key strings in Buchungen go through.
		COMInteropHelper.HandleString(sKostenart)
		Return _realObject.AddZusatzkostenToBeleg(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oZkReferenzQuelle, ZusatzkostenReferenz).GetRealObject, lBelId, lErfassungsart, sKostenart, lZkItemId, cBetrag)
	End Function

	Public Function LockBeleg(ByVal oMan As OLSysIInterop90.Mandant, ByVal lBelId As Integer, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, ByRef sMsg As String) As Boolean Implements zalreTec.ZkBelegRefHelper.LockBeleg
		' sMsg is ByRef, and the same variable is handed on to the inner LockBeleg after it has
		' passed through HandleString.
		COMInteropHelper.HandleString(sMsg)
		Return _realObject.LockBeleg(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lBelId, lErfassungsart, sMsg)
	End Function

	Public Function ReleaseBelegLock(ByVal lBelId As Integer, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean Implements zalreTec.ZkBelegRefHelper.ReleaseBelegLock
		' A lock is addressed by the pair of beleg id and Erfassungsart, the same pair LockBeleg
		' takes; ReleaseBelegLocks below takes no key at all.
		Return _realObject.ReleaseBelegLock(lBelId, lErfassungsart)
	End Function

	Public Sub ReleaseBelegLocks() Implements zalreTec.ZkBelegRefHelper.ReleaseBelegLocks
		_realObject.ReleaseBelegLocks()
	End Sub

	#Region "Nicht zu portieren    oErrors, oProperties,"
	Public Property oErrors() As OLSysIInterop90.ErrorCollection Implements zalreTec.ZkBelegRefHelper.oErrors
		Get
			' Each read wraps the inner Errors in a new Interop90 ErrorCollection.
			Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
		End Get
		Set(ByVal Value As OLSysIInterop90.ErrorCollection)
			' Assigning Nothing sets the inner Errors to Nothing. Any other value must be the
			' Interop90 ErrorCollection class so that its inner ApplicationStateInfo can be taken.
			Dim realItem As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing
			If Not Value Is Nothing Then
				realItem = CType(Value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
			End If
			_realObject.Errors = realItem
		End Set
	End Property

	Public Property oProperties() As OLSysIInterop90.ParameterBag Implements zalreTec.ZkBelegRefHelper.oProperties
		Get
			Return New Sagede.OfficeLine.Interop90.ParameterBag(_realObject.Properties)
		End Get
		Set(ByVal Value As OLSysIInterop90.ParameterBag)
			' Same unwrapping as oErrors: Nothing stays Nothing, and otherwise the inner
			' ParameterBag of the Interop90 wrapper is stored.
			Dim realItem As Sagede.OfficeLine.Shared.ParameterBag = Nothing
			If Not Value Is Nothing Then
				realItem = CType(Value, Sagede.OfficeLine.Interop90.ParameterBag).GetRealObject
			End If
			_realObject.Properties = realItem
		End Set
	End Property
	#End Region

    Public Function ReferenzBelegLoaded(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean Implements ZkBelegRefHelper.ReferenzBelegLoaded
		' Uses the same id and Erfassungsart pair as GetLoadedReferenzBeleg, LoadReferenzBeleg and
		' CloseReferenzBeleg.
		Return _realObject.ReferenzBelegLoaded(belId, erfassungsart)
    End Function

	Public Function GetLoadedReferenzBeleg(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As OLAbfIBeleg90.AbfBeleg Implements ZkBelegRefHelper.GetLoadedReferenzBeleg
		' Returns the document the inner helper already holds for this pair, or Nothing. A found
		' document gets a new AbfBeleg wrapper on every call.
		Dim realItem As Sagede.OfficeLine.Wawi.BelegEngine.Beleg = _realObject.GetLoadedReferenzBeleg(belId, erfassungsart)
		If realItem Is Nothing Then
			Return Nothing
		End If
		Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(realItem)
	End Function

    Public Function LoadReferenzBeleg(man As OLSysIInterop90.Mandant, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As OLAbfIBeleg90.AbfBeleg Implements ZkBelegRefHelper.LoadReferenzBeleg
		' Loads through the inner helper with the unwrapped Mandant. Nothing from the helper stays
		' Nothing; otherwise the Beleg is wrapped for COM.
		Dim realItem As Sagede.OfficeLine.Wawi.BelegEngine.Beleg = _realObject.LoadReferenzBeleg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belId, erfassungsart)
		If realItem Is Nothing Then
			Return Nothing
		End If
		Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(realItem)
	End Function

    Public Function CloseReferenzBeleg(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean Implements ZkBelegRefHelper.CloseReferenzBeleg
		Return _realObject.CloseReferenzBeleg(belId, erfassungsart)
	End Function

    Public Sub IncrementErfassungId() Implements zalreTec.ZkBelegRefHelper.IncrementErfassungId
		_realObject.IncrementErfassungId()
	End Sub

    Public Property lErfassungId() As Integer Implements zalreTec.ZkBelegRefHelper.lErfassungId
        Get
            ' The property has no storage of its own; it reads and writes the inner ErfassungId,
            ' the same helper that IncrementErfassungId calls.
            Return _realObject.ErfassungId
        End Get
        Set(value As Integer)
            _realObject.ErfassungId = value
        End Set
    End Property

End Class
