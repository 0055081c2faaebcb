' Exposes four COM-visible classes that pass calls from COM clients on to .NET objects in the
' palette, warehouse and integration layers, behind the lorroNix interfaces. Each incoming interop
' argument is cast to its concrete Sagede Interop90 wrapper class and unwrapped with GetRealObject
' before the call. Object results are wrapped in new Interop90 wrapper instances on the way back.
' String arguments first pass through COMInteropHelper.HandleString. ExportHelper and
' LagerExtensions call Shared members by type name. PalVorgangHelper and MengeCalculator forward
' to an inner object they hold, and PalVorgangHelper needs Initialize or its wrapping constructor
' before HandleTransform will work.
Option Strict On

Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools
Imports lorroNix
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Integration

''' <summary>
''' Erweiterungsklasse für das Palettenmodul
''' </summary>
<Guid("990f245c-7946-4bc0-9d8f-6062103430ec"), ClassInterface(ClassInterfaceType.None), ProgId("lorroNix.ExportHelper"), ComDefaultInterface(GetType(lorroNix._ExportHelper))>
Public Class ExportHelper
    Implements lorroNix.ExportHelper

    ''' <summary>
    ''' Inner export object, reachable only through GetRealObject; every export member below calls
    ''' Paletten.ExportHelper through its type name, not through this instance.
    ''' </summary>
    Private _realObject As Paletten.ExportHelper

    ''' <summary>
    ''' COM activation through the ProgId needs a public parameterless constructor; this one creates
    ''' a fresh inner object.
    ''' </summary>
    Public Sub New()
        _realObject = New Paletten.ExportHelper()
    End Sub

    ''' <summary>
    ''' Lets .NET code wrap an inner object it already holds instead of creating a new one.
    ''' </summary>
    Public Sub New(ByVal realObject As Paletten.ExportHelper)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Returns the held inner object itself, so changes made through it are seen by this wrapper as
    ''' well.
    ''' </summary>
    Public Function GetRealObject() As Paletten.ExportHelper
        Return _realObject
    End Function

    ''' <summary>
    ''' Exportiert alle offenen Paletten zu einem Beleg
    ''' </summary>
    ''' <param name="oMan"></param>
    ''' <param name="oBeleg"></param>
    ''' <param name="bCultureInvariant"></param>
    ''' <remarks></remarks>
    Public Sub ExportBelegPaletten(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, Optional ByVal bCultureInvariant As Boolean = True) Implements lorroNix.ExportHelper.ExportBelegPaletten
        ' CType to the concrete Interop90 classes throws InvalidCastException if the caller passes
        ' some other implementation of the COM interface, because GetRealObject exists only on
        ' those wrapper classes.
        Paletten.ExportHelper.ExportBelegPaletten(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, bCultureInvariant)
    End Sub

    ''' <summary>
    ''' Öffnet die offene Palette und exportiert Belege als Liefer/Gutschrift durch
    ''' </summary>
    ''' <param name="oMan"></param>
    ''' <param name="lBelId"></param>
    ''' <param name="lErfassungsart"></param>
    ''' <param name="lExportBelegID"></param>
    ''' <param name="sExportDateiname"></param>
    ''' <param name="sTransporteinheit"></param>
    ''' <param name="bCultureInvariant"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExportBelegPaletten2(ByVal oMan As OLSysIInterop90.Mandant, ByVal lBelId As Integer, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, Optional ByRef lExportBelegID As Integer = 0, Optional ByRef sExportDateiname As String = "", Optional ByVal sTransporteinheit As String = "", Optional ByVal sTransporteinheitKennzeichen As String = "", Optional ByVal sTransporteinheitFahrer As String = "", Optional ByVal bCultureInvariant As Boolean = True, Optional ByVal oErrors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean Implements lorroNix.ExportHelper.ExportBelegPaletten2
        ' Each string argument goes through COMInteropHelper.HandleString before forwarding,
        ' including the ByRef sExportDateiname, so the inner call sees the handled value.
        COMInteropHelper.HandleString(sTransporteinheit)
        COMInteropHelper.HandleString(sExportDateiname)
        COMInteropHelper.HandleString(sTransporteinheitKennzeichen)
        COMInteropHelper.HandleString(sTransporteinheitFahrer)
        ' oErrors is optional; when it is Nothing, oStateInfo stays Nothing and Nothing is passed
        ' on. Otherwise the ApplicationStateInfo behind the caller's collection is passed to the
        ' inner call.
        Dim oStateInfo As Sagede.OfficeLine.[Shared].ApplicationStateInfo = Nothing
        If (Not oErrors Is Nothing) Then oStateInfo = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        ' lExportBelegID and sExportDateiname are ByRef here. If the inner method also declares
        ' them ByRef, the values it assigns flow back to the COM caller through these same
        ' variables. The Boolean result is returned unchanged.
        Return Paletten.ExportHelper.ExportBelegPaletten2(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lBelId, lErfassungsart, lExportBelegID, sExportDateiname, sTransporteinheit, sTransporteinheitKennzeichen, sTransporteinheitFahrer, bCultureInvariant, oStateInfo)
    End Function

    ''' <summary>
    ''' Exportiert alle offenen Transporteinheiten zu einem Beleg
    ''' </summary>
    ''' <param name="oMan"></param>
    ''' <param name="oBeleg"></param>
    ''' <param name="bCultureInvariant"></param>
    ''' <remarks></remarks>
    Public Sub ExportBelegTransporteinheiten(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, Optional ByVal bCultureInvariant As Boolean = True) Implements lorroNix.ExportHelper.ExportBelegTransporteinheiten
        ' Follows the same unwrap-and-forward pattern as ExportBelegPaletten. An invalid cast of
        ' either argument throws before any export starts.
        Paletten.ExportHelper.ExportBelegTransporteinheiten(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, bCultureInvariant)
    End Sub

    ''' <summary>
    ''' Exportiert eine Transporteinheit
    ''' </summary>
    ''' <param name="oMan"></param>
    ''' <param name="sTransporteinheit"></param>
    ''' <param name="lExportBelegID"></param>
    ''' <param name="sExportDateiname"></param>
    ''' <param name="lPlatzID"></param>
    ''' <param name="sLagerkennung"></param>
    ''' <param name="bCultureInvariant"></param>
    ''' <param name="oErrors"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TransporteinheitExport(ByVal oMan As OLSysIInterop90.Mandant, ByVal sTransporteinheit As String, Optional ByRef lExportBelegID As Integer = 0, Optional ByRef sExportDateiname As String = "", Optional ByVal lPlatzID As Integer = 0, Optional ByVal sLagerkennung As String = "", Optional ByVal bCultureInvariant As Boolean = True, Optional ByVal oErrors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean Implements lorroNix.ExportHelper.TransporteinheitExport
        ' Each of the three string arguments goes through HandleString. lPlatzID and
        ' bCultureInvariant are numeric or Boolean and are forwarded as they are.
        COMInteropHelper.HandleString(sTransporteinheit)
        COMInteropHelper.HandleString(sExportDateiname)
        COMInteropHelper.HandleString(sLagerkennung)
        ' An ErrorCollection of Nothing leads to Nothing being passed as the state object;
        ' otherwise its inner ApplicationStateInfo is passed.
        Dim oStateInfo As Sagede.OfficeLine.[Shared].ApplicationStateInfo = Nothing
        If (Not oErrors Is Nothing) Then oStateInfo = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        ' The inner method takes two arguments that this COM signature does not expose. The third
        ' is always passed True and the last always Nothing, so COM callers cannot change either
        ' one.
        Return Paletten.ExportHelper.TransporteinheitExport(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sTransporteinheit, True, lExportBelegID, sExportDateiname, lPlatzID, sLagerkennung, bCultureInvariant, oStateInfo, Nothing)
    End Function

    ''' <summary>
    ''' Schließt eine Transporteinheit
    ''' </summary>
    ''' <param name="oMan"></param>
    ''' <param name="sTransporteinheit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TransporteinheitSchliessen(ByVal oMan As OLSysIInterop90.Mandant, ByVal sTransporteinheit As String) As Boolean Implements lorroNix.ExportHelper.TransporteinheitSchliessen
        COMInteropHelper.HandleString(sTransporteinheit)
        ' Forwards the handled name and the unwrapped Mandant, and returns the inner Boolean
        ' unchanged.
        Return Paletten.ExportHelper.TransporteinheitSchliessen(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sTransporteinheit)
    End Function


End Class

''' <summary>
''' ClassInterfaceType.None stops COM from generating a class interface, so clients see only the
''' ComDefaultInterface. Changing the Guid or ProgId breaks clients registered against the current
''' values.
''' </summary>
<Guid("8f637ef1-ee46-4dbd-89e6-8d4d6861f31c"), ClassInterface(ClassInterfaceType.None), ProgId("lorroNix.IPalVorgangHelper"), ComDefaultInterface(GetType(lorroNix._IPalVorgangHelper))>
Public Class PalVorgangHelper
    Implements lorroNix.IPalVorgangHelper

    ''' <summary>
    ''' Stays Nothing after the parameterless constructor until Initialize or the wrapping
    ''' constructor sets it.
    ''' </summary>
    Private _realObject As Paletten.BelegTransformVorkommisionierungHandler

    ''' <summary>
    ''' Leaves _realObject as Nothing, so a COM client must call Initialize before HandleTransform.
    ''' Otherwise HandleTransform raises a NullReferenceException.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As Paletten.BelegTransformVorkommisionierungHandler)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Returns the held handler, which is Nothing if neither Initialize nor the wrapping
    ''' constructor has run.
    ''' </summary>
    Public Function GetRealObject() As Paletten.BelegTransformVorkommisionierungHandler
        Return _realObject
    End Function

    Public Sub HandleTransform(ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements lorroNix.IPalVorgangHelper.HandleTransform
        ' Unwraps the Beleg and runs SynchMitPalettenVonVorkommissionierung on the held handler.
        ' The Mandant used is the one given when that handler was created.
        _realObject.SynchMitPalettenVonVorkommissionierung(CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
    End Sub

    Public Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant) Implements lorroNix.IPalVorgangHelper.Initialize
        ' Replaces any handler held so far, including one passed to the constructor. Calling
        ' Initialize again with another Mandant rebinds all later HandleTransform calls to that
        ' Mandant.
        _realObject = New Paletten.BelegTransformVorkommisionierungHandler(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Sub
End Class

''' <summary>
''' Holds no state. Each method unwraps its Interop90 arguments, calls a Shared method of an
''' extension module by name, and wraps the result in a new Interop90 object of the matching kind.
''' </summary>
<Guid("d07bd795-f0c5-4e80-84c2-4c641812135c"), ClassInterface(ClassInterfaceType.None), ProgId("lorroNix.LagerExtensions"), ComDefaultInterface(GetType(lorroNix._LagerExtensions))>
Public Class LagerExtensions
    Implements lorroNix.LagerExtensions

    Public Function CloneCharge(ByVal aCharge As OLAbfILager90.ChargenEintrag) As OLAbfILager90.ChargenEintrag Implements lorroNix.LagerExtensions.CloneCharge
        ' Returns a new wrapper around whatever ChargenEintragExtensions.Clone yields, never the
        ' wrapper that was passed in.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintrag(ChargenEintragExtensions.Clone(CType(aCharge, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintrag).GetRealObject))
    End Function

    Public Function CloneChargen(ByVal aCharge As OLAbfILager90.ChargenEintraege) As OLAbfILager90.ChargenEintraege Implements lorroNix.LagerExtensions.CloneChargen
        ' Same pattern for a whole ChargenEintragCollection; the argument must be the concrete
        ' Interop90 collection class or the CType throws.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(ChargenEintragCollectionExtensions.Clone(CType(aCharge, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject))
    End Function

    Public Function CloneLagerPos(ByVal lagerPos As OLAbfILager90.clsAbfLagerPosition) As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.LagerExtensions.CloneLagerPos
        ' COM exposes the type as clsAbfLagerPosition, but the argument is cast to
        ' AbfLagerPosition, whose inner object is a LagerPosition.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(LagerPositionExtensions.Clone(CType(lagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject))
    End Function

    Public Function CloneSerienNr(ByVal serNr As OLAbfILager90.SeriennummernEintrag) As OLAbfILager90.SeriennummernEintrag Implements lorroNix.LagerExtensions.CloneSerienNr
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintrag(SerienNummerExtensions.Clone(CType(serNr, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintrag).GetRealObject))
    End Function

    Public Function CloneSerienNrn(ByVal serNummern As OLAbfILager90.SeriennummernEintraege) As OLAbfILager90.SeriennummernEintraege Implements lorroNix.LagerExtensions.CloneSerienNrn
        ' Applies the collection variant of the clone pattern to serial numbers, using
        ' SerienNummernCollectionExtensions.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(SerienNummernCollectionExtensions.Clone(CType(serNummern, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject))
    End Function

    Public Function GetChargeFromChargen(ByVal aChargen As OLAbfILager90.ChargenEintraege, ByVal sCharge As String) As OLAbfILager90.ChargenEintrag Implements lorroNix.LagerExtensions.GetChargeFromChargen
        ' Unwraps once into a local collection, then looks up the entry by the sCharge string.
        Dim chargen As ChargenEintragCollection = CType(aChargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        ' The result is wrapped without a Nothing check. What a caller sees when no entry matches
        ' sCharge therefore depends on GetCharge and on the ChargenEintrag wrapper constructor.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintrag(ChargenEintragCollectionExtensions.GetCharge(chargen, sCharge))
    End Function

    Public Function GetSerienNr(ByVal serNummern As OLAbfILager90.SeriennummernEintraege, ByVal serNr As String) As OLAbfILager90.SeriennummernEintrag Implements lorroNix.LagerExtensions.GetSerienNr
        ' Mirrors GetChargeFromChargen for serial numbers, with the same unchecked wrapping of the
        ' lookup result.
        Dim serienNummern As SeriennummernEintragCollection = CType(serNummern, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintrag(SerienNummernCollectionExtensions.GetSerienNr(serienNummern, serNr))
    End Function

    Public Function MergeChargen(ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oSubChargen As OLAbfILager90.ChargenEintraege) As OLAbfILager90.ChargenEintraege Implements lorroNix.LagerExtensions.MergeChargen
        ' Both arguments must be the concrete Interop90 collection class; a cast failure on either
        ' one throws before Merge runs.
        Dim chargen As ChargenEintragCollection = CType(oChargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        Dim subChargen As ChargenEintragCollection = CType(oSubChargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        ' Calls the Merge overload that takes two collections; MergeChargen2 reaches the overload
        ' that takes one entry.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(ChargenEintragCollectionExtensions.Merge(chargen, subChargen))
    End Function

    Public Function MergeChargen2(ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oCharge As OLAbfILager90.ChargenEintrag) As OLAbfILager90.ChargenEintraege Implements lorroNix.LagerExtensions.MergeChargen2
        Dim chargen As ChargenEintragCollection = CType(oChargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        Dim charge As ChargenEintrag = CType(oCharge, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintrag).GetRealObject
        ' Overload resolution picks Merge(collection, entry) here because charge is a single
        ' ChargenEintrag.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(ChargenEintragCollectionExtensions.Merge(chargen, charge))
    End Function

    Public Function MergeLagerPos(ByVal oLagerPos As OLAbfILager90.clsAbfLagerPosition, ByVal oSubLagerPos As OLAbfILager90.clsAbfLagerPosition) As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.LagerExtensions.MergeLagerPos
        Dim lagerPos As LagerPosition = CType(oLagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject
        Dim subLagerPos As LagerPosition = CType(oSubLagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject
        ' Merges two warehouse positions through LagerPositionExtensions.Merge and wraps the
        ' result as a new AbfLagerPosition.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(LagerPositionExtensions.Merge(lagerPos, subLagerPos))
    End Function

    Public Function MergeSerienNrn(ByVal oSerNummern As OLAbfILager90.SeriennummernEintraege, ByVal oSubSerienNummern As OLAbfILager90.SeriennummernEintraege) As OLAbfILager90.SeriennummernEintraege Implements lorroNix.LagerExtensions.MergeSerienNrn
        Dim serNummern As SeriennummernEintragCollection = CType(oSerNummern, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        Dim subSerienNummern As SeriennummernEintragCollection = CType(oSubSerienNummern, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        ' Merges two serial-number collections and returns the result in a new collection wrapper.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(SerienNummernCollectionExtensions.Merge(serNummern, subSerienNummern))
    End Function

    Public Function SubstructChargen(ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oSubChargen As OLAbfILager90.ChargenEintraege, ByVal allowNegativ As Boolean, ByVal allowNotExisting As Boolean) As OLAbfILager90.ChargenEintraege Implements lorroNix.LagerExtensions.SubstructChargen
        Dim chargen As ChargenEintragCollection = CType(oChargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        Dim subChargen As ChargenEintragCollection = CType(oSubChargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        ' allowNegativ and allowNotExisting pass through unchanged; how they affect the
        ' subtraction is decided inside ChargenEintragCollectionExtensions.Substruct.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(ChargenEintragCollectionExtensions.Substruct(chargen, subChargen, allowNegativ, allowNotExisting))
    End Function

    Public Function SubstructLagerPos(ByVal oLagerPos As OLAbfILager90.clsAbfLagerPosition, ByVal oSubLagerPos As OLAbfILager90.clsAbfLagerPosition, ByVal allowNegativ As Boolean, ByVal allowNotExisting As Boolean) As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.LagerExtensions.SubstructLagerPos
        Dim lagerPos As LagerPosition = CType(oLagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject
        Dim subLagerPos As LagerPosition = CType(oSubLagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject
        ' Applies the same subtraction, with the same two flags, to warehouse positions.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(LagerPositionExtensions.Substruct(lagerPos, subLagerPos, allowNegativ, allowNotExisting))
    End Function

    Public Function SubstructSerienNrn(ByVal oSerNummern As OLAbfILager90.SeriennummernEintraege, ByVal oSubSerNummern As OLAbfILager90.SeriennummernEintraege) As OLAbfILager90.SeriennummernEintraege Implements lorroNix.LagerExtensions.SubstructSerienNrn
        Dim serNummern As SeriennummernEintragCollection = CType(oSerNummern, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        Dim subSerNummern As SeriennummernEintragCollection = CType(oSubSerNummern, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        ' Unlike the Chargen and LagerPos variants, this subtraction takes no allowNegativ or
        ' allowNotExisting flags.
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(SerienNummernCollectionExtensions.Substruct(serNummern, subSerNummern))
    End Function
End Class

<Guid("bd5807dd-430c-4543-8fc1-6ebdd02d123d"), ClassInterface(ClassInterfaceType.None), ProgId("lorroNix.MengeCalculator"), ComDefaultInterface(GetType(lorroNix._MengeCalculator))>
Public Class MengeCalculator
    Implements lorroNix.MengeCalculator

    ''' <summary>
    ''' Holds all calculator state; this wrapper keeps no copy. A wrapper built with the second
    ''' constructor therefore shares settings with any other holder of the same inner object.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Integration.MengeCalculator

    Public Sub New()
        ' Needed for COM creation through the ProgId; starts with a fresh inner calculator.
        _realObject = New belnetor.OfficeLine.Integration.MengeCalculator()
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Integration.MengeCalculator)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Integration.MengeCalculator
        Return _realObject
    End Function

    Public Property Basismengeneinheit As String Implements lorroNix.MengeCalculator.Basismengeneinheit
        Get
            ' Getters return the inner value directly. Only setters of String properties add a
            ' step before storing.
            Return _realObject.Basismengeneinheit
        End Get
        Set(ByVal value As String)
            ' String values pass through HandleString before they are stored; Short and Decimal
            ' setters store their value directly.
            COMInteropHelper.HandleString(value)
            _realObject.Basismengeneinheit = value
        End Set
    End Property

    Public Property DezimalstellenBasis As Short Implements lorroNix.MengeCalculator.DezimalstellenBasis
        Get
            Return _realObject.DezimalstellenBasis
        End Get
        Set(ByVal value As Short)
            ' Decimal places are forwarded as Short with no range check here, so values such as
            ' negative numbers reach the inner calculator as they are.
            _realObject.DezimalstellenBasis = value
        End Set
    End Property

    Public Property DezimalstellenLager As Short Implements lorroNix.MengeCalculator.DezimalstellenLager
        Get
            Return _realObject.DezimalstellenLager
        End Get
        Set(ByVal value As Short)
            _realObject.DezimalstellenLager = value
        End Set
    End Property

    Public Property DezimalstellenVK As Short Implements lorroNix.MengeCalculator.DezimalstellenVK
        Get
            Return _realObject.DezimalstellenVK
        End Get
        Set(ByVal value As Short)
            _realObject.DezimalstellenVK = value
        End Set
    End Property

    Public Property Lagermengeneinheit As String Implements lorroNix.MengeCalculator.Lagermengeneinheit
        Get
            Return _realObject.Lagermengeneinheit
        End Get
        Set(ByVal value As String)
            ' Stores the handled string on the inner calculator, the same way as
            ' Basismengeneinheit.
            COMInteropHelper.HandleString(value)
            _realObject.Lagermengeneinheit = value
        End Set
    End Property

    Public Property UmrechnungsfaktorLME As Decimal Implements lorroNix.MengeCalculator.UmrechnungsfaktorLME
        Get
            Return _realObject.UmrechnungsfaktorLME
        End Get
        Set(ByVal value As Decimal)
            ' Conversion factors are forwarded without validation; zero or negative factors reach
            ' the inner calculator unchanged.
            _realObject.UmrechnungsfaktorLME = value
        End Set
    End Property

    Public Property UmrechnungsfaktorVK As Decimal Implements lorroNix.MengeCalculator.UmrechnungsfaktorVK
        Get
            Return _realObject.UmrechnungsfaktorVK
        End Get
        Set(ByVal value As Decimal)
            _realObject.UmrechnungsfaktorVK = value
        End Set
    End Property

    Public Property UmrechnungsfaktorVPVK As Decimal Implements lorroNix.MengeCalculator.UmrechnungsfaktorVPVK
        Get
            Return _realObject.UmrechnungsfaktorVPVK
        End Get
        Set(ByVal value As Decimal)
            _realObject.UmrechnungsfaktorVPVK = value
        End Set
    End Property

    Public Property Verkaufsmengeneinheit As String Implements lorroNix.MengeCalculator.Verkaufsmengeneinheit
        Get
            Return _realObject.Verkaufsmengeneinheit
        End Get
        Set(ByVal value As String)
            ' Uses the same HandleString-then-store order as the other unit-name setters.
            COMInteropHelper.HandleString(value)
            _realObject.Verkaufsmengeneinheit = value
        End Set
    End Property

    Public Property VerpackungseinheitVK As String Implements lorroNix.MengeCalculator.VerpackungseinheitVK
        Get
            Return _realObject.VerpackungseinheitVK
        End Get
        Set(ByVal value As String)
            COMInteropHelper.HandleString(value)
            _realObject.VerpackungseinheitVK = value
        End Set
    End Property

    Public Function GetMenge(ByVal mengeBasis As Decimal, ByVal mengeart As OLAbfITool90.AbfArtikelMengenart) As Decimal Implements lorroNix.MengeCalculator.GetMenge
        ' Forwards the amount and Mengenart unchanged. This wrapper adds no rounding, so any use
        ' of the Dezimalstellen properties happens inside the inner object.
        Return _realObject.GetMenge(mengeBasis, mengeart)
    End Function

    Public Function GetMengeBasis(ByVal menge As Decimal, ByVal mengeart As OLAbfITool90.AbfArtikelMengenart) As Decimal Implements lorroNix.MengeCalculator.GetMengeBasis
        ' Forwards to the inner GetMengeBasis with both arguments unchanged and returns its
        ' Decimal result directly.
        Return _realObject.GetMengeBasis(menge, mengeart)
    End Function
End Class
