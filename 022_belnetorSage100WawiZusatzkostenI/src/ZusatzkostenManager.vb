' Exposes the helper ZusatzkostenManager to COM. Each method unwraps the interop mandant, Beleg,
' position and error objects to their engine counterparts, then calls either the manager held in
' _realObject or one of its shared methods, and wraps the result in an interop collection or item.
' The wrapped manager comes from the parameterless constructor or is injected, and its Errors and
' Properties are reached through oErrors and oProperties. Position-level getters copy the returned
' items into a fresh collection before wrapping, while the Beleg-level getters wrap the manager's
' collection directly.
Imports System.Runtime.InteropServices
Imports OLAbfIBeleg90
Imports OLSysIInterop90

<ProgId("zalreTec.ZusatzkostenManager")>
<ComDefaultInterface(GetType(zalreTec._ZusatzkostenManager))>
<Guid("ba90608c-ce05-45b6-b41b-44ca1e7a54f4")>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenManager
    Implements zalreTec.ZusatzkostenManager

    ''' <summary>
    ''' Every instance member forwards to this object. The parameterless constructor always creates
    ''' one, while the injecting constructor stores whatever it receives.
    ''' </summary>
    Private _realObject As Zusatzkosten.Helper.ZusatzkostenManager

#Region " Constructors "
    Public Sub New()
        MyBase.New()
        _realObject = New Zusatzkosten.Helper.ZusatzkostenManager()
    End Sub
    Public Sub New(ByVal realObject As Zusatzkosten.Helper.ZusatzkostenManager)
        _realObject = realObject
    End Sub
#End Region

    Public Function GetRealObject() As Zusatzkosten.Helper.ZusatzkostenManager
        Return _realObject
    End Function

    Public Sub Dispose() Implements zalreTec.ZusatzkostenManager.Dispose
        _realObject.Dispose()
    End Sub

    ''' <summary>
    ''' The arguments are accepted but not used, so calls made with or without this one behave the
    ''' same.
    ''' </summary>
    Public Sub Initialize(oMan As Mandant, oErrors As ErrorCollection) Implements zalreTec.ZusatzkostenManager.Initialize
    End Sub

    ''' <summary>
    ''' The engine error collection unwrapped from oErrors is passed on, so whatever the validation
    ''' records there lands in the collection the caller passed in.
    ''' </summary>
    Public Function bValidateAufteilungsdifferenzen(oMan As Mandant, oBeleg As AbfBeleg, oErrors As ErrorCollection) As Boolean Implements zalreTec.ZusatzkostenManager.bValidateAufteilungsdifferenzen
        Return _realObject.ValidateAufteilungsdifferenzen(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject,
           DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    Public Function bValidateKreditoren(oMan As Mandant, oBeleg As AbfBeleg, bPlatzhalterZulaessig As Boolean, oErrors As ErrorCollection) As Boolean Implements zalreTec.ZusatzkostenManager.bValidateKreditoren
        Return _realObject.ValidateKreditoren(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject,
           bPlatzhalterZulaessig,
           DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    Public Function bRecalcZusatzkosten(oMan As Mandant, oZk As zalreTec.ZusatzkostenCol, oBeleg As AbfBeleg) As Boolean Implements zalreTec.ZusatzkostenManager.bRecalcZusatzkosten
        ' This calls the shared RecalcZusatzkosten, so this instance's Errors and Properties are
        ' not involved. The fourth argument is fixed at False for every COM call.
        Return Zusatzkosten.Helper.ZusatzkostenManager.RecalcZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oZk, ZusatzkostenCollection).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject,
           False)
    End Function

    Public Function oAddBelegZusatzkostenItem(oMan As Mandant, oBeleg As AbfBeleg, sKostenart As String, oZk As zalreTec.ZusatzkostenCol) As zalreTec.ZusatzkostenItem Implements zalreTec.ZusatzkostenManager.oAddBelegZusatzkostenItem
        ' Each string that arrives over COM goes through HandleString before the engine sees it.
        Sagede.Core.Tools.COMInteropHelper.HandleString(sKostenart)
        Dim temp As Entities.ZusatzkostenItem

        ' AddBelegZusatzkostenItem receives a one-element list holding 0; COM callers have no way
        ' to supply a different list.
        Dim ListOfItems As New List(Of Integer)
        ListOfItems.Add(0)
        temp = Zusatzkosten.Helper.ZusatzkostenManager.AddBelegZusatzkostenItem(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
             sKostenart,
             DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject,
             ListOfItems,
             DirectCast(oZk, ZusatzkostenCollection).GetRealObject)

        Return New ZusatzkostenItem(temp)
    End Function

    Public Function oAddPosZusatzkostenItem(oMan As Mandant, oPos As AbfBelegPosition, sKostenart As String, oZk As zalreTec.ZusatzkostenCol) As zalreTec.ZusatzkostenItem Implements zalreTec.ZusatzkostenManager.oAddPosZusatzkostenItem
        Sagede.Core.Tools.COMInteropHelper.HandleString(sKostenart)
        Dim temp As Entities.ZusatzkostenItem = Zusatzkosten.Helper.ZusatzkostenManager.AddPositionZusatzkostenItem(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
             sKostenart,
             DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject,
             DirectCast(oZk, ZusatzkostenCollection).GetRealObject)

        Return New ZusatzkostenItem(temp)
    End Function

    Public Property oErrors As ErrorCollection Implements zalreTec.ZusatzkostenManager.oErrors
        Get
            ' Each read builds a new interop wrapper around the manager's Errors as they are at
            ' that moment, so two reads return distinct wrapper objects.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
        Set(value As ErrorCollection)
            '13.08.2014. Auf null prüfen (siehe VB-Defaul-Parameter, da werden auch solche Bug provoziert)
            Dim realParameter As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing
            ' A Nothing value, such as a VB default parameter can deliver, sets the manager's
            ' Errors to Nothing instead of calling GetRealObject on Nothing.
            If value IsNot Nothing Then
                realParameter = DirectCast(value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
            End If
            _realObject.Errors = realParameter
        End Set
    End Property

    Public Function oInitBelegZusatzkosten(oMan As Mandant, oBeleg As AbfBeleg) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oInitBelegZusatzkosten
        Dim tempIntern As IList(Of Entities.ZusatzkostenItem)
        ' InitBelegZusatzkosten runs first with both flags True. Its returned list serves only as
        ' a Nothing check. The collection handed back is then read separately with
        ' GetBelegZusatzkosten, so the caller gets the manager's Beleg collection rather than the
        ' init result, and the init must come before the read.
        tempIntern = _realObject.InitBelegZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, True, True)
        If tempIntern Is Nothing Then Return Nothing

        Dim temp As Entities.ZusatzkostenCollection
        temp = _realObject.GetBelegZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
        If temp Is Nothing Then Return Nothing

        Return New ZusatzkostenCollection(temp)
    End Function

    Public Function oInitPositionZusatzkosten(oMan As Mandant, oPos As AbfBelegPosition) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oInitPositionZusatzkosten
        Dim tempIntern As IList(Of Entities.ZusatzkostenItem)
        tempIntern = _realObject.InitPositionZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
        If tempIntern Is Nothing Then Return Nothing

        'Deep Copy
        '-----------------------------
        Dim temp As Entities.ZusatzkostenCollection
        ' Each item is passed through Clone with the new collection as its argument and then added
        ' to that collection. The returned wrapper therefore holds this fresh collection, not the
        ' list the manager returned. An empty list yields an empty collection, whereas Nothing
        ' yields Nothing.
        temp = New Entities.ZusatzkostenCollection()
        For Each itm As Entities.ZusatzkostenItem In tempIntern
            temp.Add(itm.Clone(temp))
        Next
        '-----------------------------

        Return New ZusatzkostenCollection(temp)
    End Function

    Public Function oGetBelegZusatzkosten(oMan As Mandant, oBeleg As AbfBeleg) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oGetBelegZusatzkosten
        Dim temp As Entities.ZusatzkostenCollection = _realObject.GetBelegZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
        ' Unlike the Init variant, the manager's collection is wrapped directly, with no copy and
        ' no Nothing test, so the wrapper refers to the manager's own collection object.
        Return New ZusatzkostenCollection(temp)
    End Function

    Public Function oGetPositionZusatzkosten(oMan As Mandant, oPos As AbfBelegPosition) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oGetPositionZusatzkosten
        Dim tempIntern As IList(Of Entities.ZusatzkostenItem)
        tempIntern = _realObject.GetPositionZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)

        ' The Nothing test and per-item Clone copy work the same as in oInitPositionZusatzkosten,
        ' here applied to the list from GetPositionZusatzkosten.
        If tempIntern Is Nothing Then Return Nothing

        'Deep Copy
        '-----------------------------
        Dim temp As Entities.ZusatzkostenCollection
        temp = New Entities.ZusatzkostenCollection()

        Dim itm As Entities.ZusatzkostenItem
        For Each itm In tempIntern
            temp.Add(itm.Clone(temp))
        Next
        '-----------------------------

        Return New ZusatzkostenCollection(temp)
    End Function

    Public ReadOnly Property oProperties As ParameterBag Implements zalreTec.ZusatzkostenManager.oProperties
        Get
            ' Each read wraps the manager's Properties in a new parameter bag wrapper.
            Return New Sagede.OfficeLine.Interop90.ParameterBag(_realObject.Properties)
        End Get
    End Property

    Public Sub RemoveBelegZusatzkosten(oMan As Mandant, oBeleg As AbfBeleg) Implements zalreTec.ZusatzkostenManager.RemoveBelegZusatzkosten
        _realObject.RemoveBelegZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
    End Sub

    Public Sub RemovePositionZusatzkosten(oMan As Mandant, oPos As AbfBelegPosition) Implements zalreTec.ZusatzkostenManager.RemovePositionZusatzkosten
        _realObject.RemovePositionZusatzkosten(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub

    Public Function bBelegCalculatorGueltig(oBeleg As AbfBeleg) As Boolean Implements zalreTec.ZusatzkostenManager.bBelegCalculatorGueltig

        ' Only the Beleg is needed for this check; no mandant is unwrapped.
        Return _realObject.BelegCalculatorGueltig(DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
    End Function

    Public ReadOnly Property oBelegCalculator As zalreTec.ZkBelegCalculator Implements zalreTec.ZusatzkostenManager.oBelegCalculator
        Get
            Dim realObj As Helper.BelegCalculator = _realObject.BelegCalculator
            ' When the manager has no calculator, COM receives Nothing; otherwise each read builds
            ' a new BelegHelper wrapper.
            If realObj Is Nothing Then Return Nothing

            Return New BelegHelper(realObj)
        End Get
    End Property

    Public Function oGetBelegReferenzZusatzkosten(oMan As Mandant, oBeleg As AbfBeleg) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oGetBelegReferenzZusatzkosten
        Dim zkCol As Entities.ZusatzkostenCollection

        ' The reference collection is wrapped as returned, without a copy, in the same way as
        ' oGetBelegZusatzkosten.
        zkCol = _realObject.GetBelegZusatzkostenReferenzen(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)

        Return New ZusatzkostenCollection(zkCol)
    End Function

    Public Function oGetBelegReferenzZusatzkostenLoad(oMan As Mandant, oBeleg As AbfBeleg) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oGetBelegReferenzZusatzkostenLoad
        Dim zkCol As Entities.ZusatzkostenCollection

        ' Unlike oGetBelegReferenzZusatzkosten, this calls the shared BasicFunctions helper, so
        ' nothing from this manager instance is consulted.
        zkCol = Helper.BasicFunctions.GetBelegZusatzkostenReferenzenLoad(
          DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
          DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)

        Return New ZusatzkostenCollection(zkCol)
    End Function

    Public Function oGetPositionReferenzZusatzkosten(oMan As Mandant, oPos As AbfBelegPosition) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oGetPositionReferenzZusatzkosten
        Dim tempIntern As IList(Of Entities.ZusatzkostenItem)
        tempIntern = _realObject.GetPositionZusatzkostenReferenzen(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)

        If tempIntern Is Nothing Then Return Nothing

        'Deep Copy
        '-----------------------------
        Dim temp As Entities.ZusatzkostenCollection
        temp = New Entities.ZusatzkostenCollection()

        Dim itm As Entities.ZusatzkostenItem
        For Each itm In tempIntern
            ' This uses the same Clone-into-new-collection copy as the other position getters, so
            ' changes made through the result reach the copies rather than the manager's list.
            temp.Add(itm.Clone(temp))
        Next
        '-----------------------------

        Return New ZusatzkostenCollection(temp)
    End Function

    Public Function oGetPositionReferenzZusatzkostenLoad(oMan As Mandant, oPos As AbfBelegPosition) As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenManager.oGetPositionReferenzZusatzkostenLoad
        Dim tempIntern As IList(Of Entities.ZusatzkostenItem)
        ' The list comes from the Load variant of the position reference lookup; the Nothing test
        ' and copy that follow match oGetPositionReferenzZusatzkosten.
        tempIntern = _realObject.GetPositionZusatzkostenReferenzenLoad(
           DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject,
           DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)

        If tempIntern Is Nothing Then Return Nothing

        'Deep Copy
        '-----------------------------
        Dim temp As Entities.ZusatzkostenCollection
        temp = New Entities.ZusatzkostenCollection()

        Dim itm As Entities.ZusatzkostenItem
        For Each itm In tempIntern
            temp.Add(itm.Clone(temp))
        Next
        '-----------------------------

        Return New ZusatzkostenCollection(temp)
    End Function
End Class
