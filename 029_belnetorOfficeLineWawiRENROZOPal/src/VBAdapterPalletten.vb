' Three COM-visible adapter classes wrap .NET pallet objects so COM clients can use them through
' the lorroNix interfaces. Each adapter holds its wrapped object in _realObject and forwards every
' property and method to it. Interop arguments such as Mandant, Beleg or Lagerbuchung are
' unwrapped with DirectCast plus GetRealObject, and results are handed back inside freshly created
' interop wrappers. A caller first builds a BehaviorConfig with one of its Create methods, then
' passes it with a Mandant to PalettenManager.Initialize, and only then uses the manager. Events
' raised by the wrapped manager are re-raised to COM sinks.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.RENROZO.Paletten
Imports Sagede.OfficeLine.Wawi.Basic.Interop90
Imports belnetor.OfficeLine.Integration.Paletten
Imports Sagede.OfficeLine.Interop90
Imports belnetor.OfficeLine.Integration
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.LagerEngine.Interop90

''' <summary>
''' Exposes a pallet behaviour configuration to COM; the Create methods choose a TrackingEventType
''' and a key from the given source object and let BehaviourConfigurationDataProvider build the
''' configuration that the properties then read and write.
''' </summary>
<ProgId("lorroNix.BehaviorConfig")> <Guid("1e70239c-726d-4dd2-b70b-be9eb08891ff")> <ClassInterface(ClassInterfaceType.None)> <ComDefaultInterface(GetType(lorroNix._BehaviorConfig))> _
Public Class BehaviorConfig
    Implements lorroNix.BehaviorConfig

    ''' <summary>
    ''' Stays Nothing after the parameterless constructor until a Create method runs, so every
    ''' property access before that fails on a null reference.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Integration.Paletten.BehaviorConfiguration

    ''' <summary>
    ''' COM activation through the ProgId needs a public parameterless constructor; the wrapped
    ''' configuration is supplied later by a Create method.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Used on the .NET side, for example by PalettenManager.oBehaviorConfig, to wrap an existing
    ''' configuration without calling the provider.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Integration.Paletten.BehaviorConfiguration)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Lets other adapters such as PalettenManager.Initialize reach the wrapped configuration after
    ''' casting the COM interface back to this class.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Integration.Paletten.BehaviorConfiguration
        Return _realObject
    End Function

    ''' <summary>
    ''' This and the following properties read and write the wrapped configuration directly, so
    ''' changes apply to the shared object that any manager initialised with it also uses.
    ''' </summary>
    Public Property GesperrtePalettenZulaessig As Boolean Implements lorroNix.BehaviorConfig.GesperrtePalettenZulaessig
        Get
            Return _realObject.GesperrtePalettenZulaessig
        End Get
        Set(value As Boolean)
            _realObject.GesperrtePalettenZulaessig = value
        End Set
    End Property

    Public Property OnlineKommisionierungModus As lorroNix.OnlineKommissionierungModus Implements lorroNix.BehaviorConfig.OnlineKommisionierungModus
        Get
            Return _realObject.OnlineKommisionierungModus
        End Get
        Set(value As lorroNix.OnlineKommissionierungModus)
            _realObject.OnlineKommisionierungModus = value
        End Set
    End Property

    Public Property IstMengePalettenAenderbar As Boolean Implements lorroNix.BehaviorConfig.IstMengePalettenAenderbar
        Get
            Return _realObject.IstMengePalettenAenderbar
        End Get
        Set(value As Boolean)
            _realObject.IstMengePalettenAenderbar = value
        End Set
    End Property

    Public Property IstPalettenLagerplatzAktualisieren As Boolean Implements lorroNix.BehaviorConfig.IstPalettenLagerplatzAktualisieren
        Get
            Return _realObject.IstPalettenLagerplatzAktualisieren
        End Get
        Set(value As Boolean)
            _realObject.IstPalettenLagerplatzAktualisieren = value
        End Set
    End Property

    Public Property IstVerteiltePalettenZusammenfassen As Boolean Implements lorroNix.BehaviorConfig.IstVerteiltePalettenZusammenfassen
        Get
            Return _realObject.IstVerteiltePalettenZusammenfassen
        End Get
        Set(value As Boolean)
            _realObject.IstVerteiltePalettenZusammenfassen = value
        End Set
    End Property

    Public Property LagerWirkung As lorroNix.PalLagerWirkung Implements lorroNix.BehaviorConfig.LagerWirkung
        Get
            Return _realObject.LagerWirkung
        End Get
        Set(value As lorroNix.PalLagerWirkung)
            _realObject.LagerWirkung = value
        End Set
    End Property

    Public Property NichtVorhandenePalettenZulaessig As Boolean Implements lorroNix.BehaviorConfig.NichtVorhandenePalettenZulaessig
        Get
            Return _realObject.NichtVorhandenePalettenZulaessig
        End Get
        Set(value As Boolean)
            _realObject.NichtVorhandenePalettenZulaessig = value
        End Set
    End Property

    Public Property PaletteNegativeMengeZulassig As Boolean Implements lorroNix.BehaviorConfig.PaletteNegativeMengeZulassig
        Get
            Return _realObject.PaletteNegativeMengeZulassig
        End Get
        Set(value As Boolean)
            _realObject.PaletteNegativeMengeZulassig = value
        End Set
    End Property

    Public Property PalettePruefBestand As lorroNix.PalettenBestandCheck Implements lorroNix.BehaviorConfig.PalettePruefBestand
        Get
            Return _realObject.PalettePruefBestand
        End Get
        Set(value As lorroNix.PalettenBestandCheck)
            _realObject.PalettePruefBestand = value
        End Set
    End Property

    Public Property Split As Boolean Implements lorroNix.BehaviorConfig.Split
        Get
            Return _realObject.Split
        End Get
        Set(value As Boolean)
            _realObject.Split = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the configuration for one document position; the event type depends on how the
    ''' position was captured, and the key is the Kennzeichen of the position's parent document.
    ''' </summary>
    Public Sub CreateFromBelPos(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBelPos As OLAbfIBeleg90.AbfBelegPosition) Implements lorroNix.BehaviorConfig.CreateFromBelPos
        Dim eType As TrackingEventType
        ' DirectCast throws InvalidCastException unless the caller passes the Sage interop
        ' implementation, since only that class offers GetRealObject.
        Dim realBelegPosition = DirectCast(oBelPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject
        ' Erfassungsart 4100 selects Inventur; every other value, including 0, falls back to
        ' Senderbeleg.
        If realBelegPosition.Erfassungsart = 4100 Then
            eType = TrackingEventType.Inventur
        Else
            eType = TrackingEventType.Senderbeleg
        End If

        ' The Kennzeichen comes from Parent rather than the position itself, so it yields the same
        ' key as CreateFromBeleg on the owning document.
        _realObject = BehaviourConfigurationDataProvider.Create(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, eType, realBelegPosition.Parent.Kennzeichen, Nothing, "")
    End Sub

    ''' <summary>
    ''' Storage bookings always use TrackingEventType.Lagerbuchung, with the booking's Bewegungsart
    ''' as the lookup key.
    ''' </summary>
    Public Sub CreateFromLagerBuchung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oLagerBuchung As OLAbfILager90.clsAbfLagerplatzBuchung) Implements lorroNix.BehaviorConfig.CreateFromLagerBuchung
        Dim oLagerplatzBuchung = DirectCast(oLagerBuchung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject
        ' Like every Create method here, the last two provider arguments are fixed to Nothing and
        ' an empty string.
        _realObject = BehaviourConfigurationDataProvider.Create(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, TrackingEventType.Lagerbuchung, oLagerplatzBuchung.Bewegungsart, Nothing, "")
    End Sub

    ''' <summary>
    ''' Maps the feedback's RueckmeldungTyp to a two-letter key and builds a GeplanteRueckmeldung
    ''' configuration.
    ''' </summary>
    Public Sub CreateFromRueckmeldung(ByVal oMan As OLSysIInterop90.Mandant, ByVal oRueck As OLPpsIRueck90.Rueckmeldung) Implements lorroNix.BehaviorConfig.CreateFromRueckmeldung

        Dim oRueckBo = DirectCast(oRueck, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject
        ' Starts empty so that any RueckmeldungTyp outside 2, 4, 6 and 7 reaches the provider with
        ' an empty key.
        Dim strKZ As String = ""
        ' Mapping used below: 6 gives FM, 2 gives MA, 7 gives VS, 4 gives FF; for example
        ' RueckmeldungTyp 4 is sent as key FF, which is also the key CreateFromFfRueckmeldungPos
        ' always uses.
        If oRueckBo.RueckmeldungTyp = 6 Then
            strKZ = "FM"
        ElseIf oRueckBo.RueckmeldungTyp = 2 Then
            strKZ = "MA"
        ElseIf oRueckBo.RueckmeldungTyp = 7 Then
            strKZ = "VS"
        ElseIf oRueckBo.RueckmeldungTyp = 4 Then
            strKZ = "FF"
        End If

        _realObject = BehaviourConfigurationDataProvider.Create(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, TrackingEventType.GeplanteRueckmeldung, strKZ, Nothing, "")
    End Sub

    ''' <summary>
    ''' Needs only the Mandant: the event type is Vergleich and the key is empty, so no source
    ''' object is inspected.
    ''' </summary>
    Public Sub Create(man As OLSysIInterop90.Mandant) Implements lorroNix.BehaviorConfig.Create
        _realObject = BehaviourConfigurationDataProvider.Create(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, TrackingEventType.Vergleich, "", Nothing, "")
    End Sub

    ''' <summary>
    ''' Same Erfassungsart test as CreateFromBelPos, but applied to a whole document and keyed on
    ''' its own Kennzeichen.
    ''' </summary>
    Public Sub CreateFromBeleg(man As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg) Implements lorroNix.BehaviorConfig.CreateFromBeleg
        Dim eventType As TrackingEventType
        Dim realBeleg = DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject
        If realBeleg.Erfassungsart = 4100 Then
            eventType = TrackingEventType.Inventur
        Else
            eventType = TrackingEventType.Senderbeleg
        End If

        _realObject = BehaviourConfigurationDataProvider.Create(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, eventType, realBeleg.Kennzeichen, Nothing, "")
    End Sub

    ''' <summary>
    ''' The position argument is never read; the key is always FF, matching RueckmeldungTyp 4 in
    ''' CreateFromRueckmeldung.
    ''' </summary>
    Public Sub CreateFromFfRueckmeldungPos(oMan As OLSysIInterop90.Mandant, oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos) Implements lorroNix.BehaviorConfig.CreateFromFfRueckmeldungPos
        Dim strKZ As String = "FF"
        _realObject = BehaviourConfigurationDataProvider.Create(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, TrackingEventType.GeplanteRueckmeldung, strKZ, Nothing, "")
    End Sub
End Class

''' <summary>
''' Exposes the pallet manager to COM, forwarding its operations and re-raising its MessageBox and
''' Progress events through the COM source interface.
''' </summary>
<ProgId("lorroNix.PalettenManager")> <Guid("c17b689d-c13e-46c5-b337-6a6df53a16ae")> <ClassInterface(ClassInterfaceType.None)> <ComDefaultInterface(GetType(lorroNix._PalettenManager))> <ComSourceInterfaces(GetType(lorroNix.__PalettenManager))> _
Public Class PalettenManager
    Implements lorroNix.PalettenManager

    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow this field, so assigning a new manager in
    ''' Initialize detaches the handlers from the old instance and attaches them to the new one.
    ''' </summary>
    Private WithEvents _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenManager

    ''' <summary>
    ''' These private events implement the COM event interface members under other names, so the
    ''' public MessageBox and Progress events can keep their own signatures.
    ''' </summary>
    Private Event MessageBox1 As lorroNix.__PalettenManager_MessageBoxEventHandler Implements lorroNix.__PalettenManager_Event.MessageBox
    Private Event Progress1 As lorroNix.__PalettenManager_ProgressEventHandler Implements lorroNix.__PalettenManager_Event.Progress
    ''' <summary>
    ''' Parameters are ByRef so that a COM sink can write a result back, for example the button
    ''' chosen in nResult or an abort request in bAbort.
    ''' </summary>
    Public Event MessageBox(ByRef lMsg As Integer, ByRef vntData As Object, ByRef nResult As Short)
    Public Event Progress(nProcess As Short, nProcesses As Short, lTick As Integer, lTicks As Integer, sCurrentStatus As String, ByRef bAbort As Boolean)

    ''' <summary>
    ''' Passes the event-argument properties to ByRef parameters; VB copies writable properties back
    ''' after the handlers return, so an answer set in nResult can reach e.Result.
    ''' </summary>
    Private Sub _realObject_MessageBox(sender As Object, e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs) Handles _realObject.MessageBox
        RaiseEvent MessageBox(e.MessageNumber, e.Data, e.Result)
    End Sub

    ''' <summary>
    ''' The same copy-back applies to e.Abort, letting a COM client stop a long-running operation
    ''' from its Progress handler.
    ''' </summary>
    Private Sub _realObject_Progress(sender As Object, e As ProgressEventArgs) Handles _realObject.Progress
        RaiseEvent Progress(e.Process, e.Processes, e.Tick, e.Ticks, e.CurrentStatus, e.Abort)
    End Sub

    ''' <summary>
    ''' Required for COM creation; the manager is created later by Initialize, and until then each
    ''' forwarded call fails on a null reference.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenManager)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenManager
        Return _realObject
    End Function

    ''' <summary>
    ''' Must follow a Create call on the configuration, because the configuration's wrapped object
    ''' is read here and passed on as-is, Nothing included.
    ''' </summary>
    Public Sub Initialize(man As OLSysIInterop90.Mandant, behaviourConfig As lorroNix.BehaviorConfig, silentMode As Boolean) Implements lorroNix.PalettenManager.Initialize
        ' The configuration is cast to this assembly's BehaviorConfig, so a foreign implementation
        ' of the COM interface raises InvalidCastException.
        Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenManager(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(behaviourConfig, BehaviorConfig).GetRealObject(), silentMode)
    End Sub

    Public Sub ExecuteAfterOL() Implements lorroNix.PalettenManager.ExecuteAfterOL
        _realObject.ExecuteAfterOL()
    End Sub

    Public Sub ExecuteBeforeOL() Implements lorroNix.PalettenManager.ExecuteBeforeOL
        _realObject.ExecuteBeforeOL()
    End Sub

    ''' <summary>
    ''' Each call returns a new abaPalette wrapper, so two calls for the same Versandeinheit and
    ''' year give distinct COM objects.
    ''' </summary>
    Public Function GetPalette(ByVal versandeinehit As String, ByVal BelegJahr As Short) As lorroNix.abaPalette Implements lorroNix.PalettenManager.GetPalette
        Return New abaPalette(_realObject.GetPalette(versandeinehit, BelegJahr))
    End Function

    ''' <summary>
    ''' Builds a new interop ErrorCollection around the manager's Errors on every read.
    ''' </summary>
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements lorroNix.PalettenManager.Errors
        Get
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property

    ''' <summary>
    ''' Uses the Mandant passed here instead of the one given to Initialize, although the call still
    ''' goes through the initialised manager.
    ''' </summary>
    Public Sub PaletteInaktivSetzen(ByVal man As OLSysIInterop90.Mandant, ByVal guid As String) Implements lorroNix.PalettenManager.PaletteInaktivSetzen
        _realObject.PaletteInaktivSetzen(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, guid)
    End Sub

    ''' <summary>
    ''' The palette must be an abaPalette wrapper; the method returns the same wrapper it received,
    ''' not a new one.
    ''' </summary>
    Public Function AddPalette2Beleg(ByVal Palette As lorroNix.abaPalette, ByVal beleg As OLAbfIBeleg90.AbfBeleg) As lorroNix.abaPalette Implements lorroNix.PalettenManager.AddPalette2Beleg
        Dim Pal As Palette = DirectCast(Palette, abaPalette).GetRealObject
        _realObject.AddPalette2Beleg(Pal, DirectCast(beleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
        Return Palette
    End Function

    Function AddPalette2FfRueckmeldungPos(palette As lorroNix.abaPalette, oFfRueckmeldungPos As OLPpsIFaFf90.FfRueckmeldungPos, bIstMaterial As Boolean) As lorroNix.abaPalette Implements lorroNix.PalettenManager.AddPalette2FfRueckmeldungPos

    End Function

    ''' <summary>
    ''' Unwraps the document position and forwards the Versandeinheit, year and StId unchanged.
    ''' </summary>
    Sub ExtractPalette(versandeinheit As String, belegJahr As Short, stId As Integer, belPos As OLAbfIBeleg90.AbfBelegPosition) Implements lorroNix.PalettenManager.ExtractPalette
        _realObject.ExtractPalette(versandeinheit, belegJahr, stId, DirectCast(belPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub

    ''' <summary>
    ''' Runs a complete delete in one call: it prepares the removal, then runs both execution phases
    ''' in the order before-OL then after-OL.
    ''' </summary>
    Public Sub ProcessLagerPlatzBuchungDelete(oMan As OLSysIInterop90.Mandant, oLagerBuhung As OLAbfILager90.clsAbfLagerplatzBuchung) Implements lorroNix.PalettenManager.ProcessLagerPlatzBuchungDelete
        Dim oLagerPlatzBuchung = DirectCast(oLagerBuhung, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerplatzBuchung).GetRealObject
        ' PrepareDelete comes first so that the two Execute calls that follow have the booking to
        ' process.
        _realObject.PrepareDelete(oLagerPlatzBuchung)
        _realObject.ExecuteBeforeOL()
        _realObject.ExecuteAfterOL()
    End Sub

    ''' <summary>
    ''' Each read wraps the manager's source pallets in a new abaPaletten; ZielPaletten does the
    ''' same with the target pallets.
    ''' </summary>
    Public ReadOnly Property QuellPaletten As lorroNix.abaPaletten Implements lorroNix.PalettenManager.QuellPaletten
        Get
            Return New abaPaletten(_realObject.PalettenQuell)
        End Get
    End Property

    Public ReadOnly Property ZielPaletten As lorroNix.abaPaletten Implements lorroNix.PalettenManager.ZielPaletten
        Get
            Return New abaPaletten(_realObject.PalettenZiel)
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the manager's SilentMode, which Initialize first sets from its silentMode
    ''' argument.
    ''' </summary>
    Public Property bSilentMode As Boolean Implements lorroNix.PalettenManager.bSilentMode
        Get
            Return _realObject.SilentMode
        End Get
        Set(value As Boolean)
            _realObject.SilentMode = value
        End Set
    End Property

    ''' <summary>
    ''' Both arguments must be abaPalette wrappers; the wrapped pallets are passed in the order
    ''' parent first, child second.
    ''' </summary>
    Public Sub AddPalette2Palette(vaterPalette As lorroNix.abaPalette, pal As lorroNix.abaPalette) Implements lorroNix.PalettenManager.AddPalette2Palette
        _realObject.AddPalette2Palette(DirectCast(vaterPalette, abaPalette).GetRealObject, DirectCast(pal, abaPalette).GetRealObject)
    End Sub

    ''' <summary>
    ''' Only the child pallet is passed; the manager is expected to locate its parent.
    ''' </summary>
    Public Sub RemovePaletteFromVater(pal As lorroNix.abaPalette) Implements lorroNix.PalettenManager.RemovePaletteFromVater
        _realObject.RemovePaletteFromVater(DirectCast(pal, abaPalette).GetRealObject)
    End Sub


    ''' <summary>
    ''' Returns Nothing instead of a wrapper around Nothing, so COM callers can test the result with
    ''' Is Nothing.
    ''' </summary>
    Public ReadOnly Property oBehaviorConfig As lorroNix.BehaviorConfig Implements lorroNix.PalettenManager.oBehaviorConfig
        Get
            Dim config As BehaviorConfiguration = _realObject.BehaviorConfig
            ' Without this check the caller would get a BehaviorConfig whose properties all fail
            ' on first access.
            If config Is Nothing Then Return Nothing
            Return New BehaviorConfig(config)
        End Get
    End Property

    Public ReadOnly Property PalettenDruckJobId As Integer Implements lorroNix.PalettenManager.PalettenDruckJobId
        Get
            Return _realObject.PalettenDruckJobId
        End Get
    End Property

    Public ReadOnly Property Druckmodus As abaIShared90.DruckModusBerichte Implements lorroNix.PalettenManager.Druckmodus
        Get
            Return _realObject.Druckmodus
        End Get
    End Property

    ''' <summary>
    ''' A new abaPaletteDruckCol wrapper is created around the manager's print collection on each
    ''' read.
    ''' </summary>
    Public ReadOnly Property oPaletteDruckCollection As lorroNix.abaPaletteDruckCol Implements lorroNix.PalettenManager.oPaletteDruckCollection
        Get
            Return New abaPaletteDruckCol(_realObject.PaletteDruckCollection)
        End Get
    End Property

    ''' <summary>
    ''' Prepares printing for one pallet object; bPreparePrint2 selects the pallet by Versandeinheit
    ''' and year instead, and both return the manager's Boolean result unchanged.
    ''' </summary>
    Public Function bPreparePrint(palette As lorroNix.abaPalette, belid As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, bericht As String, drucker As String, anzahlEtiketten As Short, preview As Boolean) As Boolean Implements lorroNix.PalettenManager.bPreparePrint
        ' Each COM string argument goes through HandleString before being forwarded.
        Sagede.Core.Tools.COMInteropHelper.HandleString(bericht)
        Sagede.Core.Tools.COMInteropHelper.HandleString(drucker)

        Return _realObject.PreparePrint(DirectCast(palette, abaPalette).GetRealObject, belid, erfassungsart, bericht, drucker, anzahlEtiketten, preview)
    End Function

    ''' <summary>
    ''' Same call as bPreparePrint, but it reaches the manager's other PreparePrint overload, which
    ''' takes the Versandeinheit and year in place of a pallet object.
    ''' </summary>
    Public Function bPreparePrint2(versandeinheit As String, belegjahr As Short, belid As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, bericht As String, drucker As String, anzahlEtiketten As Short, preview As Boolean) As Boolean Implements lorroNix.PalettenManager.bPreparePrint2
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinheit)
        Sagede.Core.Tools.COMInteropHelper.HandleString(bericht)
        Sagede.Core.Tools.COMInteropHelper.HandleString(drucker)

        Return _realObject.PreparePrint(versandeinheit, belegjahr, belid, erfassungsart, bericht, drucker, anzahlEtiketten, preview)
    End Function
End Class

''' <summary>
''' Exposes one pallet position reference to COM; read-only properties forward to the wrapped
''' reference, and the Reserve methods and conversions hand back new storage-position wrappers.
''' </summary>
<ProgId("lorroNix.abaPalPosRef")> <Guid("be483e51-de58-4bb5-9f62-c614ddb0be71")> <ClassInterface(ClassInterfaceType.None)> <ComDefaultInterface(GetType(lorroNix._abaPalPosRef))> _
Public Class PalettePosReference
    Implements lorroNix.abaPalPosRef

    ''' <summary>
    ''' Set either by the wrapping constructor or by Initialize; a COM-created instance has Nothing
    ''' here until Initialize is called.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettePosReference

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettePosReference
        Return _realObject
    End Function

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettePosReference)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' COM creates instances through this constructor, so Initialize has to run before any property
    ''' is read.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' This and the following read-only properties return the wrapped reference's values unchanged.
    ''' </summary>
    Public ReadOnly Property versandeinheit As String Implements lorroNix.abaPalPosRef.Versandeinheit
        Get
            Return _realObject.Versandeinheit
        End Get
    End Property

    Public ReadOnly Property belegjahr As Short Implements lorroNix.abaPalPosRef.BelegJahr
        Get
            Return _realObject.BelegJahr
        End Get
    End Property

    Public ReadOnly Property StId As Integer Implements lorroNix.abaPalPosRef.StId
        Get
            Return _realObject.StId
        End Get
    End Property

    Public ReadOnly Property ArtikelNummer As String Implements lorroNix.abaPalPosRef.Artikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property AuspraegungId As Integer Implements lorroNix.abaPalPosRef.AuspraegungId
        Get
            Return _realObject.AuspraegungId
        End Get
    End Property

    Public ReadOnly Property BewegungsId As Integer Implements lorroNix.abaPalPosRef.BewegungsId
        Get
            Return _realObject.BewegungsId
        End Get
    End Property

    Public ReadOnly Property charge As String Implements lorroNix.abaPalPosRef.Charge
        Get
            Return _realObject.Charge
        End Get
    End Property

    ''' <summary>
    ''' Clones the wrapped reference and wraps the copy, so the result is a separate COM object over
    ''' a separate reference.
    ''' </summary>
    Public Function Clone() As lorroNix.abaPalPosRef Implements lorroNix.abaPalPosRef.Clone
        Return New PalettePosReference(_realObject.Clone())
    End Function

    ''' <summary>
    ''' Does not touch _realObject, so it also works on an instance that has not yet been
    ''' initialised.
    ''' </summary>
    Public Function GetCollectionKey(versandeinheit As String, belegjahr As Short, stId As Integer, charge As String) As String Implements lorroNix.abaPalPosRef.GetCollectionKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinheit)
        Sagede.Core.Tools.COMInteropHelper.HandleString(charge)

        ' Delegates to the shared method, so the key is built from the arguments alone, not from
        ' this instance's own values.
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettePosReference.GetCollectionKey(versandeinheit, belegjahr, stId, charge)
    End Function

    Public ReadOnly Property HerstellungsDatum As Date Implements lorroNix.abaPalPosRef.HerstellungsDatum
        Get
            Return _realObject.HerstellungsDatum
        End Get
    End Property

    ''' <summary>
    ''' Replaces any wrapped reference with a new one built from the given values; the three string
    ''' arguments pass through HandleString first.
    ''' </summary>
    Public Sub Initialize(sVersandeinheit As String, nBelegjahr As Short, lStId As Integer, sArtikel As String, lAuspraegungId As Integer, sCharge As String) Implements lorroNix.abaPalPosRef.Initialize
        Sagede.Core.Tools.COMInteropHelper.HandleString(sVersandeinheit)
        Sagede.Core.Tools.COMInteropHelper.HandleString(sArtikel)
        Sagede.Core.Tools.COMInteropHelper.HandleString(sCharge)

        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettePosReference(sVersandeinheit, nBelegjahr, lStId, sArtikel, lAuspraegungId, sCharge)
    End Sub

    ''' <summary>
    ''' The item must be this adapter class; its wrapped reference is merged into this one, and
    ''' mergeBestand is passed through.
    ''' </summary>
    Public Sub Merge(oItem As lorroNix.abaPalPosRef, mergeBestand As Boolean) Implements lorroNix.abaPalPosRef.Merge
        _realObject.Merge(DirectCast(oItem, PalettePosReference).GetRealObject(), mergeBestand)
    End Sub

    Public ReadOnly Property MHD As Date Implements lorroNix.abaPalPosRef.MHD
        Get
            Return _realObject.MHD
        End Get
    End Property

    Public ReadOnly Property PlatzId As Integer Implements lorroNix.abaPalPosRef.PlatzId
        Get
            Return _realObject.PlatzId
        End Get
    End Property

    ''' <summary>
    ''' Unwraps the storage position and passes it to the wrapped reference's Reserve overload that
    ''' takes a position.
    ''' </summary>
    Public Sub Reserve(LagerPos As OLAbfILager90.clsAbfLagerPosition) Implements lorroNix.abaPalPosRef.Reserve
        _realObject.Reserve(DirectCast(LagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject)
    End Sub

    ''' <summary>
    ''' A new storage-position wrapper is built on each read, around whatever position the reference
    ''' currently holds as reserved.
    ''' </summary>
    Public ReadOnly Property ReservedLagerPos As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.abaPalPosRef.ReservedLagerPos
        Get
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(_realObject.ReservedLagerPos)
        End Get
    End Property

    ''' <summary>
    ''' Returns a new storage-position wrapper around the reference's not-reserved part.
    ''' </summary>
    Public Function GetNotReserved() As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.abaPalPosRef.GetNotReserved
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(_realObject.GetNotReserved())
    End Function

    Public Function ToLagerPos() As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.abaPalPosRef.ToLagerPos
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(_realObject.ToLagerPos())
    End Function

    ''' <summary>
    ''' Calls the Decimal overload of Reserve, so reserving by base quantity and reserving by
    ''' position end up in the same method name on the wrapped object.
    ''' </summary>
    Public Sub ReserveMengeBasis(MengeBasis As Decimal) Implements lorroNix.abaPalPosRef.ReserveMengeBasis
        _realObject.Reserve(MengeBasis)
    End Sub

    ''' <summary>
    ''' Serial-number and batch entries are each wrapped in a new Sage interop collection on every
    ''' read.
    ''' </summary>
    Public ReadOnly Property SeriennummernEintraege As OLAbfILager90.SeriennummernEintraege Implements lorroNix.abaPalPosRef.SeriennummernEintraege
        Get
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(_realObject.SerienNrEintraege)
        End Get
    End Property

    Public ReadOnly Property ChargenEintraege As OLAbfILager90.ChargenEintraege Implements lorroNix.abaPalPosRef.ChargenEintraege
        Get
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(_realObject.Chargen)
        End Get
    End Property

    Public ReadOnly Property CollectionKey As String Implements lorroNix.abaPalPosRef.CollectionKey
        Get
            Return _realObject.CollectionKey
        End Get
    End Property

    Public ReadOnly Property MengeBasisBestand As Decimal Implements lorroNix.abaPalPosRef.MengeBasisBestand
        Get
            Return _realObject.MengeBasisBestand
        End Get
    End Property

    ''' <summary>
    ''' Wraps the reference's quantity calculator in a new MengeCalculator adapter on every read.
    ''' </summary>
    Public ReadOnly Property MengeCalculator As lorroNix.MengeCalculator Implements lorroNix.abaPalPosRef.MengeCalculator
        Get
            Return New MengeCalculator(_realObject.MengeCalculator)
        End Get
    End Property
End Class
