' Exposes three COM-registered classes that let COM clients reach .NET routines for Paletten,
' their position references, inventory counting and number formatting. Each method casts incoming
' Interop90 objects to their wrapper types and calls GetRealObject to reach the engine object. It
' then calls into the belnetor RENROZO classes and wraps any returned engine object in a
' COM-facing type before handing it back. Most string parameters pass through
' COMInteropHelper.HandleString before use. PalettenInventurManager keeps one
' PalettenManagerInventur that Initialize or the second constructor must supply before any other
' member is used. BasicFunctions holds an instance that three of its methods depend on.
Imports System.Runtime.InteropServices
Imports lorroNix

''' <summary>
''' COM clients bind through the ProgId and Guid, so both must stay unchanged.
''' ClassInterfaceType.None exposes only the lorroNix interface. Every incoming COM object is
''' cast to its Interop90 wrapper, and an object of any other type raises InvalidCastException.
''' </summary>
<ProgId("lorroNix.PalettenDataProvider")> _
<ComDefaultInterface(GetType(lorroNix._PalettenDataProvider))> _
<Guid("89f9e36e-0166-484e-b7f3-db2330247844")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class PalettenDataProvider
    Implements lorroNix.PalettenDataProvider

    ''' <summary>
    ''' Ermittlung aller Paletten in Bezug zu einem Beleg
    ''' </summary>
    ''' <param name="man">Instanz eines Mandanten</param>
    ''' <param name="beleg">Instanz eines Belegs</param>
    ''' <param name="fullStructure">Wenn True-> Laden aller nachfolgenden Abhänigkeiten wie Positionen, Referenzen, etc.</param>
    ''' <returns>Palettensammlung</returns>
    Public Function GetPalettenFromBeleg(ByVal man As OLSysIInterop90.Mandant, ByVal beleg As OLAbfIBeleg90.AbfBeleg, ByVal fullStructure As Boolean) As lorroNix.abaPaletten Implements lorroNix.PalettenDataProvider.GetPalettenFromBeleg
        ' fullStructure goes through unchanged, and the engine's collection is wrapped in a new
        ' abaPaletten on every call, so two calls never return the same COM object.
        Return New abaPaletten(belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.GetPaletten(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(beleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, fullStructure))
    End Function

    ''' <summary>
    ''' Calls the same GetPaletten name as the Beleg variant, but without a fullStructure flag; the
    ''' overload is picked by the static type of the unwrapped position object.
    ''' </summary>
    Public Function GetPalettenFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition) As lorroNix.abaPaletten Implements lorroNix.PalettenDataProvider.GetPalettenFromBelegPosition
        Return New abaPaletten(belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.GetPaletten(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(belegPosition, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject))
    End Function

    ''' <summary>
    ''' Same pattern as the position variant, with the overload selected by the engine's
    ''' LagerplatzBuchung type.
    ''' </summary>
    Public Function GetPalettenFromLagerBuchung(ByVal man As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.abaPaletten Implements lorroNix.PalettenDataProvider.GetPalettenFromLagerBuchung
        Return New abaPaletten(belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.GetPaletten(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oLagerBuchung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject))
    End Function

    ''' <summary>
    ''' Same pattern, with the overload selected by the engine's Rueckmeldung type.
    ''' </summary>
    Public Function GetPalettenFromRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As lorroNix.abaPaletten Implements lorroNix.PalettenDataProvider.GetPalettenFromRueckmeldung
        Return New abaPaletten(belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.GetPaletten(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oRm, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject))
    End Function

    ''' <summary>
    ''' PalettePosReferenceCol is returned where the interface declares abaPalPosReferenzen, so it
    ''' must implement that COM interface.
    ''' </summary>
    Public Function GetPalRosRefsFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition) As lorroNix.abaPalPosReferenzen Implements lorroNix.PalettenDataProvider.GetPalRosRefsFromBelegPosition
        Return New PalettePosReferenceCol(PalPosReferenceDataProvider.GetPalPosReferencen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(belegPosition, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject))
    End Function

    ''' <summary>
    ''' Same reference lookup as the position variant, with the overload selected by the unwrapped
    ''' Lagerplatz booking.
    ''' </summary>
    Public Function GetPalRosRefsFromLagerBuchung(ByVal man As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.abaPalPosReferenzen Implements lorroNix.PalettenDataProvider.GetPalRosRefsFromLagerBuchung
        Return New PalettePosReferenceCol(PalPosReferenceDataProvider.GetPalPosReferencen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oLagerBuchung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject))
    End Function

    ''' <summary>
    ''' Same reference lookup, with the overload chosen by the unwrapped Rueckmeldung.
    ''' </summary>
    Public Function GetPalRosRefsFromRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As lorroNix.abaPalPosReferenzen Implements lorroNix.PalettenDataProvider.GetPalRosRefsFromRueckmeldung
        Return New PalettePosReferenceCol(PalPosReferenceDataProvider.GetPalPosReferencen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oRm, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject))
    End Function

    ''' <summary>
    ''' Every call throws NotSupportedException, whatever the arguments are; the message sends
    ''' callers to a separate component.
    ''' </summary>
    Public Function GetPalRosRefsFromFfRueckmeldungPos(ByVal man As OLSysIInterop90.Mandant, ByVal oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos) As lorroNix.abaPalPosReferenzen Implements lorroNix.PalettenDataProvider.GetPalRosRefsFromFfRueckmeldungPos
        Throw New NotSupportedException("Nutzen Sie bitte die Erweiterte Fremdfertigung von belnetor")
    End Function

    ''' <summary>
    ''' Builds the same result as BasicFunctions.goGetPalManagerLagerbuchung: the unwrapped booking
    ''' selects the GetPalettenManager overload, and the result is wrapped in a fresh
    ''' PalettenManager.
    ''' </summary>
    Public Function GetPalManagerFromLagerBuchung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oLagerPlatzBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.PalettenManager Implements lorroNix.PalettenDataProvider.GetPalManagerFromLagerBuchung
        Dim oRealMan As Sagede.OfficeLine.Engine.Mandant = CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        Dim oRealLBu As Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung = CType(oLagerPlatzBuchung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject
        Return New PalettenManager(belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.GetPalettenManager(oRealMan, oRealLBu))
    End Function

    ''' <summary>
    ''' Ermittlung aller noch zu verteilenden Posten in Abhängigkeit einer Sammlung von Lagerplätzen.
    ''' </summary>
    ''' <param name="oMan">Instanz des Mandanten</param>
    ''' <param name="sArtikelnummer">Artikelnummer</param>
    ''' <param name="lAuspraegungId">Auspraegung Id</param>
    ''' <returns>Sammlung der noch zu verteilenden Posten</returns>
    Public Function GetBestand(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer, ByVal lPlatzId As Integer, ByVal cMengeBasis As Decimal, ByVal oChargen As OLAbfILager90.ChargenEintraege, ByVal oSerienNrn As OLAbfILager90.SeriennummernEintraege, ByVal nFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS, ByVal nSortOrder As lorroNix.PalettenPosRefSortModeEnum) As lorroNix.abaPalPosReferenzen Implements lorroNix.PalettenDataProvider.GetBestand

        ' The Mandant is unwrapped without a null check, so Nothing there fails at GetRealObject
        ' with NullReferenceException.
        Dim oRealMan As Sagede.OfficeLine.Engine.Mandant = CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        Dim oRealChgs As Sagede.OfficeLine.Wawi.LagerEngine.ChargenEintragCollection = Nothing
        ' A missing Chargen collection is allowed: it stays Nothing and is passed on as such, so
        ' the engine gets no batch filter.
        If oChargen IsNot Nothing Then oRealChgs = CType(oChargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject
        Dim oRealSNrs As Sagede.OfficeLine.Wawi.LagerEngine.SeriennummernEintragCollection = Nothing
        ' Serial numbers follow the same rule as the Chargen: Nothing goes through as Nothing, not
        ' as an empty collection.
        If oSerienNrn IsNot Nothing Then oRealSNrs = CType(oSerienNrn, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        ' Runs on the article number before it is handed to the engine, the same treatment the
        ' other string parameters here get.
        Sagede.Core.Tools.COMInteropHelper.HandleString(sArtikelnummer)
        ' The engine takes the sort mode before the release status, the reverse of this method's
        ' parameter order, and a fixed 0 as the last argument; for example, status S and sort mode
        ' M arrive as (…, M, S, 0).
        Return New PalettePosReferenceCol(PalPosReferenceDataProvider.GetBestand(oRealMan, sArtikelnummer, lAuspraegungId, lPlatzId, cMengeBasis, oRealChgs, oRealSNrs, nSortOrder, nFreigabeStatus, 0))

    End Function

    ''' <summary>
    ''' COM cannot carry overloads, so the three engine overloads are exposed under numbers 1 to 3;
    ''' this variant passes only the Mandant and Rueckmeldung and returns the engine's Boolean
    ''' unchanged.
    ''' </summary>
    Public Function FillLagerPositionenMitBestand1(ByVal oMan As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As Boolean Implements lorroNix.PalettenDataProvider.FillLagerPositionenMitBestand1
        Dim oRealMan As Sagede.OfficeLine.Engine.Mandant = CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        Dim oRealRueckmeldung As Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung = CType(oRm, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.FillLagerPositionenMitBestand(oRealMan, oRealRueckmeldung)
    End Function

    ''' <summary>
    ''' Neither colLagerplaetze nor oPalettenManager is null-checked, so Nothing in either fails at
    ''' GetRealObject. oPalettenManager must be this assembly's PalettenManager wrapper, or the cast
    ''' throws InvalidCastException.
    ''' </summary>
    Public Function FillLagerPositionenMitBestand2(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer, ByVal lPlatzId As Integer, ByVal lFaBelId As Integer, ByVal cMengeBasis As Decimal, ByVal colLagerplaetze As OLAbfILager90.LagerpositionCollection, ByVal oPalettenManager As lorroNix.PalettenManager, ByVal oRm As OLPpsIRueck90.Rueckmeldung) As Boolean Implements lorroNix.PalettenDataProvider.FillLagerPositionenMitBestand2
        Dim oRealMan As Sagede.OfficeLine.Engine.Mandant = CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        Dim oRealRueckmeldung As Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung = CType(oRm, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject
        Dim oRealLagerplaetze As Sagede.OfficeLine.Wawi.LagerEngine.LagerPositionCollection = CType(colLagerplaetze, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.LagerPositionCollection).GetRealObject
        Sagede.Core.Tools.COMInteropHelper.HandleString(sArtikelnummer)
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.FillLagerPositionenMitBestand(oRealMan, sArtikelnummer, lAuspraegungId, lPlatzId, lFaBelId, cMengeBasis, oRealLagerplaetze, CType(oPalettenManager, PalettenManager).GetRealObject(), oRealRueckmeldung)
    End Function

    ''' <summary>
    ''' Unlike variant 2, this one takes no PalettenManager and no Rueckmeldung.
    ''' </summary>
    Public Function FillLagerPositionenMitBestand3(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikelnummer As String, ByVal lAuspraegungId As Integer, ByVal lPlatzId As Integer, ByVal lFaBelId As Integer, ByVal cMengeBasis As Decimal, ByVal colLagerplaetze As OLAbfILager90.LagerpositionCollection) As Boolean Implements lorroNix.PalettenDataProvider.FillLagerPositionenMitBestand3
        Dim oRealMan As Sagede.OfficeLine.Engine.Mandant = CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        Dim oRealLagerplaetze As Sagede.OfficeLine.Wawi.LagerEngine.LagerPositionCollection = CType(colLagerplaetze, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.LagerPositionCollection).GetRealObject
        Sagede.Core.Tools.COMInteropHelper.HandleString(sArtikelnummer)
        ' Typing each Nothing with CType fixes which engine overload is called, the same
        ' nine-parameter one variant 2 uses, with the manager and Rueckmeldung absent.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.FillLagerPositionenMitBestand(oRealMan, sArtikelnummer, lAuspraegungId, lPlatzId, lFaBelId, cMengeBasis, oRealLagerplaetze, CType(Nothing, belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenManager), CType(Nothing, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung))
    End Function

    ''' <summary>
    ''' Returns nothing; any outcome of the reset is visible only through the engine's state or an
    ''' exception.
    ''' </summary>
    Public Sub ResetPalRosRefsFromRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal oRm As OLPpsIRueck90.Rueckmeldung) Implements lorroNix.PalettenDataProvider.ResetPalRosRefsFromRueckmeldung
        PalPosReferenceDataProvider.ResetPalPosReferencen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oRm, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject)
    End Sub

    Public Sub ResetPalRosRefsFromLagerBuchung(ByVal man As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) Implements lorroNix.PalettenDataProvider.ResetPalRosRefsFromLagerBuchung
        ' Same reset as for the Rueckmeldung, with the overload chosen by the unwrapped booking.
        PalPosReferenceDataProvider.ResetPalPosReferencen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oLagerBuchung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject)
    End Sub

    Public Sub ResetPalRosRefsFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition) Implements lorroNix.PalettenDataProvider.ResetPalRosRefsFromBelegPosition
        ' Same reset, with the overload chosen by the unwrapped document position.
        PalPosReferenceDataProvider.ResetPalPosReferencen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(belegPosition, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub

    Public Sub RenewPalPosReferencenFromBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal belegPosition As OLAbfIBeleg90.AbfBelegPosition, ByVal setIstManuell As Boolean) Implements lorroNix.PalettenDataProvider.RenewPalPosReferencenFromBelegPosition
        ' setIstManuell is forwarded as is; the renewal itself happens in
        ' PalPosReferenceDataProvider.
        PalPosReferenceDataProvider.RenewPalPosReferencen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(belegPosition, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject, setIstManuell)
    End Sub
End Class


''' <summary>
''' Wraps a PalettenManagerInventur for COM clients and republishes its progress as a COM event.
''' Every member except the constructors, Initialize and AddPalette dereferences _realObject, so
''' those members throw NullReferenceException until Initialize or the second constructor has set
''' it.
''' </summary>
<ProgId("lorroNix.IPalInvManager")> _
<ComDefaultInterface(GetType(lorroNix._IPalInvManager))> _
<Guid("52d5a79b-999c-4a8f-af66-dd414c43e40b")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class PalettenInventurManager : Implements lorroNix.IPalInvManager

    ''' <summary>
    ''' The event passes the six values separately instead of an event-args object, so COM sinks get
    ''' them as plain arguments.
    ''' </summary>
    Public Event Progress As lorroNix.__IPalInvManager_ProgressEventHandler Implements lorroNix.IPalInvManager.Progress

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below follows the field. When Initialize assigns a
    ''' new instance, the handler moves to it and stops listening to the old one.
    ''' </summary>
    Private WithEvents _realObject As PalettenManagerInventur

    Private Sub _realObject_Progress(sender As Object, e As belnetor.OfficeLine.Integration.ProgressEventArgs) Handles _realObject.Progress
        ' Each engine progress notification is turned into one COM Progress event carrying the
        ' same values, including e.Abort.
        RaiseEvent Progress(e.Process, e.Processes, e.Tick, e.Ticks, e.CurrentStatus, e.Abort)
    End Sub

    ''' <summary>
    ''' COM creation through the ProgId needs a public parameterless constructor. It leaves
    ''' _realObject empty, so Initialize must come next.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' For .NET callers that already hold an inventory manager; wraps it directly, and Initialize
    ''' is then not needed.
    ''' </summary>
    Public Sub New(ByVal realObject As PalettenManagerInventur)
        Me._realObject = realObject
    End Sub

    Public Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal errors As OLSysIInterop90.ErrorCollection, ByVal zaehllisteId As Integer, ByVal verursacherTyp As Short, ByVal verursacherTypDetaliert As String, ByVal verursacheId As Integer, ByVal mashineId As String, ByVal silentMode As Boolean) Implements lorroNix.IPalInvManager.Initialize

        Dim realErrors As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing
        Sagede.Core.Tools.COMInteropHelper.HandleString(verursacherTypDetaliert)
        Sagede.Core.Tools.COMInteropHelper.HandleString(mashineId)

        If Not errors Is Nothing Then realErrors = CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject

        ' CType converts the Short to TrackingEventType without a range check, so an undefined
        ' number becomes an undefined enum value. Calling Initialize again replaces the earlier
        ' manager and its state.
        Me._realObject = New PalettenManagerInventur(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, zaehllisteId, CType(verursacherTyp, belnetor.OfficeLine.Integration.TrackingEventType), verursacherTypDetaliert, verursacheId, mashineId, silentMode)
    End Sub

    Public Sub AddPalette(ByVal palette As lorroNix.abaPalette) Implements lorroNix.IPalInvManager.AddPalette
        ' Always throws NotSupportedException; adding Paletten through this wrapper is not
        ' available.
        Throw New NotSupportedException()
    End Sub

    Public Function Execute() As Boolean Implements lorroNix.IPalInvManager.Execute
        ' Returns the engine's result unchanged; needs a prior Initialize or the second
        ' constructor.
        Return Me._realObject.Execute()
    End Function

    Public Function GetPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette Implements lorroNix.IPalInvManager.GetPalette
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinheit)
        Dim oPalette As belnetor.OfficeLine.Integration.Paletten.IPalette = Me._realObject.GetPalette(versandeinheit, belegjahr)
        ' When the engine finds no Palette, Nothing goes back to COM rather than an empty wrapper.
        If oPalette Is Nothing Then Return Nothing
        ' The engine result is typed as IPalette; the CType to Palette throws InvalidCastException
        ' if it is some other IPalette implementation.
        Return New abaPalette(CType(Me._realObject.GetPalette(versandeinheit, belegjahr), Palette))
    End Function

    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements lorroNix.IPalInvManager.oErrors
        Get
            ' Each read builds a new ErrorCollection wrapper around the engine's Errors, so COM
            ' clients get a different object every time but see the same errors.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
        End Get
    End Property

    Public Function GetNewPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette Implements lorroNix.IPalInvManager.GetNewPalette
        ' The engine method takes a third argument, which is fixed here at 0S; COM callers cannot
        ' set it.
        Dim oPalette As Palette = Me._realObject.GetNewPalette(versandeinheit, belegjahr, 0S)
        If oPalette Is Nothing Then Return Nothing
        ' As in GetPalette, a Nothing result is passed back as Nothing, not wrapped.
        Return New abaPalette(oPalette)
    End Function

    Public Property bSilentMode() As Boolean Implements lorroNix.IPalInvManager.bSilentMode
        Get
            ' Reads straight from the wrapped manager, so the value reflects what Initialize
            ' passed as silentMode until it is set here.
            Return Me._realObject.SilentMode
        End Get
        Set(ByVal value As Boolean)
            ' Writes through to the engine object; the wrapper keeps no copy of its own.
            Me._realObject.SilentMode = value
        End Set
    End Property
End Class

''' <summary>
''' Gives COM access to the Palette numbering, EAN check-digit and document-type helpers. Most calls
''' go to shared members of the engine class, while gnBelegartLagerbuchungWirkung and
''' gbBelegartMitPalettenErfassung need the instance held in _realObject.
''' </summary>
<ProgId("lorroNix.BasicFunctions")> _
<ComDefaultInterface(GetType(lorroNix._BasicFunctions))> _
<Guid("95b63536-aaff-46c9-a294-5d4647a2fd93")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class BasicFunctions
    Implements lorroNix.BasicFunctions

    'Property Interface overloads in .NET are not CLS compliant.

    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions

    Public Sub New()
        ' The COM constructor creates its own engine instance, so the instance-based methods work
        ' right after creation without further setup.
        Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions()
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions)
        ' Lets .NET code wrap an existing engine instance. Passing Nothing makes the two
        ' instance-based methods throw NullReferenceException.
        Me._realObject = realObject
    End Sub
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions
        ' Hands the wrapped engine instance back to .NET callers.
        Return _realObject
    End Function

    Public Function gsFormatPalettennummer(ByVal man As OLSysIInterop90.Mandant, ByVal palId As Integer) As String Implements lorroNix.BasicFunctions.gsFormatPalettennummer
        ' The Palette id is formatted by the shared engine routine for the given Mandant; the
        ' wrapper's own instance is not involved.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.FormatPalettennummer(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, palId)
    End Function

    Public Function gsFormatVersandeinheit(ByVal man As OLSysIInterop90.Mandant, ByVal nve As String) As String Implements lorroNix.BasicFunctions.gsFormatVersandeinheit
        Sagede.Core.Tools.COMInteropHelper.HandleString(nve)
        ' nve passes through HandleString first, like the other incoming strings in this class.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.FormatVersandeinheit(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nve)
    End Function

    Public Function gsVersandeinheit2Palettennummer(ByVal man As OLSysIInterop90.Mandant, ByVal nve As String) As String Implements lorroNix.BasicFunctions.gsVersandeinheit2Palettennummer
        Sagede.Core.Tools.COMInteropHelper.HandleString(nve)
        ' Same conversion path: HandleString on nve, then the shared engine routine for the
        ' unwrapped Mandant.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.Versandeinheit2Palettennummer(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nve)
    End Function

    Public Function gsPalettenID2Versandeinheit(ByVal man As OLSysIInterop90.Mandant, ByVal palId As Integer, ByVal externalILN As Integer) As String Implements lorroNix.BasicFunctions.gsPalettenID2Versandeinheit
        ' externalILN goes through as given; the engine decides how it enters the Versandeinheit.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.PalettenID2Versandeinheit(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, palId, externalILN)
    End Function

    Public Function gbEANPruefzifferCalc(ByVal eannumber As String, ByVal pz As String) As Boolean Implements lorroNix.BasicFunctions.gbEANPruefzifferCalc
        Sagede.Core.Tools.COMInteropHelper.HandleString(eannumber)
        Sagede.Core.Tools.COMInteropHelper.HandleString(pz)
        ' Both strings are handled before the shared calculation; its Boolean result is returned
        ' unchanged.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.EANPruefzifferCalc(eannumber, pz)
    End Function

    Public Function gbEANPruefzifferCheck(ByVal number As String, ByVal errors As OLSysIInterop90.ErrorCollection) As Boolean Implements lorroNix.BasicFunctions.gbEANPruefzifferCheck
        Sagede.Core.Tools.COMInteropHelper.HandleString(number)
        ' errors is unwrapped without a null check, so a COM caller passing Nothing gets
        ' NullReferenceException at GetRealObject.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.EANPruefzifferCheck(number, CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    Public Function glGetNextPalettennummer(ByVal man As OLSysIInterop90.Mandant, ByVal arbeitsplatzNummer As Short, ByVal addIn As Object, ByVal silentValidation As Boolean, ByVal errors As OLSysIInterop90.ErrorCollection) As Integer Implements lorroNix.BasicFunctions.glGetNextPalettennummer
        ' addIn is passed on as an untyped Object. errors is again required, because GetRealObject
        ' is called on it without a null check.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.GetNextPalettennummer(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, arbeitsplatzNummer, addIn, silentValidation, CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    ''' <summary>
    ''' The property is Private but implements the interface member, so COM clients can still call
    ''' it through lorroNix.BasicFunctions. Only .NET code typed as this class cannot reach
    ''' it.
    ''' </summary>
    Private ReadOnly Property glBetriebsnummer(ByVal man As OLSysIInterop90.Mandant) As Integer Implements lorroNix.BasicFunctions.glBetriebsnummer
        Get
            ' The Mandant is the property's index argument; the value comes from the shared engine
            ' routine for that Mandant.
            Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.Betriebsnummer(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
        End Get
    End Property

    Private ReadOnly Property goGetLadungstraegerContainer(ByVal beleg As OLAbfIBeleg90.AbfBeleg) As lorroNix.jallaRexCon Implements lorroNix.BasicFunctions.goGetLadungstraegerContainer
        Get
            ' Needs only the document, not a Mandant. The engine result is wrapped in a new
            ' jallaRexCon on each read.
            Return New jallaRexCon(belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.GetLadungstraegerContainer(CType(beleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject))
        End Get
    End Property

    Public Function gnBelegartLagerbuchungWirkung(ByVal man As OLSysIInterop90.Mandant, ByVal belegKennzeichen As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart) As Short Implements lorroNix.BasicFunctions.gnBelegartLagerbuchungWirkung
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegKennzeichen)
        ' Calls the instance held in _realObject rather than a shared member, so it relies on one
        ' of the constructors having set that field.
        Return _realObject.BelegartLagerbuchungWirkung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegKennzeichen, lErfassungsart)
    End Function

    Public Function gbBelegartMitLadungstraeger(ByVal man As OLSysIInterop90.Mandant, ByVal belegKennzeichen As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean Implements lorroNix.BasicFunctions.gbBelegartMitLadungstraeger
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegKennzeichen)
        ' This check goes through a shared engine member, unlike the two neighbouring methods that
        ' use the instance.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.BelegartMitLadungstraeger(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegKennzeichen, lErfassungsart)
    End Function

    Public Function gbBelegartMitPalettenErfassung(ByVal man As OLSysIInterop90.Mandant, ByVal belegKennzeichen As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean Implements lorroNix.BasicFunctions.gbBelegartMitPalettenErfassung
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegKennzeichen)
        ' Instance call again: _realObject must be set, which the parameterless COM constructor
        ' ensures.
        Return Me._realObject.BelegartMitPalettenErfassung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegKennzeichen, lErfassungsart)
    End Function

    Public Function gnFreigabeStatusPalette(ByVal man As OLSysIInterop90.Mandant, ByVal sNVE As String, ByVal nBelegjahr As Short, ByVal lAbfBereich As lorroNix.aoAbfBereichEnum) As abaIRueckBasic90.abaFREIGABE_STATUS Implements lorroNix.BasicFunctions.gnFreigabeStatusPalette
        Sagede.Core.Tools.COMInteropHelper.HandleString(sNVE)
        ' lAbfBereich, a lorroNix enum, is handed over directly, and the engine's status value
        ' comes back unchanged.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.GetFreigabeStatusPalette(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sNVE, nBelegjahr, lAbfBereich)
    End Function


    Public Function goGetPalettenManager(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) As lorroNix.PalettenManager Implements lorroNix.BasicFunctions.goGetPalettenManager
        ' Same shared GetPalettenManager as the Lagerbuchung variant; the unwrapped document
        ' selects the overload, and the result gets a new PalettenManager wrapper.
        Return New PalettenManager(belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.GetPalettenManager(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject))
    End Function

    Public Function goGetPalManagerLagerbuchung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) As lorroNix.PalettenManager Implements lorroNix.BasicFunctions.goGetPalManagerLagerbuchung
        ' Matches PalettenDataProvider.GetPalManagerFromLagerBuchung: same unwrapping, same
        ' overload, new wrapper per call.
        Return New PalettenManager(belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.GetPalettenManager(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oLagerBuchung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject))
    End Function

    Public Function goGetPalManagerFfRueckmeldungPos(ByVal oMan As OLSysIInterop90.Mandant, ByVal oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos) As lorroNix.PalettenManager Implements lorroNix.BasicFunctions.goGetPalManagerFfRueckmeldungPos
        ' Always throws NotSupportedException with the same message as the matching method in
        ' PalettenDataProvider.
        Throw New NotSupportedException("Nutzen Sie bitte die Erweiterte Fremdfertigung von belnetor")
    End Function

    Public Sub gResetLadungstraegerContainer(ByVal man As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements lorroNix.BasicFunctions.gResetLadungstraegerContainer
        ' Only the document's real object reaches the engine's reset.
        belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.ResetLadungstraegerContainer(CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject())
    End Sub

    Public Sub gRenewLadungstraegerContainer(ByVal man As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements lorroNix.BasicFunctions.gRenewLadungstraegerContainer
        ' Same as the reset above: only the document's real object is passed to the renewal.
        belnetor.OfficeLine.Wawi.RENROZO.Paletten.BasicFunctions.RenewLadungstraegerContainer(CType(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject())
    End Sub
End Class
