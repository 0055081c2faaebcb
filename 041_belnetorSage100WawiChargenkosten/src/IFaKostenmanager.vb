' COM-visible wrapper that exposes a Logic.AuftragKostenManager through _IFaKostenManager. The
' wrapped manager comes from Initialize or is handed in by IChargenKostenMgr.FaKostenManager. All
' members dereference it, so one of these must happen first. A caller calculates orders with
' CalculateAuftrag, reads the results through AuftrageKosten and persists them with
' SaveClaculations.
Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities
Imports belnetor.Sage100.Wawi.Chargenkosten.Logic
Imports abaIChargenKostenA90

<ProgId("abaIChargenKostenA90.IFaKostenManager")>
<ComDefaultInterface(GetType(_IFaKostenManager))>
<Guid("15b037de-17a8-4caf-ad12-2ad3af4fa044")>
<ClassInterface(ClassInterfaceType.None)>
Public Class [IFaKostenmanager]
    Implements _IFaKostenManager

    ''' <summary>
    ''' Nothing after the parameterless constructor until Initialize runs.
    ''' </summary>
    Private _realobject As Logic.AuftragKostenManager

    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As Logic.AuftragKostenManager)
        _realobject = realObject
    End Sub

    Public ReadOnly Property GetRealObject As Logic.AuftragKostenManager
        Get
            Return _realobject
        End Get
    End Property

    Public Sub CalculateAuftrag(ByVal lFaBelId As Integer) Implements _IFaKostenManager.CalculateAuftrag
        ' Initialises the manager for order lFaBelId, then runs the calculation, in that order.
        _realobject.InitAuftrag(lFaBelId)
        _realobject.CalculateAuftrage(False)
    End Sub

    Public Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant) Implements _IFaKostenManager.Initialize
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = (DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant)).GetRealObject
        ' Builds the cost configuration from the same engine Mandant as the manager, and passes
        ' Nothing as the third argument.
        _realobject = New AuftragKostenManager(mandantEngine, New Configuration.KostenConfig(mandantEngine), Nothing)
    End Sub

    Public ReadOnly Property AuftrageKosten As abaIChargenKostenA90.IAuftragKostenCol Implements _IFaKostenManager.AuftrageKosten
        Get
            ' Builds a new list from Values at the moment of the read, so orders calculated later
            ' appear only on a later read.
            Return New IAuftragKostenCol(_realobject.AuftraegeKosten.Values.ToList())
        End Get
    End Property

    Public Sub SaveClaculations() Implements _IFaKostenManager.SaveClaculations
        _realobject.SaveCalculations(False)
    End Sub

    Public Property CalcChargenMitBestandOnly As Boolean Implements _IFaKostenManager.CalcChargenMitBestandOnly
        Get
            Return _realobject.CalcChargenMitBestandOnly
        End Get
        Set
            _realobject.CalcChargenMitBestandOnly = Value
        End Set
    End Property


End Class
