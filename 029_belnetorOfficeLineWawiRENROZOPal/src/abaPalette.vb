Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' COM clients register against this ProgId and Guid, so changing either breaks existing clients.
''' With ClassInterfaceType.None, only the members of lorroNix.abaPalette are visible to COM.
''' </summary>
<Runtime.InteropServices.ProgId("lorroNix.abaPalette")> _
<Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._abaPalette))> _
<Runtime.InteropServices.Guid("f2f2e55c-3c19-4439-814d-3ca43e7c8b43")> _
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class abaPalette
    Implements lorroNix.abaPalette

    ''' <summary>
    ''' This is Nothing after the parameterless constructor. No member here assigns it later, and
    ''' none checks it before use.
    ''' </summary>
    Private _realObject As Palette

    ''' <summary>
    ''' COM activation needs this constructor. Only instances built from a Palette have data behind
    ''' them.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' This constructor keeps the Palette reference it is given and checks nothing, so the caller
    ''' must pass a real pallet; every property below reads through _realObject on each access and
    ''' holds no values of its own.
    ''' </summary>
    Public Sub New(ByVal realObject As Palette)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' This is not in the COM interface. jallaRexPos.Initialize calls it to reach the
    ''' pallet behind a COM argument.
    ''' </summary>
    Public Function GetRealObject() As Palette
        ' This hands back the same reference the wrapper reads and writes through. Changes made
        ' through it are visible through this wrapper's properties at once, because no property
        ' caches a value.
        Return _realObject
    End Function

    ''' <summary>
    ''' sVersandeinheit has only a getter here, while sVaterVersandeinheit further down can be set.
    ''' A COM client can therefore change the parent's shipping unit text but not this pallet's own.
    ''' </summary>
    Public ReadOnly Property sVersandeinheit() As String Implements lorroNix.abaPalette.sVersandeinheit
        Get
            Return _realObject.Versandeinheit
        End Get
    End Property

    ''' <summary>
    ''' nBelegjahr is read-only on this interface, while nVaterBelegJahr has a setter. Setting one
    ''' never changes the other in this wrapper.
    ''' </summary>
    Public ReadOnly Property nBelegjahr() As Short Implements lorroNix.abaPalette.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
    End Property


    ''' <summary>
    ''' Both accessors always throw, so a COM client gets an error on any read or write. The message
    ''' directs the caller to the batch of the shipping unit instead.
    ''' </summary>
    Public Property lLfdNummerInCharge() As Integer Implements lorroNix.abaPalette.lLfdNummerInCharge
        Get
            Throw New NotImplementedException("Eigenschaft ist in der Charge der Versandeinheit zu finden")
        End Get
        Set(ByVal value As Integer)
            Throw New NotImplementedException("Eigenschaft ist in der Charge der Versandeinheit zu finden")
        End Set
    End Property

    ''' <summary>
    ''' Unlike lLfdNummerInCharge, which always throws, this counter is read straight from the
    ''' pallet. It has no setter, so a COM client cannot change it through this interface.
    ''' </summary>
    Public ReadOnly Property lLfdNummerInFA() As Integer Implements lorroNix.abaPalette.lLfdNummerInFA
        Get
            Return _realObject.LfdNummerInFA
        End Get
    End Property

    Public ReadOnly Property oVaterPalette() As lorroNix.abaPalette Implements lorroNix.abaPalette.oVaterPalette
        Get
            ' This returns Nothing rather than a wrapper around Nothing, so clients can test for a
            ' missing parent pallet with Is Nothing.
            If _realObject.VaterPalette Is Nothing Then
                Return Nothing
            Else
                ' A new abaPalette is created on every read, so two reads of oVaterPalette give
                ' two distinct COM objects that wrap the same parent Palette.
                Return New abaPalette(_realObject.VaterPalette)
            End If
        End Get
    End Property

    Public ReadOnly Property sRFID() As String Implements lorroNix.abaPalette.sRFID
        Get
            ' sRFID has no setter. Within this wrapper, RFIDGenerate is the only member that may
            ' change the value read here.
            Return _realObject.RFID
        End Get
    End Property

    Public Property nFreigabeStatus() As abaIRueckBasic90.abaFREIGABE_STATUS Implements lorroNix.abaPalette.nFreigabeStatus
        Get
            ' The enum value is passed through unchanged in both directions, with no mapping or
            ' conversion between the pallet's status and the COM enum.
            Return _realObject.FreigabeStatus
        End Get
        Set(ByVal value As abaIRueckBasic90.abaFREIGABE_STATUS)
            ' Any value the COM client sends is assigned as it arrives; this setter does not check
            ' it against the enum's members.
            _realObject.FreigabeStatus = value
        End Set
    End Property

    ''' <summary>
    ''' lLagerPlatzID and lZiellagerPlatzId are separate fields on the pallet. Setting either one
    ''' leaves the other untouched in this wrapper.
    ''' </summary>
    Public Property lLagerPlatzID() As Integer Implements lorroNix.abaPalette.lLagerPlatzID
        Get
            Return _realObject.LagerplatzID
        End Get
        Set(ByVal value As Integer)
            _realObject.LagerplatzID = value
        End Set
    End Property

    ''' <summary>
    ''' The flag is stored as given. Setting it here changes no stock data through this wrapper;
    ''' only the pallet's IstInBestand value is written.
    ''' </summary>
    Public Property bIstInBestand() As Boolean Implements lorroNix.abaPalette.bIstInBestand
        Get
            Return _realObject.IstInBestand
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstInBestand = value
        End Set
    End Property

    ''' <summary>
    ''' The three weights are read-only on this interface.
    ''' </summary>
    Public ReadOnly Property cNettogewicht() As Decimal Implements lorroNix.abaPalette.cNettogewicht
        Get
            ' Each weight is read from the pallet on every access. This wrapper computes no weight
            ' from another, so net, gross and tare are reported exactly as the pallet holds them.
            Return _realObject.Nettogewicht
        End Get
    End Property

    Public ReadOnly Property cBruttogewicht() As Decimal Implements lorroNix.abaPalette.cBruttogewicht
        Get
            Return _realObject.Bruttogewicht
        End Get
    End Property

    Public ReadOnly Property cTaragewicht() As Decimal Implements lorroNix.abaPalette.cTaragewicht
        Get
            Return _realObject.Taragewicht
        End Get
    End Property

    Public ReadOnly Property oLadungstraeger() As lorroNix.jallaRexPos Implements lorroNix.abaPalette.oLadungstraeger
        Get
            ' Every read builds a new wrapper, so two reads are never the same COM object even
            ' when they wrap the same carrier.
            Return New jallaRexPos(_realObject.Ladungstraeger)
        End Get
    End Property

    Public ReadOnly Property oHauptPalette() As lorroNix.abaPalette Implements lorroNix.abaPalette.oHauptPalette
        Get
            ' Like oVaterPalette, this returns Nothing rather than a wrapper around Nothing, so
            ' clients can test for a missing main pallet with Is Nothing.
            If _realObject.HauptPalette Is Nothing Then
                Return Nothing
            End If
            Return New abaPalette(_realObject.HauptPalette)
        End Get
    End Property

    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements lorroNix.abaPalette.oErrors
        Get
            ' Every read wraps the pallet's error list in a new ErrorCollection. Comparing two
            ' reads by identity never matches.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property

    ''' <summary>
    ''' Every read builds a new collection wrapper.
    ''' </summary>
    Public ReadOnly Property Positionen() As lorroNix.abaPalettePositionen Implements lorroNix.abaPalette.Positionen
        Get
            ' The pallet's Positionen is passed to a fresh abaPalettePositionen on each read, so
            ' the wrapper reflects whatever the pallet holds at that moment.
            Return New abaPalettePositionen(_realObject.Positionen)
        End Get
    End Property

    Public ReadOnly Property ChildPaletten() As lorroNix.abaPaletten Implements lorroNix.abaPalette.ChildPaletten
        Get
            ' As with Positionen, each read builds a new abaPaletten around the pallet's
            ' ChildPaletten. Repeated reads are separate COM objects.
            Return New abaPaletten(_realObject.ChildPaletten)
        End Get
    End Property

    Public ReadOnly Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements lorroNix.abaPalette.UserProperties
        Get
            ' UserProperties exposes the whole collection as a new wrapper per read, while
            ' UserDefinedProperty below reaches a single value by name. Both routes read from the
            ' same pallet.
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
    End Property


    ''' <summary>
    ''' This is a property with a parameter, so COM clients address it by name, as in
    ''' UserDefinedProperty("x"). The Object value is passed through without type conversion in
    ''' either direction.
    ''' </summary>
    Public Property UserDefinedProperty(sName As String) As Object Implements lorroNix.abaPalette.UserDefinedProperty
        Get
            ' Both accessors pass sName through HandleString before the lookup, so reads and
            ' writes receive the name in the same form.
            COMInteropHelper.HandleString(sName)

            ' The getter returns whatever the pallet holds under the handled name. No default
            ' value or error handling is added here when the name is unknown.
            Return _realObject.UserDefinedProperty(sName)
        End Get
        Set(value As Object)
            COMInteropHelper.HandleString(sName)
            ' The setter writes the value as given after the same HandleString step the getter
            ' uses. A value written under a name can therefore be read back through the same name.
            _realObject.UserDefinedProperty(sName) = value
        End Set
    End Property


    ''' <summary>
    ''' The account is resolved through PalettenDataProvider with the pallet's own mandant. The
    ''' Boolean comes straight from the provider; this wrapper adds no check or error handling.
    ''' </summary>
    Public Function bSetKunde(ByVal kto As String) As Boolean Implements lorroNix.abaPalette.bSetKunde
        ' kto goes through HandleString before the provider sees it, the same step that
        ' UserDefinedProperty applies to sName.
        COMInteropHelper.HandleString(kto)
        ' The pallet itself is passed by reference, so any fields that SetKunde changes are
        ' visible through this wrapper's sKunde and related properties on the next read.
        Return PalettenDataProvider.SetKunde(_realObject.Mandant, _realObject, kto)
    End Function

    ''' <summary>
    ''' Same as bSetKunde, but for the supplier account.
    ''' </summary>
    Public Function bSetLieferant(ByVal kto As String) As Boolean Implements lorroNix.abaPalette.bSetLieferant
        COMInteropHelper.HandleString(kto)
        ' The same pallet reference and mandant go to the provider as in bSetKunde. Only the
        ' provider method and the meaning of kto differ.
        Return PalettenDataProvider.SetLieferant(_realObject.Mandant, _realObject, kto)
    End Function

    ''' <summary>
    ''' Overloads with the same signature shadows Object.ToString instead of overriding it. Through
    ''' an Object reference the type name is returned; through this class or the COM interface the
    ''' pallet's own text is returned.
    ''' </summary>
    Public Overloads Function ToString() As String Implements lorroNix.abaPalette.ToString
        ' Because the text comes from _realObject, calling this on an instance built by the
        ' parameterless constructor reaches a Nothing reference.
        Return _realObject.ToString()
    End Function

    ''' <summary>
    ''' bAktiv and the flags that follow are plain pass-throughs. Each is stored independently on
    ''' the pallet, and setting one never changes another in this wrapper.
    ''' </summary>
    Public Property bAktiv() As Boolean Implements lorroNix.abaPalette.bAktiv
        Get
            Return _realObject.Aktiv
        End Get
        Set(ByVal value As Boolean)
            _realObject.Aktiv = value
        End Set
    End Property

    Public Property bIstAnbruchPalette() As Boolean Implements lorroNix.abaPalette.bIstAnbruchPalette
        Get
            Return _realObject.IstAnbruchPalette
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstAnbruchPalette = value
        End Set
    End Property

    ''' <summary>
    ''' Setting bIstGeloescht only writes the flag. This wrapper removes nothing from Positionen,
    ''' ChildPaletten or any store.
    ''' </summary>
    Public Property bIstGeloescht() As Boolean Implements lorroNix.abaPalette.bIstGeloescht
        Get
            Return _realObject.IstGeloescht
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstGeloescht = value
        End Set
    End Property

    ''' <summary>
    ''' bIstScanVerarbeitet and dtGescanntDatum are separate fields. Marking the scan as processed
    ''' does not stamp the date here.
    ''' </summary>
    Public Property bIstScanVerarbeitet() As Boolean Implements lorroNix.abaPalette.bIstScanVerarbeitet
        Get
            Return _realObject.IstScanVerarbeitet
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstScanVerarbeitet = value
        End Set
    End Property

    Public Property bIstVerarbeitet2Fertigmeldung() As Boolean Implements lorroNix.abaPalette.bIstVerarbeitet2Fertigmeldung
        Get
            Return _realObject.IstVerarbeitet2Fertigmeldung
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstVerarbeitet2Fertigmeldung = value
        End Set
    End Property

    ''' <summary>
    ''' Dates pass through as Date in both directions. This wrapper does not check for empty or
    ''' default dates before storing them.
    ''' </summary>
    Public Property dtFreigabedatum() As Date Implements lorroNix.abaPalette.dtFreigabedatum
        Get
            Return _realObject.Freigabedatum
        End Get
        Set(ByVal value As Date)
            _realObject.Freigabedatum = value
        End Set
    End Property

    ''' <summary>
    ''' dtGedrucktDatum is stored as given. Nothing here ties it to lPalettenEtikettenJob.
    ''' </summary>
    Public Property dtGedrucktDatum() As Date Implements lorroNix.abaPalette.dtGedrucktDatum
        Get
            Return _realObject.GedrucktDatum
        End Get
        Set(ByVal value As Date)
            _realObject.GedrucktDatum = value
        End Set
    End Property

    Public Property dtGescanntDatum() As Date Implements lorroNix.abaPalette.dtGescanntDatum
        Get
            Return _realObject.GescanntDatum
        End Get
        Set(ByVal value As Date)
            _realObject.GescanntDatum = value
        End Set
    End Property

    ''' <summary>
    ''' dtHerstellungsdatum and sHergestelltVon are set separately. Setting one leaves the other as
    ''' it was.
    ''' </summary>
    Public Property dtHerstellungsdatum() As Date Implements lorroNix.abaPalette.dtHerstellungsdatum
        Get
            Return _realObject.Herstellungsdatum
        End Get
        Set(ByVal value As Date)
            _realObject.Herstellungsdatum = value
        End Set
    End Property

    ''' <summary>
    ''' dtStatusDatum and sStatusBearbeiter are independent fields. Changing nFreigabeStatus updates
    ''' neither of them through this wrapper.
    ''' </summary>
    Public Property dtStatusDatum() As Date Implements lorroNix.abaPalette.dtStatusDatum
        Get
            Return _realObject.StatusDatum
        End Get
        Set(ByVal value As Date)
            _realObject.StatusDatum = value
        End Set
    End Property


    ''' <summary>
    ''' The EK and VK identifiers come in pairs: lBelIDEK with sBelegnummerEK, lVorIDEK alongside
    ''' them, and the same for VK. Setting an ID here does not update the matching number string.
    ''' </summary>
    Public Property lBelIDEK() As Integer Implements lorroNix.abaPalette.lBelIDEK
        Get
            Return _realObject.BelIdEk
        End Get
        Set(ByVal value As Integer)
            _realObject.BelIdEk = value
        End Set
    End Property

    Public Property lBelIDVK() As Integer Implements lorroNix.abaPalette.lBelIDVK
        Get
            Return _realObject.BelIdVk
        End Get
        Set(ByVal value As Integer)
            _realObject.BelIdVk = value
        End Set
    End Property

    ''' <summary>
    ''' This is stored independently of sKunde and the other customer fields. Nothing in this
    ''' wrapper keeps them consistent with each other.
    ''' </summary>
    Public Property lKundeAdressNr() As Integer Implements lorroNix.abaPalette.lKundeAdressNr
        Get
            Return _realObject.KundeAdressNummer
        End Get
        Set(ByVal value As Integer)
            _realObject.KundeAdressNummer = value
        End Set
    End Property

    ''' <summary>
    ''' This is a plain integer pass-through, with no check that the ID refers to an existing
    ''' record.
    ''' </summary>
    Public Property lLetzteInventurBelegID() As Integer Implements lorroNix.abaPalette.lLetzteInventurBelegID
        Get
            Return _realObject.LetzteInventurBelegId
        End Get
        Set(ByVal value As Integer)
            _realObject.LetzteInventurBelegId = value
        End Set
    End Property

    ''' <summary>
    ''' This matches lKundeAdressNr on the supplier side. Nothing in this wrapper links it to
    ''' sLieferant or to bSetLieferant.
    ''' </summary>
    Public Property lLieferantAdressNr() As Integer Implements lorroNix.abaPalette.lLieferantAdressNr
        Get
            Return _realObject.LieferantAdressNummer
        End Get
        Set(ByVal value As Integer)
            _realObject.LieferantAdressNummer = value
        End Set
    End Property

    ''' <summary>
    ''' The job number is stored as given. This wrapper starts no printing and performs no lookup
    ''' when it changes.
    ''' </summary>
    Public Property lPalettenEtikettenJob() As Integer Implements lorroNix.abaPalette.lPalettenEtikettenJob
        Get
            Return _realObject.PalettenEtikettenJob
        End Get
        Set(ByVal value As Integer)
            _realObject.PalettenEtikettenJob = value
        End Set
    End Property

    ''' <summary>
    ''' The setter writes whatever integer arrives. No uniqueness or range check happens in this
    ''' wrapper.
    ''' </summary>
    Public Property lPalId() As Integer Implements lorroNix.abaPalette.lPalId
        Get
            Return _realObject.PalId
        End Get
        Set(ByVal value As Integer)
            _realObject.PalId = value
        End Set
    End Property

    ''' <summary>
    ''' lProdAuftragNr can be set, while lLfdNummerInFA has only a getter. Changing one does not
    ''' alter the other here.
    ''' </summary>
    Public Property lProdAuftragNr() As Integer Implements lorroNix.abaPalette.lProdAuftragNr
        Get
            Return _realObject.ProdAuftragNummer
        End Get
        Set(ByVal value As Integer)
            _realObject.ProdAuftragNummer = value
        End Set
    End Property

    Public Property lSchichtID() As Integer Implements lorroNix.abaPalette.lSchichtID
        Get
            Return _realObject.SchichtId
        End Get
        Set(ByVal value As Integer)
            _realObject.SchichtId = value
        End Set
    End Property

    ''' <summary>
    ''' lVorIDEK and lVorIDVK are kept apart from lBelIDEK and lBelIDVK. Each of the four is read
    ''' and written on its own.
    ''' </summary>
    Public Property lVorIDEK() As Integer Implements lorroNix.abaPalette.lVorIDEK
        Get
            Return _realObject.VorIdEk
        End Get
        Set(ByVal value As Integer)
            _realObject.VorIdEk = value
        End Set
    End Property

    Public Property lVorIDVK() As Integer Implements lorroNix.abaPalette.lVorIDVK
        Get
            Return _realObject.VorIdVk
        End Get
        Set(ByVal value As Integer)
            _realObject.VorIdVk = value
        End Set
    End Property

    Public Property lZiellagerPlatzId() As Integer Implements lorroNix.abaPalette.lZiellagerPlatzId
        Get
            Return _realObject.ZielLagerplatzId
        End Get
        Set(ByVal value As Integer)
            _realObject.ZielLagerplatzId = value
        End Set
    End Property

    ''' <summary>
    ''' nSchichtart, nSchichtnummer and lSchichtID are separate pallet fields. None is derived from
    ''' another in this wrapper.
    ''' </summary>
    Public Property nSchichtart() As Short Implements lorroNix.abaPalette.nSchichtart
        Get
            Return _realObject.Schichtart
        End Get
        Set(ByVal value As Short)
            _realObject.Schichtart = value
        End Set
    End Property

    Public Property nSchichtnummer() As Short Implements lorroNix.abaPalette.nSchichtnummer
        Get
            Return _realObject.Schichtnummer
        End Get
        Set(ByVal value As Short)
            _realObject.Schichtnummer = value
        End Set
    End Property

    ''' <summary>
    ''' nSperrGrund is independent of nFreigabeStatus. Setting either one leaves the other unchanged
    ''' here.
    ''' </summary>
    Public Property nSperrGrund() As Short Implements lorroNix.abaPalette.nSperrGrund
        Get
            Return _realObject.SperrGrund
        End Get
        Set(ByVal value As Short)
            _realObject.SperrGrund = value
        End Set
    End Property

    ''' <summary>
    ''' This setter exists, while the pallet's own nBelegjahr is read-only. Writing it does not
    ''' change oVaterPalette, which is read from the pallet's parent reference.
    ''' </summary>
    Public Property nVaterBelegJahr() As Short Implements lorroNix.abaPalette.nVaterBelegJahr
        Get
            Return _realObject.VaterBelegJahr
        End Get
        Set(ByVal value As Short)
            _realObject.VaterBelegJahr = value
        End Set
    End Property

    ''' <summary>
    ''' The document numbers are plain strings stored as given, with no format check and no lookup
    ''' of the matching ID.
    ''' </summary>
    Public Property sBelegnummerEK() As String Implements lorroNix.abaPalette.sBelegnummerEK
        Get
            Return _realObject.BelegnummerEk
        End Get
        Set(ByVal value As String)
            _realObject.BelegnummerEk = value
        End Set
    End Property

    Public Property sBelegnummerVK() As String Implements lorroNix.abaPalette.sBelegnummerVK
        Get
            Return _realObject.BelegnummerVk
        End Get
        Set(ByVal value As String)
            _realObject.BelegnummerVk = value
        End Set
    End Property

    ''' <summary>
    ''' sBestellnummer is a free text pass-through. This wrapper performs no lookup against any
    ''' order.
    ''' </summary>
    Public Property sBestellnummer() As String Implements lorroNix.abaPalette.sBestellnummer
        Get
            Return _realObject.Bestellnummer
        End Get
        Set(ByVal value As String)
            _realObject.Bestellnummer = value
        End Set
    End Property

    ''' <summary>
    ''' sFreigegebenVon, dtFreigabedatum and nFreigabeStatus are three separate fields. A client
    ''' that releases a pallet must set each one itself if all three should agree.
    ''' </summary>
    Public Property sFreigegebenVon() As String Implements lorroNix.abaPalette.sFreigegebenVon
        Get
            Return _realObject.FreigegebenVon
        End Get
        Set(ByVal value As String)
            _realObject.FreigegebenVon = value
        End Set
    End Property

    ''' <summary>
    ''' This string is the pallet's own GUID field and is unrelated to the Guid attribute on the
    ''' class. It is stored without a format check.
    ''' </summary>
    Public Property sGuid() As String Implements lorroNix.abaPalette.sGuid
        Get
            Return _realObject.GUID
        End Get
        Set(ByVal value As String)
            _realObject.GUID = value
        End Set
    End Property

    Public Property sHergestelltVon() As String Implements lorroNix.abaPalette.sHergestelltVon
        Get
            Return _realObject.HergestelltVon
        End Get
        Set(ByVal value As String)
            _realObject.HergestelltVon = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this stores the text only and goes through no data provider, unlike bSetKunde.
    ''' </summary>
    Public Property sKunde() As String Implements lorroNix.abaPalette.sKunde
        Get
            Return _realObject.Kunde
        End Get
        Set(ByVal value As String)
            _realObject.Kunde = value
        End Set
    End Property

    ''' <summary>
    ''' The customer address parts from here to sKundeZusatz are each stored as separate strings. No
    ''' combined address is built or validated here.
    ''' </summary>
    Public Property sKundeAnrede() As String Implements lorroNix.abaPalette.sKundeAnrede
        Get
            Return _realObject.KundeAnrede
        End Get
        Set(ByVal value As String)
            _realObject.KundeAnrede = value
        End Set
    End Property

    Public Property sKundeILN() As String Implements lorroNix.abaPalette.sKundeILN
        Get
            Return _realObject.KundeILN
        End Get
        Set(ByVal value As String)
            _realObject.KundeILN = value
        End Set
    End Property

    Public Property sKundeLand() As String Implements lorroNix.abaPalette.sKundeLand
        Get
            Return _realObject.KundeLand
        End Get
        Set(ByVal value As String)
            _realObject.KundeLand = value
        End Set
    End Property

    Public Property sKundeMatchcode() As String Implements lorroNix.abaPalette.sKundeMatchcode
        Get
            Return _realObject.KundeMatchcode
        End Get
        Set(ByVal value As String)
            _realObject.KundeMatchcode = value
        End Set
    End Property

    Public Property sKundeName1() As String Implements lorroNix.abaPalette.sKundeName1
        Get
            Return _realObject.KundeName1
        End Get
        Set(ByVal value As String)
            _realObject.KundeName1 = value
        End Set
    End Property

    Public Property sKundeName2() As String Implements lorroNix.abaPalette.sKundeName2
        Get
            Return _realObject.KundeName2
        End Get
        Set(ByVal value As String)
            _realObject.KundeName2 = value
        End Set
    End Property

    Public Property sKundeOrt() As String Implements lorroNix.abaPalette.sKundeOrt
        Get
            Return _realObject.KundeOrt
        End Get
        Set(ByVal value As String)
            _realObject.KundeOrt = value
        End Set
    End Property

    Public Property sKundePlz() As String Implements lorroNix.abaPalette.sKundePlz
        Get
            Return _realObject.KundePlz
        End Get
        Set(ByVal value As String)
            _realObject.KundePlz = value
        End Set
    End Property

    Public Property sKundeStrasse() As String Implements lorroNix.abaPalette.sKundeStrasse
        Get
            Return _realObject.KundeStrasse
        End Get
        Set(ByVal value As String)
            _realObject.KundeStrasse = value
        End Set
    End Property

    Public Property sKundeZusatz() As String Implements lorroNix.abaPalette.sKundeZusatz
        Get
            Return _realObject.KundeZusatz
        End Get
        Set(ByVal value As String)
            _realObject.KundeZusatz = value
        End Set
    End Property

    ''' <summary>
    ''' sLangtext is stored as given, with no length check in this wrapper.
    ''' </summary>
    Public Property sLangtext() As String Implements lorroNix.abaPalette.sLangtext
        Get
            Return _realObject.Langtext
        End Get
        Set(ByVal value As String)
            _realObject.Langtext = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this stores the text only and goes through no data provider, unlike bSetLieferant.
    ''' </summary>
    Public Property sLieferant() As String Implements lorroNix.abaPalette.sLieferant
        Get
            Return _realObject.Lieferant
        End Get
        Set(ByVal value As String)
            _realObject.Lieferant = value
        End Set
    End Property

    ''' <summary>
    ''' The supplier address parts mirror the customer ones. Each is stored separately and none is
    ''' filled from sLieferant here.
    ''' </summary>
    Public Property sLieferantAnrede() As String Implements lorroNix.abaPalette.sLieferantAnrede
        Get
            Return _realObject.LieferantAnrede
        End Get
        Set(ByVal value As String)
            _realObject.LieferantAnrede = value
        End Set
    End Property

    Public Property sLieferantILN() As String Implements lorroNix.abaPalette.sLieferantILN
        Get
            Return _realObject.LieferantILN
        End Get
        Set(ByVal value As String)
            _realObject.LieferantILN = value
        End Set
    End Property

    Public Property sLieferantLand() As String Implements lorroNix.abaPalette.sLieferantLand
        Get
            Return _realObject.LieferantLand
        End Get
        Set(ByVal value As String)
            _realObject.LieferantLand = value
        End Set
    End Property

    Public Property sLieferantMatchcode() As String Implements lorroNix.abaPalette.sLieferantMatchcode
        Get
            Return _realObject.LieferantMatchcode
        End Get
        Set(ByVal value As String)
            _realObject.LieferantMatchcode = value
        End Set
    End Property

    Public Property sLieferantName1() As String Implements lorroNix.abaPalette.sLieferantName1
        Get
            Return _realObject.LieferantName1
        End Get
        Set(ByVal value As String)
            _realObject.LieferantName1 = value
        End Set
    End Property

    Public Property sLieferantName2() As String Implements lorroNix.abaPalette.sLieferantName2
        Get
            Return _realObject.LieferantName2
        End Get
        Set(ByVal value As String)
            _realObject.LieferantName2 = value
        End Set
    End Property

    Public Property sLieferantOrt() As String Implements lorroNix.abaPalette.sLieferantOrt
        Get
            Return _realObject.LieferantOrt
        End Get
        Set(ByVal value As String)
            _realObject.LieferantOrt = value
        End Set
    End Property

    Public Property sLieferantPlz() As String Implements lorroNix.abaPalette.sLieferantPlz
        Get
            Return _realObject.LieferantPlz
        End Get
        Set(ByVal value As String)
            _realObject.LieferantPlz = value
        End Set
    End Property

    Public Property sLieferantStrasse() As String Implements lorroNix.abaPalette.sLieferantStrasse
        Get
            Return _realObject.LieferantStrasse
        End Get
        Set(ByVal value As String)
            _realObject.LieferantStrasse = value
        End Set
    End Property

    Public Property sLieferantZusatz() As String Implements lorroNix.abaPalette.sLieferantZusatz
        Get
            Return _realObject.LieferantZusatz
        End Get
        Set(ByVal value As String)
            _realObject.LieferantZusatz = value
        End Set
    End Property

    ''' <summary>
    ''' sMaschinenNr is a string pass-through. This wrapper does not check it against any machine
    ''' list.
    ''' </summary>
    Public Property sMaschinenNr() As String Implements lorroNix.abaPalette.sMaschinenNr
        Get
            Return _realObject.MaschinenNummer
        End Get
        Set(ByVal value As String)
            _realObject.MaschinenNummer = value
        End Set
    End Property

    Public Property sStatusBearbeiter() As String Implements lorroNix.abaPalette.sStatusBearbeiter
        Get
            Return _realObject.StatusBearbeiter
        End Get
        Set(ByVal value As String)
            _realObject.StatusBearbeiter = value
        End Set
    End Property

    ''' <summary>
    ''' sTransporteinheit is writable and separate from sVersandeinheit. Setting it leaves the
    ''' shipping unit unchanged.
    ''' </summary>
    Public Property sTransporteinheit() As String Implements lorroNix.abaPalette.sTransporteinheit
        Get
            Return _realObject.Transporteinheit
        End Get
        Set(ByVal value As String)
            _realObject.Transporteinheit = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this text changes only the stored string. oVaterPalette is read from the pallet's
    ''' parent reference, so the two can differ.
    ''' </summary>
    Public Property sVaterVersandeinheit() As String Implements lorroNix.abaPalette.sVaterVersandeinheit
        Get
            Return _realObject.VaterVersandeinheit
        End Get
        Set(ByVal value As String)
            _realObject.VaterVersandeinheit = value
        End Set
    End Property

    Public Function Clone() As lorroNix.abaPalette Implements lorroNix.abaPalette.Clone
        ' The clone gets its own new wrapper, so the caller receives a COM object separate from
        ' this one.
        Return New abaPalette(_realObject.Clone())
    End Function

    Public Sub RFIDGenerate() Implements lorroNix.abaPalette.RFIDGenerate
        ' sRFID has no setter, so this call is the route by which the RFID may change through this
        ' interface. Read sRFID afterwards to see the value the pallet now holds.
        _realObject.RFIDGenerate
    End Sub

    Public Function oAddPosition(ByVal sArtikelnummer As String,
                                 ByVal lAuspraegungId As Integer) As lorroNix.abaPalettePos Implements lorroNix.abaPalette.oAddPosition

        ' The position is created before the article is set. If SetArtikel throws, nothing here
        ' removes the position again, and the exception reaches the COM caller.
        Dim pos As PalettePosition = _realObject.AddPosition(0)
        ' Only the article number and lAuspraegungId come from the caller; the four trailing
        ' arguments are always passed as Nothing.
        PalettePositionDataProvider.SetArtikel(_realObject.Mandant, pos, sArtikelnummer, lAuspraegungId, Nothing, Nothing, Nothing, Nothing)

        ' The wrapper is built only after SetArtikel returns without throwing. The caller
        ' therefore never receives the position before its article has been set.
        Return New abaPalettePos(pos)
    End Function

    Public ReadOnly Property colLagentrenner() As lorroNix.jallaRexCol Implements lorroNix.abaPalette.colLagentrenner
        Get
            ' This returns Nothing when the pallet has no layer separator list, so clients must
            ' test with Is Nothing before iterating.
            If _realObject.Lagentrenner Is Nothing Then
                Return Nothing
            End If
            ' Each read builds a new jallaRexCol around the pallet's list, so two reads are
            ' distinct COM objects even when the list is the same.
            Return New jallaRexCol(_realObject.Lagentrenner)
        End Get
    End Property
End Class
