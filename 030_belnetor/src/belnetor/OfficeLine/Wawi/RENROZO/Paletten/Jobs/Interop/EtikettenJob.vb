Option Strict On
Imports System
Imports System.Runtime.InteropServices
Imports belviMex
Imports lorroNix
Imports OLAbfIBeleg90
Imports OLAbfILager90
Imports OLSysIInterop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Wawi.RENROZO.Paletten
Imports belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.Interop

''' <summary>
''' COM-creatable wrapper around a Jobs.EtikettenJob. ClassInterfaceType.None means COM clients see
''' only _EtikettenJob and the __EtikettenJob event source, never an interface generated from this
''' class. Each member forwards to _realObject and keeps no state of its own, so two wrappers built
''' on the same job see each other's changes.
''' </summary>
<ProgId("belviMex.EtikettenJob")> _
<Guid("816800c6-f5bd-41c6-aafc-d6b8ae6322cc")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(belviMex._EtikettenJob))> _
<ComSourceInterfaces(GetType(belviMex.__EtikettenJob))> _
Public Class EtikettenJob
    Implements belviMex.EtikettenJob
    ''' <summary>
    ''' # EVENTS
    ''' </summary>
    Public Event PaletteCreated(sVersandeinheit As String, nBelegJahr As Int16)
    ''' <summary>
    ''' This private declaration is what makes the class implement the PaletteCreated member of the
    ''' __EtikettenJob_Event interface. The event COM clients see through ComSourceInterfaces is the
    ''' public one above.
    ''' </summary>
    Private Event PaletteCreated1 As belviMex.__EtikettenJob_PaletteCreatedEventHandler Implements belviMex.__EtikettenJob_Event.PaletteCreated
    ''' <summary>
    ''' WithEvents is what lets the Handles clause on _realObject_PaletteCreated work. Assigning a
    ''' new job to this field detaches the handler from the old job and attaches it to the new one,
    ''' so both constructors get pallet notifications without wiring them by hand.
    ''' </summary>
    Private WithEvents _realObject As Jobs.EtikettenJob

#Region "Constructor"
    ''' <summary>
    ''' COM creation through the ProgId needs a public parameterless constructor. Each
    ''' client-created object therefore gets its own fresh engine job.
    ''' </summary>
    Public Sub New()
        ' Because the field is declared WithEvents, this one assignment also subscribes
        ' _realObject_PaletteCreated to the new job. A client created through the ProgId therefore
        ' gets PaletteCreated for every pallet the job reports, with no extra wiring. Initialize
        ' is the only member in this class that hands the job a Mandant, so clients that create
        ' the wrapper this way are expected to call it before relying on engine work.
        _realObject = New Jobs.EtikettenJob()
    End Sub

    ''' <summary>
    ''' Wraps an existing engine job without copying it, so both sides share one job. No Nothing
    ''' check is done here; a Nothing job fails only at the first member call.
    ''' </summary>
    Public Sub New(realObject As Jobs.EtikettenJob)
        ' Assigning Nothing to a WithEvents field attaches no handler and throws nothing, so
        ' construction always succeeds. With a real job, the handler is attached to that shared
        ' job, so a second wrapper around the same job raises its own PaletteCreated for each
        ' pallet event as well.
        _realObject = realObject
    End Sub
#End Region

#Region "Method: GetRealObject"
    ''' <summary>
    ''' Other interop wrappers take a COM argument, cast it to this class and call GetRealObject,
    ''' the same way this file unwraps the Sagede and pallet wrappers it receives.
    ''' </summary>
    Public Function GetRealObject() As Jobs.EtikettenJob
        ' The returned reference is the same job that every member of this wrapper forwards to.
        ' Anything a caller changes on it shows up on the next property read here. Other interop
        ' code that unwraps this wrapper, the way bSetLadungstraeger and CreatePalette unwrap
        ' theirs, works on the same engine state.
        Return _realObject
    End Function
#End Region

#Region "Eventwrapper"
    ''' <summary>
    ''' COM clients cannot take the .NET sender/EventArgs pair, so the arguments are flattened to
    ''' the two plain values the COM-visible PaletteCreated declares. A field added to
    ''' PaletteCreatedEventArgs reaches COM only if it is added to both event signatures.
    ''' </summary>
    Private Sub _realObject_PaletteCreated(sender As Object, e As PaletteCreatedEventArgs) Handles _realObject.PaletteCreated
        ' VB raises events synchronously. COM handlers run on the thread that raised the engine
        ' event and finish before the engine's own RaiseEvent returns, so a slow client handler
        ' holds up the engine code that created the pallet. If no COM client has subscribed,
        ' RaiseEvent does nothing. The sender is not passed on.
        RaiseEvent PaletteCreated(e.Versandeinheit, e.BelegJahr)
    End Sub

#End Region

#Region "Classelements"
    '******************************************controller
    Public Sub Initialize(man As OLSysIInterop90.Mandant, silentMode As Boolean) Implements _EtikettenJob.Initialize
        ' The client must pass the Sagede.OfficeLine.Interop90.Mandant class itself; any other
        ' implementation of the Mandant interface makes CType throw InvalidCastException before
        ' the engine is reached.
        _realObject.Initialize(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, silentMode)
    End Sub

    '************************************************************************************ Param
    ' Error-Collection
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements _EtikettenJob.oErrors
        Get
            ' A new wrapper object is built on every read, so two reads give distinct COM objects;
            ' clients should not compare them by identity.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property
    ''' <summary>
    ''' There is no setter. From COM, a production variant reaches the engine only through the
    ''' sVarianteProduktion argument of bInitJobForAdminFA and bInitJobForAdminFAWithLagerpos, which
    ''' both pass it to InitJobForAdminFa.
    ''' </summary>
    Public ReadOnly Property sVarianteProduktion() As String Implements _EtikettenJob.sVarianteProduktion
        Get
            Return _realObject.VarianteProduktion
        End Get
    End Property

    ''' <summary>
    ''' Writing here assigns the engine's JobId directly. bRead does not read this property; it
    ''' passes its own jobID argument to Read, so the value set here and the number given to bRead
    ''' are independent inputs.
    ''' </summary>
    Public Property lJobID() As Integer Implements _EtikettenJob.lJobID
        Get
            Return _realObject.JobId
        End Get
        Set(ByVal Value As Integer)
            _realObject.JobId = Value
        End Set
    End Property
    ''' <summary>
    ''' This is the engine's FaId field. The lFaID parameters of the bInitJobForAdminFA variants are
    ''' separate arguments, and the wrapper never copies one into the other.
    ''' </summary>
    Public Property lFaID() As Integer Implements _EtikettenJob.lFaID
        Get
            Return _realObject.FaId
        End Get
        Set(ByVal Value As Integer)
            _realObject.FaId = Value
        End Set
    End Property
    ''' <summary>
    ''' Like every Integer id in this class, the value goes through without a range or existence
    ''' check, so 0 or a negative id reaches the engine unchanged.
    ''' </summary>
    Public Property lPpsVkVerursacherBelPosID() As Integer Implements _EtikettenJob.lPpsVkVerursacherBelPosID
        Get
            Return _realObject.PpsVkVerursacherBelPosId
        End Get
        Set(ByVal Value As Integer)
            _realObject.PpsVkVerursacherBelPosId = Value
        End Set
    End Property
    ''' <summary>
    ''' The wrapper does not keep this id in step with lPpsVkVerursacherBelPosID. Each setter writes
    ''' only its own engine field, so a client that changes one must set the other itself.
    ''' </summary>
    Public Property lPpsVkVerursacherVorID() As Integer Implements _EtikettenJob.lPpsVkVerursacherVorID
        Get
            Return _realObject.PpsVkVerursacherVorId
        End Get
        Set(ByVal Value As Integer)
            _realObject.PpsVkVerursacherVorId = Value
        End Set
    End Property
    ''' <summary>
    ''' The document year is Int16, the same type the PaletteCreated event carries.
    ''' </summary>
    Public ReadOnly Property nBelegJahr() As Int16 Implements _EtikettenJob.nBelegJahr
        Get
            ' Read-only here. The ByRef nBelegJahr argument of CreatePalette is a separate
            ' variable, and the wrapper never writes it into this property.
            Return _realObject.Belegjahr
        End Get
    End Property

    ''' <summary>
    ''' Read-only. The wrapper offers no member that assigns the period.
    ''' </summary>
    Public ReadOnly Property lPeriode() As Integer Implements _EtikettenJob.lPeriode
        Get
            Return _realObject.Periode
        End Get
    End Property

    ''' <summary>
    ''' Read-only. COM clients change the article through bSetArtikel or the artikel argument of
    ''' bInitJobForAdmin, never by assignment.
    ''' </summary>
    Public ReadOnly Property sArtikelnummer() As String Implements _EtikettenJob.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property
    ''' <summary>
    ''' Read-only. This is the counterpart of the auspraegungId argument that bSetArtikel and
    ''' bInitJobForAdmin take together with the article number.
    ''' </summary>
    Public ReadOnly Property lAuspraegungId() As Integer Implements _EtikettenJob.lAuspraegungId
        Get
            Return _realObject.AuspraegungId
        End Get
    End Property

    Public ReadOnly Property oLadungstraeger() As lorroNix.jallaRexPos Implements _EtikettenJob.oLadungstraeger
        Get
            ' An unset carrier is returned as Nothing, not as a wrapper around Nothing, so clients
            ' can test it with Is Nothing.
            If _realObject.Ladungstraeger Is Nothing Then Return Nothing
            ' Each read builds a new Interop.jallaRexPos around whatever carrier the engine holds
            ' at that moment. Because it is exactly the class bSetLadungstraeger and CreatePalette
            ' cast to, an object read here can be passed back to them without an
            ' InvalidCastException.
            Return New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexPos(_realObject.Ladungstraeger)
        End Get
    End Property

    ''' <summary>
    ''' The carrier is exposed twice, as an object through oLadungstraeger and as this string. It is
    ''' set either through bSetLadungstraeger with an object or through bSetLadungstraeger2 with a
    ''' string, and the two reach different SetLadungstraeger overloads.
    ''' </summary>
    Public ReadOnly Property sLadungstraeger() As String Implements _EtikettenJob.sLadungstraeger
        Get
            Return _realObject.LadungstraegerKennzeichen
        End Get
    End Property

    Public ReadOnly Property colLagentrenner() As lorroNix.jallaRexCol Implements _EtikettenJob.colLagentrenner
        Get
            ' Nothing is passed through for an unset layer-separator collection, for the same
            ' reason.
            If _realObject.Lagentrenner Is Nothing Then Return Nothing
            ' Each read builds a fresh Interop.jallaRexCol. bSetLagentrenner and CreatePalette can
            ' unwrap it again because it is exactly that class.
            Return New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexCol(_realObject.Lagentrenner)
        End Get
    End Property

    ''' <summary>
    ''' Menge, MengeBasis and MengeLager are read as three separate engine values, and the wrapper
    ''' converts nothing between them. Changing the quantity from COM goes through SetMenge, which
    ''' always comes with a quantity kind.
    ''' </summary>
    Public ReadOnly Property cMenge() As Decimal Implements _EtikettenJob.cMenge
        Get
            Return _realObject.Menge
        End Get
    End Property

    ''' <summary>
    ''' Read-only. Every quantity in this block is read-only except cMengeHandelseinheiten and
    ''' cMengeVerbrauchereinheiten.
    ''' </summary>
    Public ReadOnly Property cMengeBasis() As Decimal Implements _EtikettenJob.cMengeBasis
        Get
            Return _realObject.MengeBasis
        End Get
    End Property

    ''' <summary>
    ''' Read-only. cMengeLagerUmrechnung, sMengeLagerEinheit and nMengeLagerNks further down read
    ''' the engine's matching factor, unit and Nks for this value, and none of them can be set
    ''' either.
    ''' </summary>
    Public ReadOnly Property cMengeLager() As Decimal Implements _EtikettenJob.cMengeLager
        Get
            Return _realObject.MengeLager
        End Get
    End Property

    ''' <summary>
    ''' Unlike the customer and supplier string setters further down, this setter hands the value to
    ''' the engine without a COMInteropHelper.HandleString call.
    ''' </summary>
    Public Property sMengeneinheit() As String Implements _EtikettenJob.sMengeneinheit
        Get
            Return _realObject.Mengeneinheit
        End Get
        Set(ByVal Value As String)
            _realObject.Mengeneinheit = Value
        End Set
    End Property

    ''' <summary>
    ''' Under VB's default overflow checking, CShort throws OverflowException for an out-of-range
    ''' value before the engine field changes. For example, an enum value of 2 is stored as the
    ''' Short 2, and the getter turns it back into the same enum member. Both directions convert by
    ''' number only, with no check that the number is a defined member.
    ''' </summary>
    Public Property nMengeart() As OLSysIInterop90.AbfMengenEnum Implements _EtikettenJob.nMengeart
        Get
            ' The engine keeps the quantity kind as Short, so it is widened to the COM enum on
            ' read.
            Return CType(_realObject.Mengeart, OLSysIInterop90.AbfMengenEnum)
        End Get
        Set(ByVal Value As OLSysIInterop90.AbfMengenEnum)
            ' The value is narrowed to Short on write; enum values outside -32768..32767 cannot be
            ' stored.
            _realObject.Mengeart = CShort(Value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only Short, taken unchanged from the engine's MengeNks. No member here lets a client
    ''' set it.
    ''' </summary>
    Public ReadOnly Property nMengeNks() As Short Implements _EtikettenJob.nMengeNks
        Get
            Return _realObject.MengeNks
        End Get
    End Property

    ''' <summary>
    ''' None of the target quantities in this block has a setter. SetSollmenge and SetSollmengeArt
    ''' are the members here that pass a target quantity or kind to the engine.
    ''' </summary>
    Public ReadOnly Property cSollMenge() As Decimal Implements _EtikettenJob.cSollMenge
        Get
            Return _realObject.SollMenge
        End Get
    End Property

    ''' <summary>
    ''' Read-only. The wrapper does not derive it from cSollMenge; each target value is a separate
    ''' engine read.
    ''' </summary>
    Public ReadOnly Property cSollMengeBasis() As Decimal Implements _EtikettenJob.cSollMengeBasis
        Get
            Return _realObject.SollMengeBasis
        End Get
    End Property

    Public ReadOnly Property cSollmengeLager() As Decimal Implements _EtikettenJob.cSollmengeLager
        Get
            Return _realObject.SollmengeLager
        End Get
    End Property

    Public ReadOnly Property sSollmengeEinheit() As String Implements _EtikettenJob.sSollmengeEinheit
        Get
            Return _realObject.SollmengeEinheit
        End Get
    End Property

    ''' <summary>
    ''' Unlike nMengeart, this kind has no setter, so SetSollmengeArt is the only member here that
    ''' passes a target-quantity kind to the engine.
    ''' </summary>
    Public ReadOnly Property nSollmengeArt() As OLSysIInterop90.AbfMengenEnum Implements _EtikettenJob.nSollmengeArt
        Get
            ' The target-quantity kind is stored as a number and cast to the COM enum on the way
            ' out.
            Return CType(_realObject.SollmengeArt, OLSysIInterop90.AbfMengenEnum)
        End Get
    End Property

    ''' <summary>
    ''' Decimal factor, read as the engine holds it. No rounding or conversion happens in the
    ''' wrapper.
    ''' </summary>
    Public ReadOnly Property cSollmengeUmrechnung() As Decimal Implements _EtikettenJob.cSollmengeUmrechnung
        Get
            Return _realObject.SollmengeUmrechnung
        End Get
    End Property

    Public ReadOnly Property nSollmengeNks() As Short Implements _EtikettenJob.nSollmengeNks
        Get
            Return _realObject.SollmengeNks
        End Get
    End Property

    ''' <summary>
    ''' This is one of only two writable quantities. The assignment goes straight to the engine
    ''' field, and the wrapper triggers no recalculation afterwards, so any follow-up such as Recalc
    ''' is left to the client.
    ''' </summary>
    Public Property cMengeHandelseinheiten() As Decimal Implements _EtikettenJob.cMengeHandelseinheiten
        Get
            Return _realObject.MengeHandelseinheiten
        End Get
        Set(ByVal Value As Decimal)
            _realObject.MengeHandelseinheiten = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as a plain Short, not as AbfMengenEnum like nMengeart. SetMengeartHandelseinheit
    ''' takes the enum, so reading and writing this kind use different types.
    ''' </summary>
    Public ReadOnly Property nMengeartHandelseinheit() As Short Implements _EtikettenJob.nMengeartHandelseinheit
        Get
            Return _realObject.MengeartHandelseinheit
        End Get
    End Property

    ''' <summary>
    ''' Decimal conversion factor, read-only. It is not recomputed when cMengeHandelseinheiten is
    ''' set through this wrapper.
    ''' </summary>
    Public ReadOnly Property cMengeHandelseinheitUmrechnung() As Decimal Implements _EtikettenJob.cMengeHandelseinheitUmrechnung
        Get
            Return _realObject.MengeHandelseinheitUmrechnung
        End Get
    End Property

    Public ReadOnly Property nMengeHandelseinheitNks() As Short Implements _EtikettenJob.nMengeHandelseinheitNks
        Get
            Return _realObject.MengeHandelseinheitNks
        End Get
    End Property

    ''' <summary>
    ''' Writable for the same reason as cMengeHandelseinheiten. The value goes straight to the
    ''' engine, and nothing is recalculated by the wrapper.
    ''' </summary>
    Public Property cMengeVerbrauchereinheiten() As Decimal Implements _EtikettenJob.cMengeVerbrauchereinheiten
        Get
            Return _realObject.MengeVerbrauchereinheiten
        End Get
        Set(ByVal Value As Decimal)
            _realObject.MengeVerbrauchereinheiten = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain Short. SetMengeVerbrauchereinheit and SetMengeartVerbrauchereinheit both take their
    ''' mengeart as Short too, so for consumer units no enum conversion happens in either direction.
    ''' </summary>
    Public ReadOnly Property nMengeartVerbrauchereinheit() As Short Implements _EtikettenJob.nMengeartVerbrauchereinheit
        Get
            Return _realObject.MengeartVerbrauchereinheit
        End Get
    End Property

    ''' <summary>
    ''' This conversion factor is a Double, unlike the Decimal factors of the other units. That
    ''' matches the Double MengenUmrechnung parameter of SetMengeVerbrauchereinheit.
    ''' </summary>
    Public ReadOnly Property dMengeVerbrauchereinheitUmrechnung() As Double Implements _EtikettenJob.dMengeVerbrauchereinheitUmrechnung
        Get
            Return _realObject.MengeVerbrauchereinheitUmrechnung
        End Get
    End Property

    Public ReadOnly Property nMengeVerbrauchereinheitNks() As Short Implements _EtikettenJob.nMengeVerbrauchereinheitNks
        Get
            Return _realObject.MengeVerbrauchereinheitNks
        End Get
    End Property

    ''' <summary>
    ''' Read-only. SetMengeVerbrauchereinheit is the member here that passes a new count per trade
    ''' unit to the engine, together with quantity, kind, unit and factor.
    ''' </summary>
    Public ReadOnly Property cMengeVerbrauchereinheitenJeHandelseinheit() As Decimal Implements _EtikettenJob.cMengeVerbrauchereinheitenJeHandelseinheit
        Get
            Return _realObject.MengeVerbrauchereinheitenJeHandelseinheit
        End Get
    End Property

    ''' <summary>
    ''' Every weight in this block is a read-only Decimal read straight from the engine. Nothing
    ''' here caches a weight, so each read shows the engine's current value. bReadGewichte is the
    ''' member that hands the job to EtikettenJobDataProvider.ReadGewichte.
    ''' </summary>
    Public ReadOnly Property cNettogewicht() As Decimal Implements _EtikettenJob.cNettogewicht
        Get
            Return _realObject.Nettogewicht
        End Get
    End Property

    Public ReadOnly Property cBruttogewichtOhneLT() As Decimal Implements _EtikettenJob.cBruttogewichtOhneLT
        Get
            ' OhneLT and MitLT read two separate engine fields. The wrapper does not compute one
            ' from the other or from cTaragewicht.
            Return _realObject.BruttogewichtOhneLt
        End Get
    End Property

    Public ReadOnly Property cBruttogewichtMitLT() As Decimal Implements _EtikettenJob.cBruttogewichtMitLT
        Get
            Return _realObject.BruttogewichtMitLt
        End Get
    End Property

    Public ReadOnly Property cTaragewicht() As Decimal Implements _EtikettenJob.cTaragewicht
        Get
            Return _realObject.Taragewicht
        End Get
    End Property

    ''' <summary>
    ''' The Basis, LME, VK and VP groups each read a Netto field and a Brutto field. No relation
    ''' between the members of a pair is enforced here.
    ''' </summary>
    Public ReadOnly Property cGewichtBasisNetto() As Decimal Implements _EtikettenJob.cGewichtBasisNetto
        Get
            Return _realObject.GewichtBasisNetto
        End Get
    End Property

    Public ReadOnly Property cGewichtBasisBrutto() As Decimal Implements _EtikettenJob.cGewichtBasisBrutto
        Get
            Return _realObject.GewichtBasisBrutto
        End Get
    End Property

    Public ReadOnly Property cGewichtLMENetto() As Decimal Implements _EtikettenJob.cGewichtLMENetto
        Get
            Return _realObject.GewichtLmeNetto
        End Get
    End Property

    Public ReadOnly Property cGewichtLMEBrutto() As Decimal Implements _EtikettenJob.cGewichtLMEBrutto
        Get
            Return _realObject.GewichtLmeBrutto
        End Get
    End Property

    Public ReadOnly Property cGewichtVKNetto() As Decimal Implements _EtikettenJob.cGewichtVKNetto
        Get
            Return _realObject.GewichtVkNetto
        End Get
    End Property

    Public ReadOnly Property cGewichtVKBrutto() As Decimal Implements _EtikettenJob.cGewichtVKBrutto
        Get
            Return _realObject.GewichtVkBrutto
        End Get
    End Property

    Public ReadOnly Property cGewichtVPNetto() As Decimal Implements _EtikettenJob.cGewichtVPNetto
        Get
            Return _realObject.GewichtVpNetto
        End Get
    End Property

    Public ReadOnly Property cGewichtVPBrutto() As Decimal Implements _EtikettenJob.cGewichtVPBrutto
        Get
            Return _realObject.GewichtVpBrutto
        End Get
    End Property

    ''' <summary>
    ''' The base unit and its Nks, and the VK, Lager and VP factors, units and Nks below, are all
    ''' read-only values taken from engine fields.
    ''' </summary>
    Public ReadOnly Property sMengeBasisEinheit() As String Implements _EtikettenJob.sMengeBasisEinheit
        Get
            Return _realObject.MengeBasisEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeBasisNKS() As Short Implements _EtikettenJob.nMengeBasisNKS
        Get
            Return _realObject.MengeBasisNks
        End Get
    End Property

    Public ReadOnly Property cMengeVKUmrechnung() As Decimal Implements _EtikettenJob.cMengeVKUmrechnung
        Get
            Return _realObject.MengeVkUmrechnung
        End Get
    End Property

    Public ReadOnly Property sMengeVKEinheit() As String Implements _EtikettenJob.sMengeVKEinheit
        Get
            Return _realObject.MengeVkEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeVKNKS() As Short Implements _EtikettenJob.nMengeVKNKS
        Get
            Return _realObject.MengeVkNks
        End Get
    End Property

    Public ReadOnly Property cMengeLagerUmrechnung() As Decimal Implements _EtikettenJob.cMengeLagerUmrechnung
        Get
            Return _realObject.MengeLagerUmrechnung
        End Get
    End Property

    Public ReadOnly Property sMengeLagerEinheit() As String Implements _EtikettenJob.sMengeLagerEinheit
        Get
            Return _realObject.MengeLagerEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeLagerNks() As Short Implements _EtikettenJob.nMengeLagerNks
        Get
            Return _realObject.MengeLagerNks
        End Get
    End Property

    Public ReadOnly Property cMengeVPUmrechnung() As Decimal Implements _EtikettenJob.cMengeVPUmrechnung
        Get
            Return _realObject.MengeVpUmrechnung
        End Get
    End Property

    Public ReadOnly Property sMengeVPEinheit() As String Implements _EtikettenJob.sMengeVPEinheit
        Get
            Return _realObject.MengeVpEinheit
        End Get
    End Property


    Public ReadOnly Property nMengeVPNKS() As Short Implements _EtikettenJob.nMengeVPNKS
        Get
            Return _realObject.MengeVpNks
        End Get
    End Property

    ''' <summary>
    ''' Each read builds a new UserPropertyCollection wrapper. It is the same Interop90 class that
    ''' CreatePalette casts colUserDefinedPropertiesPal and colUserDefinedPropertiesPalPos to, so a
    ''' collection read here can be passed there.
    ''' </summary>
    Public ReadOnly Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements _EtikettenJob.UserProperties
        Get
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
    End Property

    ''' <summary>
    ''' The getter passes name to the engine as it arrives, without the HandleString call that the
    ''' setter makes first.
    ''' </summary>
    Public Property UserDefinedProperty(name As String) As Object Implements _EtikettenJob.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' The property name passes through COMInteropHelper.HandleString before it is used as
            ' the key, as most string inputs in this class do.
            COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property

    Public ReadOnly Property oBeleg() As OLAbfIBeleg90.AbfBeleg Implements _EtikettenJob.oBeleg
        Get
            ' Wrapped anew on every read, like the position, storage position and configuration
            ' below.
            Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(_realObject.Beleg)
        End Get
    End Property

    Public ReadOnly Property oPos() As OLAbfIBeleg90.AbfBelegPosition Implements _EtikettenJob.oPos
        Get
            ' Each read wraps whatever position the engine holds at that moment. The result is the
            ' AbfBelegPosition class that bInitJobForAdmin casts its pos argument to.
            Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition(_realObject.Pos)
        End Get
    End Property

    Public ReadOnly Property oLagerPos() As OLAbfILager90.clsAbfLagerPosition Implements _EtikettenJob.oLagerPos
        Get
            ' The result is the Interop90.AbfLagerPosition class that bInitJobForAdmin and
            ' bInitJobForAdminFAWithLagerpos cast their storage-position arguments to, so it can
            ' be handed back to them.
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(_realObject.LagerPos)
        End Get
    End Property

    Public ReadOnly Property oConfig() As belviMex.EtikettenConfig Implements _EtikettenJob.oConfig
        Get
            ' A new config wrapper is built on every read around the engine's Config object.
            Return New EtikettenConfig(_realObject.Config)
        End Get
    End Property


#End Region

#Region "Classmethods"
    '****************************************veranlassung

    Public Function bRead(ByVal jobID As Integer) As Boolean Implements _EtikettenJob.bRead
        ' Read's Boolean is returned unchanged. The wrapper adds no error handling, so an
        ' exception from the engine reaches the COM client as a failed call, not as False.
        Return _realObject.Read(jobID)
    End Function

    ''' <summary>
    ''' Always returns True. Any failure in ReadGewichte reaches the client only as an exception,
    ''' never as False.
    ''' </summary>
    Public Function bReadGewichte() As Boolean Implements _EtikettenJob.bReadGewichte
        ' The weights are read by EtikettenJobDataProvider, not by a method of the job. It
        ' receives the engine job itself, not this wrapper, so whatever it stores on the job is
        ' what the weight properties above then return.
        EtikettenJobDataProvider.ReadGewichte(_realObject)
        Return True
    End Function
    Public Function bSave() As Boolean Implements _EtikettenJob.bSave
        ' Save's result is passed through. The wrapper does not inspect the job's errors itself; a
        ' client that wants details after False must read oErrors.
        Return _realObject.Save()
    End Function

    '****************************************Access
    Public Function bSetArtikel(ByVal artikelnummer As String, _
                                ByVal auspraegungId As Integer) As Boolean _
                                  Implements _EtikettenJob.bSetArtikel
        ' String arguments from COM go through COMInteropHelper.HandleString before the engine
        ' sees them.
        COMInteropHelper.HandleString(artikelnummer)
        ' The article number and variant id reach SetArtikel together in one call. Because
        ' Artikelnummer and AuspraegungId are read-only above, this is the COM route for changing
        ' them.
        Return _realObject.SetArtikel(artikelnummer, auspraegungId)
    End Function

    ''' <summary>
    ''' A Nothing carrier and a wrapped carrier both reach the object overload of SetLadungstraeger,
    ''' so clearing the carrier and setting one take the same engine path.
    ''' </summary>
    Public Function bSetLadungstraeger(ByVal oLadungstraeger As lorroNix.jallaRexPos) As Boolean Implements _EtikettenJob.bSetLadungstraeger
        If oLadungstraeger Is Nothing Then
            ' CType(Nothing, Ladungstraeger) gives the Nothing a type, so the compiler picks the
            ' overload that takes a carrier object. A bare Nothing would be ambiguous with the
            ' String overload that bSetLadungstraeger2 uses.
            Return _realObject.SetLadungstraeger(CType(Nothing, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Ladungstraeger))
        Else
            ' Only objects of the Interop.jallaRexPos wrapper class can be unwrapped. Any
            ' other implementation of the COM interface throws InvalidCastException here.
            Return _realObject.SetLadungstraeger(CType(oLadungstraeger, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexPos).GetRealObject())
        End If
    End Function

    ''' <summary>
    ''' A String parameter binds to the engine's String overload without a cast, so no Nothing
    ''' branch is needed here. The string goes through HandleString and then to SetLadungstraeger.
    ''' </summary>
    Public Function bSetLadungstraeger2(ByVal sLadungstraeger As String) As Boolean Implements _EtikettenJob.bSetLadungstraeger2
        COMInteropHelper.HandleString(sLadungstraeger)
        Return _realObject.SetLadungstraeger(sLadungstraeger)
    End Function

    ''' <summary>
    ''' This mirrors bSetLadungstraeger for the layer separators: Nothing clears through the typed
    ''' overload, and anything else is unwrapped first.
    ''' </summary>
    Public Function bSetLagentrenner(ByVal colLagentrenner As lorroNix.jallaRexCol) As Boolean Implements _EtikettenJob.bSetLagentrenner
        If colLagentrenner Is Nothing Then
            ' As in bSetLadungstraeger, the typed Nothing selects the collection overload of
            ' SetLagentrenner rather than the String overload.
            Return _realObject.SetLagentrenner(CType(Nothing, belnetor.OfficeLine.Wawi.RENROZO.Paletten.LadungstraegerCollection))
        Else
            ' Only Interop.jallaRexCol objects can be unwrapped. Any other implementation of
            ' jallaRexCol makes CType throw InvalidCastException before the engine is called.
            Return _realObject.SetLagentrenner(CType(colLagentrenner, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexCol).GetRealObject())
        End If
    End Function

    ''' <summary>
    ''' This is the string form. As in bSetLadungstraeger2, the typed parameter picks the String
    ''' overload of SetLagentrenner without a cast.
    ''' </summary>
    Public Function bSetLagentrenner2(ByVal sLagentrenner As String) As Boolean Implements _EtikettenJob.bSetLagentrenner2
        COMInteropHelper.HandleString(sLagentrenner)
        Return _realObject.SetLagentrenner(sLagentrenner)
    End Function

    '****************************************Cleanup
    Public Sub Clear() Implements _EtikettenJob.Clear
        ' Clear is forwarded as it is. The WithEvents subscription stays on the same job, so
        ' PaletteCreated events after Clear still reach COM clients.
        _realObject.Clear()
    End Sub
    ''' <summary>
    ''' Both arguments are passed on unchanged and unchecked. bSetKunde and bSetLieferant are the
    ''' string-keyed alternatives, and they run their key through HandleString first.
    ''' </summary>
    Public Function bSetAdresse(ByVal adr As Integer, ByVal kunde As Boolean) As Boolean Implements _EtikettenJob.bSetAdresse
        Return _realObject.SetAdresse(adr, kunde)
    End Function

    ''' <summary>
    ''' The account string goes through HandleString before SetKunde. The result is the engine's
    ''' Boolean.
    ''' </summary>
    Public Function bSetKunde(ByVal kto As String) As Boolean Implements _EtikettenJob.bSetKunde
        COMInteropHelper.HandleString(kto)
        Return _realObject.SetKunde(kto)
    End Function

    ''' <summary>
    ''' This is the supplier counterpart of bSetKunde, with the same HandleString step before the
    ''' engine call.
    ''' </summary>
    Public Function bSetLieferant(ByVal kto As String) As Boolean Implements _EtikettenJob.bSetLieferant
        COMInteropHelper.HandleString(kto)
        Return _realObject.SetLieferant(kto)
    End Function

    '****************************************PublicMethods
    Public Sub SetSollmenge(ByVal menge As Decimal, ByVal nMengeart As OLSysIInterop90.AbfMengenEnum) Implements _EtikettenJob.SetSollmenge
        ' The enum is handed to the engine as the enum type, without the CShort narrowing that the
        ' nMengeart setter does.
        _realObject.SetSollmenge(menge, nMengeart)
    End Sub
    Public Sub SetSollmengeArt(ByVal nMengeart As OLSysIInterop90.AbfMengenEnum) Implements _EtikettenJob.SetSollmengeArt
        ' Only the kind is passed here, so the engine's target quantity is left to the engine's
        ' SetSollmengeArt.
        _realObject.SetSollmengeArt(nMengeart)
    End Sub
    Public Sub SetMenge(ByVal menge As Decimal, ByVal nMengeart As OLSysIInterop90.AbfMengenEnum) Implements _EtikettenJob.SetMenge
        _realObject.SetMenge(menge, nMengeart)
    End Sub
    Public Sub SetMengeArt(ByVal nMengeart As OLSysIInterop90.AbfMengenEnum) Implements _EtikettenJob.SetMengeArt
        ' Two routes exist for the quantity kind: the nMengeart setter assigns the engine's
        ' Mengeart field, and this method calls the engine's SetMengeArt. They reach different
        ' engine members.
        _realObject.SetMengeArt(nMengeart)
    End Sub
    Public Sub SetMengeartHandelseinheit(ByVal nMengeart As OLSysIInterop90.AbfMengenEnum) Implements _EtikettenJob.SetMengeartHandelseinheit
        ' The enum is passed unchanged, while nMengeartHandelseinheit reads the result back as a
        ' Short.
        _realObject.SetMengeartHandelseinheit(nMengeart)
    End Sub
    ''' <summary>
    ''' MengenUmrechnung is ByRef, so any value the engine writes back reaches the COM caller.
    ''' </summary>
    Public Sub SetMengeVerbrauchereinheit(ByVal menge As Decimal, ByVal mengeart As Short, ByVal Mengeneinheit As String, ByVal MengeVerbrauchereinheitenJeHandelseinheit As Decimal, ByRef MengenUmrechnung As Double) Implements _EtikettenJob.SetMengeVerbrauchereinheit
        ' All five arguments go to the engine in the same order. mengeart is a plain Short here,
        ' not AbfMengenEnum as in SetMenge.
        _realObject.SetMengeVerbrauchereinheit(menge, mengeart, Mengeneinheit, MengeVerbrauchereinheitenJeHandelseinheit, MengenUmrechnung)
    End Sub
    ''' <summary>
    ''' Omitted optionals are passed on as "", 0 and 0; the engine cannot tell an omitted argument
    ''' from an explicit empty or zero one.
    ''' </summary>
    Public Sub SetMengeartVerbrauchereinheit(ByVal mengeart As Short,
                                             Optional ByVal Mengeneinheit As String = "",
                                             Optional ByVal MengeVerbrauchereinheitenJeHandelseinheit As Decimal = 0,
                                             Optional ByVal MengenUmrechnung As Double = 0) Implements _EtikettenJob.SetMengeartVerbrauchereinheit
        ' With every optional omitted, a call with mengeart 3 reaches the engine as (3, "", 0, 0),
        ' the same as a call that passes those values explicitly.
        _realObject.SetMengeartVerbrauchereinheit(mengeart, Mengeneinheit, MengeVerbrauchereinheitenJeHandelseinheit, MengenUmrechnung)
    End Sub
    Public Sub RefreshSollmengen() Implements _EtikettenJob.RefreshSollmengen
        ' RefreshSollmengen and RefreshSollmengen2 are separate engine methods. The wrapper never
        ' calls one from the other, so a client must pick the one it needs.
        _realObject.RefreshSollmengen()
    End Sub
    Public Sub RefreshSollmengen2() Implements _EtikettenJob.RefreshSollmengen2
        _realObject.RefreshSollmengen2()
    End Sub
    Public Sub Recalc() Implements _EtikettenJob.Recalc
        ' Recalc takes no arguments here. It is the client's explicit step after writing
        ' quantities through the setters, which recalculate nothing themselves.
        _realObject.Recalc()
    End Sub
    Public Sub RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit() Implements _EtikettenJob.RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit
        ' This is the narrower recalculation the engine offers next to Recalc and
        ' RecalcPackschema. All three are forwarded without arguments.
        _realObject.RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit()
    End Sub
    Public Sub RecalcPackschema() Implements _EtikettenJob.RecalcPackschema
        _realObject.RecalcPackschema()
    End Sub


    '************************************************************************************ Status
    Public Function Freigeben(ByVal cancelOnWarnings As Boolean, ByVal mitApplikator As Boolean) As Boolean Implements _EtikettenJob.Freigeben
        ' Both flags pass straight through, and the Boolean result is the engine's.
        Return _realObject.Freigeben(cancelOnWarnings, mitApplikator)
    End Function
    ''' <summary>
    ''' The COM-facing member name comes from the interface; it calls Sperren on the engine job.
    ''' </summary>
    Public Sub Speren() Implements _EtikettenJob.Speren
        _realObject.Sperren()
    End Sub
    Public Sub Beenden() Implements _EtikettenJob.Beenden
        ' Beenden is forwarded as it is. The bIstBeendet setter further down writes the engine's
        ' IstBeendet field directly and does not go through this call.
        _realObject.Beenden()
    End Sub
    ''' <summary>
    ''' bericht and printer go through HandleString. anzahl and istVk are passed unchecked, so 0 or
    ''' a negative count reaches the engine.
    ''' </summary>
    Public Function bSave2Stammdaten(ByVal bericht As String, ByVal printer As String, ByVal anzahl As Integer, ByVal istVk As Boolean) As Boolean Implements _EtikettenJob.bSave2Stammdaten
        COMInteropHelper.HandleString(bericht)
        COMInteropHelper.HandleString(printer)
        Return _realObject.Save2Stammdaten(bericht, printer, anzahl, istVk)
    End Function

    '************************************************************************************ Verwaltung

    Public Function bInitJobForAdmin(ByVal artikel As String, _
                                     ByVal auspraegungId As Integer, _
                                     ByVal lAdminMode As belviMex.PAL_ETI_ASSIST_MODES, _
                                     Optional ByVal beleg As OLAbfIBeleg90.AbfBeleg = Nothing, _
                                     Optional ByVal pos As OLAbfIBeleg90.AbfBelegPosition = Nothing, _
                                     Optional ByVal lagerPos As OLAbfILager90.clsAbfLagerPosition = Nothing) As Boolean _
                                        Implements _EtikettenJob.bInitJobForAdmin

        ' Typed Nothing defaults, so any optional document, position or storage position the
        ' client leaves out reaches the engine as Nothing.
        Dim realBeleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg = Nothing
        Dim realPos As Sagede.OfficeLine.Wawi.BelegEngine.BelegPosition = Nothing
        Dim realLagerPos As Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition = Nothing
        ' A supplied document must be the Interop90.AbfBeleg class; the same holds for the
        ' position and storage-position wrappers below.
        If beleg IsNot Nothing Then
            realBeleg = CType(beleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject
        End If
        If pos IsNot Nothing Then
            realPos = CType(pos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject
        End If
        If lagerPos IsNot Nothing Then
            realLagerPos = CType(lagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject
        End If

        ' artikel is prepared only after the three object arguments are unwrapped, so an argument
        ' of the wrong class throws InvalidCastException before the string is touched.
        COMInteropHelper.HandleString(artikel)
        ' lAdminMode is passed as the belviMex enum without conversion, and auspraegungId is not
        ' checked.
        Return _realObject.InitJobForAdmin(artikel,
                                           auspraegungId,
                                           lAdminMode,
                                           realBeleg,
                                           realPos,
                                           realLagerPos)
    End Function
    Public Sub RefreshKundenArtikel(ByVal vk As Boolean, _
                                    ByVal artikel As String, _
                                    ByVal auspraegungId As Integer, _
                                    ByVal kunde As String) Implements _EtikettenJob.RefreshKundenArtikel
        ' Both strings go through HandleString. vk and auspraegungId are passed on unchanged.
        COMInteropHelper.HandleString(artikel)
        COMInteropHelper.HandleString(kunde)
        _realObject.RefreshKundenArtikel(vk, artikel, auspraegungId, kunde)
    End Sub
    ''' <summary>
    ''' The COM name differs from the engine method it calls, ReadFaVerursacherVkAdresse.
    ''' </summary>
    Public Sub gFAGetEmpfaenger() Implements _EtikettenJob.gFAGetEmpfaenger
        ' It takes no arguments and returns nothing, so a COM client sees no direct result of the
        ' read.
        _realObject.ReadFaVerursacherVkAdresse()
    End Sub
    Public Sub mApplikatorDruckjobFreigeben() Implements _EtikettenJob.mApplikatorDruckjobFreigeben
        ' Forwarded without arguments. The mitApplikator flag of Freigeben is a separate input.
        _realObject.ApplikatorDruckjobFreigeben()
    End Sub
    '************************************************************************************ internals
    Public Property bIstBeendet() As Boolean Implements _EtikettenJob.bIstBeendet
        Get
            ' The status flags in this block are writable from COM and assigned directly. A client
            ' can therefore set IstBeendet or IstFreigegeben without going through Beenden or
            ' Freigeben.
            Return _realObject.IstBeendet
        End Get
        Set(ByVal Value As Boolean)
            _realObject.IstBeendet = Value
        End Set
    End Property
    Public Property bIstFreigegeben() As Boolean Implements _EtikettenJob.bIstFreigegeben
        Get
            ' bIstFreigegeben and dtFreigabedatum are separate fields. Setting one here does not
            ' update the other.
            Return _realObject.IstFreigegeben
        End Get
        Set(ByVal Value As Boolean)
            _realObject.IstFreigegeben = Value
        End Set
    End Property
    Public Property bIstTemporaer() As Boolean Implements _EtikettenJob.bIstTemporaer
        Get
            Return _realObject.IstTemporaer
        End Get
        Set(ByVal Value As Boolean)
            _realObject.IstTemporaer = Value
        End Set
    End Property
    Public Property bMehrprodZulaessig() As Boolean Implements _EtikettenJob.bMehrprodZulaessig
        Get
            Return _realObject.MehrprodZulaessig
        End Get
        Set(ByVal Value As Boolean)
            _realObject.MehrprodZulaessig = Value
        End Set
    End Property
    Public Property bMitChargenTmp() As Boolean Implements _EtikettenJob.bMitChargenTmp
        Get
            ' The three Tmp flags are plain Boolean values passed through. bMitSerienNrTmp maps to
            ' the engine's MitSerienNummerTmp despite the shorter COM name.
            Return _realObject.MitChargenTmp
        End Get
        Set(ByVal Value As Boolean)
            _realObject.MitChargenTmp = Value
        End Set
    End Property
    Public Property bMitLagerfuehrungTmp() As Boolean Implements _EtikettenJob.bMitLagerfuehrungTmp
        Get
            Return _realObject.MitLagerfuehrungTmp
        End Get
        Set(ByVal Value As Boolean)
            _realObject.MitLagerfuehrungTmp = Value
        End Set
    End Property
    Public Property bMitSerienNrTmp() As Boolean Implements _EtikettenJob.bMitSerienNrTmp
        Get
            Return _realObject.MitSerienNummerTmp
        End Get
        Set(ByVal Value As Boolean)
            _realObject.MitSerienNummerTmp = Value
        End Set
    End Property
    Public Property dtFreigabedatum() As Date Implements _EtikettenJob.dtFreigabedatum
        Get
            ' The Date is passed through unchanged in both directions. The wrapper does not
            ' compare it with dtStatusDatum.
            Return _realObject.Freigabedatum
        End Get
        Set(ByVal Value As Date)
            _realObject.Freigabedatum = Value
        End Set
    End Property
    Public Property dtStatusDatum() As Date Implements _EtikettenJob.dtStatusDatum
        Get
            Return _realObject.StatusDatum
        End Get
        Set(ByVal Value As Date)
            _realObject.StatusDatum = Value
        End Set
    End Property
    ''' <summary>
    ''' This has the same belviMex enum type as the lAdminMode argument of bInitJobForAdmin, but the
    ''' wrapper never copies one into the other.
    ''' </summary>
    Public Property lAdminModeTmp() As belviMex.PAL_ETI_ASSIST_MODES Implements _EtikettenJob.lAdminModeTmp
        Get
            Return _realObject.AdminModeTmp
        End Get
        Set(ByVal Value As belviMex.PAL_ETI_ASSIST_MODES)
            _realObject.AdminModeTmp = Value
        End Set
    End Property
    ''' <summary>
    ''' lAnzahlIEKartonProLage and lAnzahlLagen are the job's stored counts. CreatePalette takes
    ''' separate ...Manuell arguments, passes them to the engine alongside and never writes them
    ''' back here.
    ''' </summary>
    Public Property lAnzahlIEKartonProLage() As Integer Implements _EtikettenJob.lAnzahlIEKartonProLage
        Get
            Return _realObject.AnzahlIEKartonProLage
        End Get
        Set(ByVal Value As Integer)
            _realObject.AnzahlIEKartonProLage = Value
        End Set
    End Property
    ''' <summary>
    ''' The wrapper does not reject 0 or a negative count.
    ''' </summary>
    Public Property lAnzahlLagen() As Integer Implements _EtikettenJob.lAnzahlLagen
        Get
            Return _realObject.AnzahlLagen
        End Get
        Set(ByVal Value As Integer)
            _realObject.AnzahlLagen = Value
        End Set
    End Property
    ''' <summary>
    ''' lBelIDEK, lBelIDVK, lVorIDEK and lVorIDVK are independent Integer fields. The sBelegnummerEK
    ''' and sBelegnummerVK strings are neither looked up nor checked against them here.
    ''' </summary>
    Public Property lBelIDEK() As Integer Implements _EtikettenJob.lBelIDEK
        Get
            Return _realObject.BelIdEk
        End Get
        Set(ByVal Value As Integer)
            _realObject.BelIdEk = Value
        End Set
    End Property
    Public Property lBelIDVK() As Integer Implements _EtikettenJob.lBelIDVK
        Get
            Return _realObject.BelIdVk
        End Get
        Set(ByVal Value As Integer)
            _realObject.BelIdVk = Value
        End Set
    End Property
    ''' <summary>
    ''' These address numbers are plain fields. bSetAdresse, bSetKunde and bSetLieferant are the
    ''' members that hand address data to the engine through a method call.
    ''' </summary>
    Public Property lKundeAdressNr() As Integer Implements _EtikettenJob.lKundeAdressNr
        Get
            Return _realObject.KundeAdressNummer
        End Get
        Set(ByVal Value As Integer)
            _realObject.KundeAdressNummer = Value
        End Set
    End Property
    Public Property lLieferantAdressNr() As Integer Implements _EtikettenJob.lLieferantAdressNr
        Get
            Return _realObject.LieferantAdressNummer
        End Get
        Set(ByVal Value As Integer)
            _realObject.LieferantAdressNummer = Value
        End Set
    End Property
    Public Property lVorIDEK() As Integer Implements _EtikettenJob.lVorIDEK
        Get
            Return _realObject.VorIdEk
        End Get
        Set(ByVal Value As Integer)
            _realObject.VorIdEk = Value
        End Set
    End Property
    Public Property lVorIDVK() As Integer Implements _EtikettenJob.lVorIDVK
        Get
            Return _realObject.VorIdVk
        End Get
        Set(ByVal Value As Integer)
            _realObject.VorIdVk = Value
        End Set
    End Property
    ''' <summary>
    ''' The target storage place id is assigned without checking that the place exists or fits
    ''' sZiellager.
    ''' </summary>
    Public Property lZielLagerplatzID() As Integer Implements _EtikettenJob.lZielLagerplatzID
        Get
            Return _realObject.ZielLagerplatzId
        End Get
        Set(ByVal Value As Integer)
            _realObject.ZielLagerplatzId = Value
        End Set
    End Property
    ''' <summary>
    ''' Every setter from sArbeitsplatz through sEANVerbrauchereinheit assigns the value without a
    ''' HandleString call. Every setter from sFreigegebenVon onward calls it first.
    ''' </summary>
    Public Property sArbeitsplatz() As String Implements _EtikettenJob.sArbeitsplatz
        Get
            Return _realObject.Arbeitsplatz
        End Get
        Set(ByVal Value As String)
            _realObject.Arbeitsplatz = Value
        End Set
    End Property
    ''' <summary>
    ''' The active workstation is a separate engine field from sArbeitsplatz, and writing either one
    ''' leaves the other as it was.
    ''' </summary>
    Public Property sArbeitsplatzAktiv() As String Implements _EtikettenJob.sArbeitsplatzAktiv
        Get
            Return _realObject.ArbeitsplatzAktiv
        End Get
        Set(ByVal Value As String)
            _realObject.ArbeitsplatzAktiv = Value
        End Set
    End Property
    Public Property sBelegnummerEK() As String Implements _EtikettenJob.sBelegnummerEK
        Get
            Return _realObject.BelegnummerEk
        End Get
        Set(ByVal Value As String)
            _realObject.BelegnummerEk = Value
        End Set
    End Property
    Public Property sBelegnummerVK() As String Implements _EtikettenJob.sBelegnummerVK
        Get
            Return _realObject.BelegnummerVk
        End Get
        Set(ByVal Value As String)
            _realObject.BelegnummerVk = Value
        End Set
    End Property
    Public Property sBezeichnung1() As String Implements _EtikettenJob.sBezeichnung1
        Get
            Return _realObject.Bezeichnung1
        End Get
        Set(ByVal Value As String)
            _realObject.Bezeichnung1 = Value
        End Set
    End Property
    Public Property sBezeichnung2() As String Implements _EtikettenJob.sBezeichnung2
        Get
            Return _realObject.Bezeichnung2
        End Get
        Set(ByVal Value As String)
            _realObject.Bezeichnung2 = Value
        End Set
    End Property
    ''' <summary>
    ''' The EAN strings in this group are stored as given. The wrapper checks neither length nor
    ''' check digit.
    ''' </summary>
    Public Property sEANHandelseinheit() As String Implements _EtikettenJob.sEANHandelseinheit
        Get
            Return _realObject.EANHandelseinheit
        End Get
        Set(ByVal Value As String)
            _realObject.EANHandelseinheit = Value
        End Set
    End Property
    Public Property sEANHandelseinheitIndustrie() As String Implements _EtikettenJob.sEANHandelseinheitIndustrie
        Get
            Return _realObject.EANHandelseinheitIndustrie
        End Get
        Set(ByVal Value As String)
            _realObject.EANHandelseinheitIndustrie = Value
        End Set
    End Property
    Public Property sEANVerbrauchereinheit() As String Implements _EtikettenJob.sEANVerbrauchereinheit
        Get
            Return _realObject.EANVerbrauchereinheit
        End Get
        Set(ByVal Value As String)
            _realObject.EANVerbrauchereinheit = Value
        End Set
    End Property
    ''' <summary>
    ''' HandleString is called as a statement on the value before the engine assignment, so only its
    ''' side effects matter to what the engine receives.
    ''' </summary>
    Public Property sFreigegebenVon() As String Implements _EtikettenJob.sFreigegebenVon
        Get
            Return _realObject.FreigegebenVon
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.FreigegebenVon = Value
        End Set
    End Property
    ''' <summary>
    ''' The customer fields from sKunde through sKundeZusatz each write one engine field and call
    ''' nothing else. bSetKunde is the member that goes through the engine's SetKunde.
    ''' </summary>
    Public Property sKunde() As String Implements _EtikettenJob.sKunde
        Get
            Return _realObject.Kunde
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Kunde = Value
        End Set
    End Property
    Public Property sKundeAnrede() As String Implements _EtikettenJob.sKundeAnrede
        Get
            Return _realObject.KundeAnrede
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeAnrede = Value
        End Set
    End Property
    Public Property sKundeILN() As String Implements _EtikettenJob.sKundeILN
        Get
            Return _realObject.KundeIln
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeIln = Value
        End Set
    End Property
    Public Property sKundeLand() As String Implements _EtikettenJob.sKundeLand
        Get
            Return _realObject.KundeLand
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeLand = Value
        End Set
    End Property
    Public Property sKundeMatchcode() As String Implements _EtikettenJob.sKundeMatchcode
        Get
            Return _realObject.KundeMatchcode
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeMatchcode = Value
        End Set
    End Property
    Public Property sKundeName1() As String Implements _EtikettenJob.sKundeName1
        Get
            Return _realObject.KundeName1
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeName1 = Value
        End Set
    End Property
    Public Property sKundeName2() As String Implements _EtikettenJob.sKundeName2
        Get
            Return _realObject.KundeName2
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeName2 = Value
        End Set
    End Property
    Public Property sKundeOrt() As String Implements _EtikettenJob.sKundeOrt
        Get
            Return _realObject.KundeOrt
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeOrt = Value
        End Set
    End Property
    Public Property sKundePlz() As String Implements _EtikettenJob.sKundePlz
        Get
            Return _realObject.KundePlz
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundePlz = Value
        End Set
    End Property
    Public Property sKundeStrasse() As String Implements _EtikettenJob.sKundeStrasse
        Get
            Return _realObject.KundeStrasse
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeStrasse = Value
        End Set
    End Property
    Public Property sKundeZusatz() As String Implements _EtikettenJob.sKundeZusatz
        Get
            Return _realObject.KundeZusatz
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.KundeZusatz = Value
        End Set
    End Property
    ''' <summary>
    ''' The supplier fields from sLieferant through sLieferantZusatz follow the same pattern. Each
    ''' writes one field, and bSetLieferant is the member that calls the engine's SetLieferant.
    ''' </summary>
    Public Property sLieferant() As String Implements _EtikettenJob.sLieferant
        Get
            Return _realObject.Lieferant
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Lieferant = Value
        End Set
    End Property
    Public Property sLieferantAnrede() As String Implements _EtikettenJob.sLieferantAnrede
        Get
            Return _realObject.LieferantAnrede
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantAnrede = Value
        End Set
    End Property
    Public Property sLieferantILN() As String Implements _EtikettenJob.sLieferantILN
        Get
            Return _realObject.LieferantIln
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantIln = Value
        End Set
    End Property
    Public Property sLieferantLand() As String Implements _EtikettenJob.sLieferantLand
        Get
            Return _realObject.LieferantLand
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantLand = Value
        End Set
    End Property
    Public Property sLieferantMatchcode() As String Implements _EtikettenJob.sLieferantMatchcode
        Get
            Return _realObject.LieferantMatchcode
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantMatchcode = Value
        End Set
    End Property
    Public Property sLieferantName1() As String Implements _EtikettenJob.sLieferantName1
        Get
            Return _realObject.LieferantName1
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantName1 = Value
        End Set
    End Property
    Public Property sLieferantName2() As String Implements _EtikettenJob.sLieferantName2
        Get
            Return _realObject.LieferantName2
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantName2 = Value
        End Set
    End Property
    Public Property sLieferantOrt() As String Implements _EtikettenJob.sLieferantOrt
        Get
            Return _realObject.LieferantOrt
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantOrt = Value
        End Set
    End Property
    Public Property sLieferantPlz() As String Implements _EtikettenJob.sLieferantPlz
        Get
            Return _realObject.LieferantPlz
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantPlz = Value
        End Set
    End Property
    Public Property sLieferantStrasse() As String Implements _EtikettenJob.sLieferantStrasse
        Get
            Return _realObject.LieferantStrasse
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantStrasse = Value
        End Set
    End Property
    Public Property sLieferantZusatz() As String Implements _EtikettenJob.sLieferantZusatz
        Get
            Return _realObject.LieferantZusatz
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.LieferantZusatz = Value
        End Set
    End Property
    ''' <summary>
    ''' The unit strings for trade units and consumer units are written as given. No unit is
    ''' converted, and nothing here recomputes a quantity.
    ''' </summary>
    Public Property sMEHandelseinheit() As String Implements _EtikettenJob.sMEHandelseinheit
        Get
            Return _realObject.MEHandelseinheit
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.MEHandelseinheit = Value
        End Set
    End Property
    Public Property sMEVerbrauchereinheit() As String Implements _EtikettenJob.sMEVerbrauchereinheit
        Get
            Return _realObject.MEVerbrauchereinheit
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.MEVerbrauchereinheit = Value
        End Set
    End Property
    ''' <summary>
    ''' The NVE number range is stored as a string, and the wrapper does not check that it exists.
    ''' </summary>
    Public Property sNVENummernkreis() As String Implements _EtikettenJob.sNVENummernkreis
        Get
            Return _realObject.NveNummernkreis
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.NveNummernkreis = Value
        End Set
    End Property
    Public Property sReferenzArtikelnummer() As String Implements _EtikettenJob.sReferenzArtikelnummer
        Get
            Return _realObject.ReferenzArtikelnummer
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.ReferenzArtikelnummer = Value
        End Set
    End Property
    ''' <summary>
    ''' Restpaletten is a String in both the COM and the engine member, not a count.
    ''' </summary>
    Public Property sRestpaletten() As String Implements _EtikettenJob.sRestpaletten
        Get
            Return _realObject.Restpaletten
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Restpaletten = Value
        End Set
    End Property
    Public Property sStatusBearbeiter() As String Implements _EtikettenJob.sStatusBearbeiter
        Get
            Return _realObject.StatusBearbeiter
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.StatusBearbeiter = Value
        End Set
    End Property
    Public Property sZiellager() As String Implements _EtikettenJob.sZiellager
        Get
            Return _realObject.Ziellager
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Ziellager = Value
        End Set
    End Property
    '****************************************veranlassung Paletten
    Public Function CreateLeerePaletten(ByVal lagerPlatzId As Integer, _
                                        ByVal anzahl As Int16, _
                                        ByVal oLadungstraeger As lorroNix.jallaRexPos) _
                                           As lorroNix.abaPaletten Implements _EtikettenJob.CreateLeerePaletten
        ' oLadungstraeger must be supplied and must be the Interop.jallaRexPos class,
        ' because it is unwrapped without a Nothing check. anzahl is Int16, so at most 32767
        ' pallets can be requested in one call.
        Return New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten( _
            _realObject.CreateLeerePaletten(lagerPlatzId, _
                                            anzahl, _
                                            CType(oLadungstraeger, _
                                                  belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop. _
                                                jallaRexPos).GetRealObject, False))

    End Function
    ''' <summary>
    ''' The engine may return Nothing. Only a real pallet gets wrapped.
    ''' </summary>
    Public Function CreateVaterPalette() As lorroNix.abaPalette Implements _EtikettenJob.CreateVaterPalette
        ' The result goes into a typed local first so that the Nothing check runs on the engine
        ' object before any wrapper is built.
        Dim pal As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Palette = _realObject.CreateVaterPalette()
        ' Nothing from the engine stays Nothing for the COM client instead of being wrapped.
        If pal Is Nothing Then Return Nothing

        Return New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPalette(pal)
    End Function

    Public ReadOnly Property oVaterPalette() As lorroNix.abaPalette Implements _EtikettenJob.oVaterPalette
        Get
            ' The parent pallet is read on every access and wrapped anew; Nothing is passed
            ' through unchanged.
            Dim pal As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Palette = _realObject.VaterPalette
            If pal Is Nothing Then Return Nothing

            Return New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPalette(pal)
        End Get
    End Property

    ''' <summary>
    ''' Optional defaults seen by the engine when omitted: a production date of 1 Jan 1900 12:00 PM,
    ''' 0 for the manual base quantity and the layer counts, and "0" (not "") for sLfdNummerInFA.
    ''' </summary>
    Public Function CreatePalette(ByVal bNichtAktiveDruckjobs As Boolean,
                                  ByVal bUpdatePalette As Boolean,
                                  Optional ByRef sNVE As String = "",
                                  Optional ByRef nBelegJahr As Short = 0,
                                  Optional ByVal dtHerstellungsdatum As Date = #1/1/1900 12:00:00 PM#,
                                  Optional ByVal oChargen As lorroNix.abaChargen = Nothing,
                                  Optional ByVal oSerienNr As OLAbfILager90.SeriennummernEintraege = Nothing,
                                  Optional ByVal cMengeBasisManuell As Decimal = 0,
                                  Optional ByVal lAnzahlIEKartonProLageManuell As Integer = 0,
                                  Optional ByVal lAnzahlLagenManuell As Integer = 0,
                                  Optional ByVal bIstAnbruchPalette As Boolean = False,
                                  Optional ByVal sLfdNummerInCharge As String = "",
                                  Optional ByVal sLfdNummerInFA As String = "0",
                                  Optional ByVal lSchichtID As Integer = 0,
                                  Optional ByVal oLadungstraeger As lorroNix.jallaRexPos = Nothing,
                                  Optional ByVal colLagentrenner As lorroNix.jallaRexCol = Nothing,
                                  Optional ByVal colUserDefinedPropertiesPal As OLSysIInterop90.UserPropertyCollection = Nothing,
                                  Optional ByVal colUserDefinedPropertiesPalPos As OLSysIInterop90.UserPropertyCollection = Nothing) As Boolean Implements _EtikettenJob.CreatePalette

        ' The strings are prepared the same way before any object is unwrapped.
        COMInteropHelper.HandleString(sNVE)
        ' All three strings go through HandleString before any object is unwrapped. sNVE is ByRef,
        ' so the caller's own variable is the one that gets passed on.
        COMInteropHelper.HandleString(sLfdNummerInCharge)
        COMInteropHelper.HandleString(sLfdNummerInFA)

        ' Each optional COM object is unwrapped only when supplied; a missing one stays Nothing in
        ' its typed local, so the engine call always gets typed arguments.
        Dim colUserDefinedPropertiesPalRealObj As Sagede.OfficeLine.Engine.UserDefinedFieldCollection = Nothing
        Dim colUserDefinedPropertiesPalPosRealObj As Sagede.OfficeLine.Engine.UserDefinedFieldCollection = Nothing
        Dim oChargenRealObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.ChargenCollection = Nothing
        Dim oSerienNrRealObject As Sagede.OfficeLine.Wawi.LagerEngine.SeriennummernEintragCollection = Nothing
        Dim oLadungstraegerRealObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Ladungstraeger = Nothing
        Dim colLagentrennerRealObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.LadungstraegerCollection = Nothing

        ' Each UserPropertyCollection argument must be the Sagede Interop90 class. Collections
        ' read from this wrapper's UserProperties property qualify, and any other implementation
        ' throws InvalidCastException.
        If colUserDefinedPropertiesPal IsNot Nothing Then
            colUserDefinedPropertiesPalRealObj = CType(colUserDefinedPropertiesPal, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
        End If
        If colUserDefinedPropertiesPalPos IsNot Nothing Then
            colUserDefinedPropertiesPalPosRealObj = CType(colUserDefinedPropertiesPalPos, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
        End If
        If oChargen IsNot Nothing Then
            ' oChargen must be the Interop.abaChargen class, or CType throws InvalidCastException.
            oChargenRealObject = CType(oChargen, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaChargen).GetRealObject
        End If
        If oSerienNr IsNot Nothing Then
            ' oSerienNr must be the Interop90.SeriennummernEintragCollection class, the same
            ' requirement the other wrapped arguments have.
            oSerienNrRealObject = CType(oSerienNr, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject
        End If
        If oLadungstraeger IsNot Nothing Then
            ' Unlike CreateLeerePaletten, a missing carrier is allowed here and reaches the engine
            ' as Nothing.
            oLadungstraegerRealObject = CType(oLadungstraeger, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexPos).GetRealObject()
        End If
        If colLagentrenner IsNot Nothing Then
            colLagentrennerRealObject = CType(colLagentrenner, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexCol).GetRealObject()
        End If

        ' The argument order must match the engine's CreatePalette parameter list position by
        ' position, since most neighbouring arguments share a type and a swap would still compile.
        Return _realObject.CreatePalette(bNichtAktiveDruckjobs, bUpdatePalette,
                                         sNVE, nBelegJahr, dtHerstellungsdatum,
                                         oChargenRealObject, oSerienNrRealObject,
                                         cMengeBasisManuell,
                                         lAnzahlIEKartonProLageManuell, lAnzahlLagenManuell,
                                         bIstAnbruchPalette, sLfdNummerInCharge, sLfdNummerInFA, lSchichtID,
                                         oLadungstraegerRealObject, colLagentrennerRealObject,
                                         colUserDefinedPropertiesPalRealObj, colUserDefinedPropertiesPalPosRealObj)


    End Function

    ''' <summary>
    ''' Read-only, with no setter in this wrapper.
    ''' </summary>
    Public ReadOnly Property bMengenAufteilungManuell() As Boolean Implements _EtikettenJob.bMengenAufteilungManuell
        Get
            Return _realObject.MengenAufteilungManuell
        End Get
    End Property
    ''' <summary>
    ''' No arguments and no result, so the COM client gets no return value from this call.
    ''' </summary>
    Public Sub SetTan() Implements _EtikettenJob.SetTan
        _realObject.SetTan()
    End Sub

    ''' <summary>
    ''' The engine result is wrapped without a Nothing check, unlike oVaterPalette, so the client
    ''' always gets a wrapper object back.
    ''' </summary>
    Public Function oGetMaterialChargenPalettenBestand() As lorroNix.abaPalPosReferenzen Implements _EtikettenJob.oGetMaterialChargenPalettenBestand
        ' A new reference-collection wrapper is built on each call.
        Return New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.PalettePosReferenceCol(_realObject.GetMaterialChargenPalettenBestand())
    End Function

    ''' <summary>
    ''' Initialize also receives a silentMode flag. This property reads and writes the engine's
    ''' SilentMode field at any time after that.
    ''' </summary>
    Public Property bSilentMode() As Boolean Implements _EtikettenJob.bSilentMode
        Get
            Return _realObject.SilentMode
        End Get
        Set(ByVal Value As Boolean)
            _realObject.SilentMode = Value
        End Set
    End Property

    Public ReadOnly Property oPalettenManager() As lorroNix.PalettenManager Implements _EtikettenJob.oPalettenManager
        Get
            ' A new manager wrapper is built on every read.
            Return New belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.PalettenManager(_realObject.PalettenManager)
        End Get
    End Property

    ''' <summary>
    ''' Optional Integer = Nothing means 0 in VB, so an omitted lAuspraegungId arrives at the engine
    ''' as 0. An omitted sArtikelnummer arrives as a null reference, not as an empty string.
    ''' </summary>
    Public Function bInitJobForAdminFA(ByVal lFaID As Integer, _
                                       ByVal lFaBelPosId As Integer, _
                                       ByVal sVarianteProduktion As String, _
                                       ByVal oErrors As OLSysIInterop90.ErrorCollection, _
                                       Optional ByVal sArtikelnummer As String = Nothing, _
                                       Optional ByVal lAuspraegungId As Integer = Nothing) As Boolean Implements _EtikettenJob.bInitJobForAdminFA
        ' Only sVarianteProduktion goes through HandleString. sArtikelnummer is passed as
        ' received, including as a null reference when omitted.
        COMInteropHelper.HandleString(sVarianteProduktion)
        ' This variant never has a storage position, so a typed Nothing LagerPosition is always
        ' passed. The ApplicationStateInfo is typed as well, so the call binds to the same
        ' InitJobForAdminFa overload in both branches.
        If oErrors Is Nothing Then
            ' When oErrors is omitted, the engine receives Nothing for the ApplicationStateInfo
            ' argument.
            Return _realObject.InitJobForAdminFa(lFaID, lFaBelPosId, sVarianteProduktion, CType(Nothing, Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition), CType(Nothing, Sagede.OfficeLine.Shared.ApplicationStateInfo), _
                                                      sArtikelnummer, lAuspraegungId)
        Else
            ' CType requires the Interop90.ErrorCollection class. The oErrors property returns
            ' that class, so a collection read there can be passed here.
            Return _realObject.InitJobForAdminFa(lFaID, lFaBelPosId, sVarianteProduktion, CType(Nothing, Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition), _
                                                     CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject, _
                                                      sArtikelnummer, lAuspraegungId)
        End If

    End Function

    ''' <summary>
    ''' Same as bInitJobForAdminFA, but with a storage position. Each COM argument is unwrapped only
    ''' when supplied, and a missing one reaches the engine as Nothing.
    ''' </summary>
    Public Function bInitJobForAdminFAWithLagerpos(ByVal lFaID As Integer, _
                                       ByVal lFaBelPosId As Integer, _
                                       ByVal sVarianteProduktion As String, _
                                       ByVal oLagerPos As OLAbfILager90.clsAbfLagerPosition, _
                                       ByVal oErrors As OLSysIInterop90.ErrorCollection, _
                                       Optional ByVal sArtikelnummer As String = Nothing, _
                                       Optional ByVal lAuspraegungId As Integer = Nothing) As Boolean Implements _EtikettenJob.bInitJobForAdminFAWithLagerpos
        ' Both locals start as typed Nothing, so a single InitJobForAdminFa call can cover
        ' supplied and omitted objects alike.
        Dim lagerPos As Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition = Nothing
        Dim appErrors As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing

        COMInteropHelper.HandleString(sVarianteProduktion)

        If oLagerPos IsNot Nothing Then
            ' oLagerPos must be the Interop90.AbfLagerPosition class, otherwise CType throws
            ' InvalidCastException.
            lagerPos = CType(oLagerPos, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition).GetRealObject
        End If

        ' As in bInitJobForAdminFA, the error collection must be the Interop90.ErrorCollection
        ' class before GetRealObject is reached.
        If oErrors IsNot Nothing Then
            appErrors = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' Unlike bInitJobForAdminFA, this variant passes lagerPos and appErrors as locals. One
        ' call covers all four combinations of supplied and omitted storage position and error
        ' collection.
        Return _realObject.InitJobForAdminFa(lFaID, lFaBelPosId, sVarianteProduktion, lagerPos, _
                                             appErrors, sArtikelnummer, lAuspraegungId)

    End Function
#End Region

#Region "New Properties"
    ''' <summary>
    ''' The setter assigns the value without the HandleString call that the other name fields such
    ''' as sStatusBearbeiter make.
    ''' </summary>
    Public Property sMitarbeiter As String Implements _EtikettenJob.sMitarbeiter
        Get
            Return _realObject.Mitarbeiter
        End Get
        Set(ByVal value As String)
            _realObject.Mitarbeiter = value
        End Set
    End Property

    ''' <summary>
    ''' The member name follows the interface member lSchichID and maps to the engine's SchichtId.
    ''' </summary>
    Public Property lSchichID As Integer Implements _EtikettenJob.lSchichID
        Get
            ' The Integer is passed through unchanged. CreatePalette's lSchichtID argument is a
            ' separate input and is not written into this property.
            Return _realObject.SchichtId
        End Get
        Set(ByVal value As Integer)
            _realObject.SchichtId = value
        End Set
    End Property
#End Region


End Class 'EtikettenJob

End Namespace
