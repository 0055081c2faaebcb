' COM-visible wrapper that exposes a Logic.ChargenKostenManager through the _IChargenKostenMgr
' interface. Instance members forward each call to the wrapped manager. They unwrap interop
' arguments through their GetRealObject properties and wrap the results in new interop objects.
' The wrapped manager is set either by the constructor or by Initialize, so a COM-created instance
' needs Initialize before any other instance member. IstChargeProduced and RecalcKostenPps do not
' touch the wrapped manager and work only from the Mandant they are given.
Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities
Imports abaIChargenKostenA90

Imports Sagede.Core.Tools

<ProgId("abaIChargenKostenA90.IChargenKostenMgr")>
<ComDefaultInterface(GetType(_IChargenKostenMgr))>
<Guid("eab852f4-19b3-4088-aaf0-9f5e36198b68")>
<ClassInterface(ClassInterfaceType.None)>
Public Class [IChargenKostenMgr]
    Implements _IChargenKostenMgr

    ''' <summary>
    ''' Nothing after the parameterless constructor until Initialize runs; every member except
    ''' IstChargeProduced and RecalcKostenPps dereferences it.
    ''' </summary>
    Private _realobject As Logic.ChargenKostenManager

    ''' <summary>
    ''' COM activation through the ProgId requires this public parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As Logic.ChargenKostenManager)
        _realobject = realObject
    End Sub

    Public ReadOnly Property GetRealObject As Logic.ChargenKostenManager
        Get
            Return _realobject
        End Get
    End Property

    Public Function GetKosten(ByVal sArtikel As String, ByVal lAuspraegungId As Integer, ByVal sCharge As String) As abaIChargenKostenA90.IChargenKostenItem Implements _IChargenKostenMgr.GetKosten
        COMInteropHelper.HandleString(sArtikel)
        COMInteropHelper.HandleString(sCharge)
        ' Each call builds a new IChargenKostenItem, so two calls for the same charge return
        ' distinct wrapper objects.
        Return New IChargenKostenItem(_realobject.GetChargeKosten(sArtikel, lAuspraegungId, sCharge))
    End Function

    Public Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant) Implements _IChargenKostenMgr.Initialize
        ' DirectCast throws InvalidCastException if oMan is any other implementation of
        ' OLSysIInterop90.Mandant; calling this again replaces the previous manager and its state.
        _realobject = New Logic.ChargenKostenManager(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Sub

    Public Function IstChargeProduced(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungId As Integer, ByVal sCharge As String) As Object Implements _IChargenKostenMgr.IstChargeProduced
        COMInteropHelper.HandleString(sArtikel)
        COMInteropHelper.HandleString(sCharge)
        ' Static data-access call on the engine Mandant, independent of any earlier Initialize.
        Return DataAccess.ChargenKostenData.IsChargeProduced(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungId, sCharge)
    End Function

    Public ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements _IChargenKostenMgr.oErrors
        Get
            ' Builds a new wrapper over the manager's current Errors on every read.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realobject.Errors)
        End Get
    End Property

    Public Function RecalcKostenPps(ByVal oMan As OLSysIInterop90.Mandant, ByVal oRecalcOptions As abaIChargenKostenA90.RecalcOptions) As Integer Implements _IChargenKostenMgr.RecalcKostenPps
        ' Shared method; oRecalcOptions must be this assembly's RecalcOptions class, or the cast
        ' throws.
        Return Logic.ChargenKostenManager.RecalcKostenPps(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(oRecalcOptions, RecalcOptions).GetRealObject, False)
    End Function

    Public Sub ResetChargeKostenManuell(ByVal oItem As abaIChargenKostenA90.IChargenKostenItem) Implements _IChargenKostenMgr.ResetChargeKostenManuell
        ' Differs from SetChargeKostenManuell only in passing True as the second argument; oItem
        ' must be an IChargenKostenItem from this assembly.
        _realobject.SetKostenManuell(DirectCast(oItem, IChargenKostenItem).GetRealObject, True, False)
    End Sub

    Public Sub SetChargeKostenManuell(ByVal oItem As abaIChargenKostenA90.IChargenKostenItem) Implements _IChargenKostenMgr.SetChargeKostenManuell
        _realobject.SetKostenManuell(DirectCast(oItem, IChargenKostenItem).GetRealObject, False, False)
    End Sub

    Public Sub Execute() Implements _IChargenKostenMgr.Execute
        _realobject.Execute(False)
    End Sub

    Public ReadOnly Property FaKostenManager As abaIChargenKostenA90.IFaKostenManager Implements _IChargenKostenMgr.FaKostenManager
        Get
            ' The returned wrapper shares the manager's PpsKostenManager object, so its
            ' calculations act on that same instance.
            Return New IFaKostenmanager(_realobject.PpsKostenManager)
        End Get
    End Property

    Public Property oMessage As OLAbfIBasic90.AbfMessage Implements _IChargenKostenMgr.oMessage
        Get
            ' Builds a new AbfMessage wrapper over the manager's Message on every read.
            Return New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage(_realobject.Message)
        End Get
        Set(value As OLAbfIBasic90.AbfMessage)
        End Set
    End Property
End Class
