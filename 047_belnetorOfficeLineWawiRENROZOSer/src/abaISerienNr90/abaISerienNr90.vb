' Own COM type library abaISerienNr90 as plain .NET interfaces, from the members the classes implement.
Namespace Global.abaISerienNr90

    Public Interface BasicFunctions
        Inherits _BasicFunctions
    End Interface

    Public Interface EtikettErstellHelper
        Inherits _EtikettErstellHelper
    End Interface

    ''' <summary>
    ''' _SerienNrDataProvider is empty, so this interface declares its one function itself. It
    ''' returns the reserved serial numbers as an abaSollSerienNrn list for one production order
    ''' position of the given Mandant.
    ''' </summary>
    Public Interface SerienNrDataProvider
        Inherits _SerienNrDataProvider
        Function GetSollSeriennummernFromFaBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal faBelegPosition As OLPpsIFa90.FaBelegPosition) As abaISerienNr90.abaSollSerienNrn
    End Interface

    ''' <summary>
    ''' Joins the method interface with the event interface, so one reference gives both calls and
    ''' events. The empty __SerienNrFunctions is not part of it.
    ''' </summary>
    Public Interface SerienNrFunctions
        Inherits _SerienNrFunctions, __SerienNrFunctions_Event
    End Interface

    ''' <summary>
    ''' The licence checks come in four pairs, a plain and a Dlg variant. By name, the pairs match
    ''' the four values of abaIRueckBasic90.SECURITY_APPS. Every one of them takes a Mandant and
    ''' returns Boolean.
    ''' </summary>
    Public Interface _BasicFunctions
        Function gbHatLizenzPalettenverwaltung(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function gbHatLizenzPalettenverwaltungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function gbHatLizenzChargenverwaltung(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function gbHatLizenzChargenverwaltungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function gbHatLizenzPalettenetikettierung(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function gbHatLizenzPalettenetikettierungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function gbHatLizenzSeriennummernverwaltung(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function gbHatLizenzSeriennummernverwaltungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean
        ''' <summary>
        ''' Unlike the paired checks above, this one takes no Mandant.
        ''' </summary>
        Function gbHatPalettenverwaltung() As Boolean
        ''' <summary>
        ''' A parameterized read-only property rather than a function. Callers still pass the
        ''' Mandant, article, variant and serial number on each read.
        ''' </summary>
        ReadOnly Property gbSeriennummerExist(ByVal man As OLSysIInterop90.Mandant, ByVal artikel As String, ByVal auspraegungId As Integer, ByVal seriennummer As String) As Boolean
        ''' <summary>
        ''' The second article, variant and serial number triple, prefixed "we", names the serial
        ''' number used as input for the first one.
        ''' </summary>
        Function gbSeriennummernWareneinsatzVorhanden(ByVal man As OLSysIInterop90.Mandant, ByVal artikel As String, ByVal auspraegungId As Integer, ByVal seriennummer As String, ByVal weArtikel As String, ByVal weAuspraegungId As Integer, ByVal weSeriennummer As String) As Boolean
        Function gbInsertWareneinsatzSeriennummer(ByVal man As OLSysIInterop90.Mandant, ByVal artikel As String, ByVal auspraegungId As Integer, ByVal seriennummer As String, ByVal weArtikel As String, ByVal weAuspraegungId As Integer, ByVal weSeriennummer As String, ByVal datum As Date, ByVal bemerkungen As String) As Boolean
        Function gbBelegartMitSeriennummernDialog(ByVal man As OLSysIInterop90.Mandant, ByVal kennzeichen As String, ByVal lAbfErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
        Function gsFreigabeStatusBezeichnung(ByVal oMan As OLSysIInterop90.Mandant, ByVal nFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS, ByVal bShortValue As Boolean) As String
        Function gnFreigabeStatusSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String) As abaIRueckBasic90.abaFREIGABE_STATUS
        ''' <summary>
        ''' Splits one combined string into article, variant ID and serial number, handing all three
        ''' back through ByRef parameters. gsArtikelSeriennummer2ArtSeriennummer builds the combined
        ''' string from the same three values.
        ''' </summary>
        Sub gArtSeriennummer2ArtikelSeriennummer(ByVal sArtSeriennummer As String, ByRef sArtikel As String, ByRef lAuspraegungID As Integer, ByRef sSeriennummer As String)
        Function gsArtikelSeriennummer2ArtSeriennummer(ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String) As String
        ''' <summary>
        ''' lAuspraegungID is optional with a default of 0, so COM callers may pass only the old
        ''' combined string.
        ''' </summary>
        Function gsArtSeriennummerFillUpAuspraegungID(ByVal sArtSeriennummerOld As String, Optional ByVal lAuspraegungID As Integer = 0) As String
    End Interface

    ''' <summary>
    ''' Initialize takes the Mandant, the production order ID and the sub-assembly flag, and Execute
    ''' takes no arguments. Menge and mitUnterbaugruppen are the only writable members. Errors,
    ''' FaBeleg, MengeBasis, Rueckmeldungen and the destination members can only be read.
    ''' </summary>
    Public Interface _EtikettErstellHelper
        Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal faBelID As Integer, ByVal mitUnterbaugruppen As Boolean)
        Sub Execute()
        ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property FaBeleg() As OLPpsIFa90.FaBeleg
        Property Menge() As Decimal
        ReadOnly Property MengeBasis() As Decimal
        Property mitUnterbaugruppen() As Boolean
        ReadOnly Property Rueckmeldungen() As abaISerienNr90.abaRueckmeldungenSn
        ReadOnly Property SeriennummernDestination() As OLAbfILager90.SeriennummernEintraege
        ReadOnly Property SgtinDestination As String
    End Interface

    Public Interface _SerienNrDataProvider
    End Interface

    Public Interface _SerienNrFunctions
        ''' <summary>
        ''' The trailing machine number, order ID and shift ID are optional ByRef parameters
        ''' defaulting to "" and 0, so COM callers may omit them.
        ''' </summary>
        Function goCurrentSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, Optional ByRef sMaschinennummer As String = "", Optional ByRef lFAID As Integer = 0, Optional ByRef lSchichtID As Integer = 0) As abaISerienNrErw90.SerienNrItem
        Function gsCreateSeriennummerExample(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As String
        ''' <summary>
        ''' bEtikettSpool is optional and defaults to True when left out.
        ''' </summary>
        Function goCreateSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal sSeriennummerDefault As String, ByVal bNoRecalc As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection, Optional ByVal bEtikettSpool As Boolean = True) As abaISerienNrErw90.SerienNrItem
        Function gbInsertSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByRef oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        ''' <summary>
        ''' The "2" variants take an extra abaIRueckBasic90.SECURITY_APPS value before the item. In
        ''' gbInsertSeriennummer oErrors is passed ByRef, while here it is ByVal.
        ''' </summary>
        Function gbInsertSeriennummer2(ByVal oMan As OLSysIInterop90.Mandant, ByVal lSecurityApp As abaIRueckBasic90.SECURITY_APPS, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function goGenerateSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNrErw90.SerienNrItem
        Function goGenerateSeriennummer2(ByVal oMan As OLSysIInterop90.Mandant, ByVal lSecurityApp As abaIRueckBasic90.SECURITY_APPS, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNrErw90.SerienNrItem
        ''' <summary>
        ''' Every parameter after the item is optional. The order target quantity defaults to 0, the
        ''' force flag to False and the error collection to Nothing.
        ''' </summary>
        Function gbArtikelSetSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, Optional ByVal cSollmengeFA As Decimal = 0D, Optional ByVal bForceNewSeriennummer As Boolean = False, Optional ByVal oErrors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean
        ''' <summary>
        ''' The number of records changed comes back through the ByRef lCountUpdated, and
        ''' bMitPaletten is passed alongside.
        ''' </summary>
        Sub gSeriennummerFreigeben(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bMitPaletten As Boolean, ByRef lCountUpdated As Integer, ByRef oErrors As OLSysIInterop90.ErrorCollection)
        Sub gSeriennummerSperrgrundAendern(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bFreigabe As Boolean, ByVal lSperrgrund As Integer, ByVal sMassnahme As String, ByVal sKommentar As String, ByVal sBezeichnung As String, ByVal bMitPaletten As Boolean, ByRef lCountUpdated As Integer, ByRef oErrors As OLSysIInterop90.ErrorCollection)
        Function gbSeriennummerInaktivSetzen(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal oErrors As OLSysIInterop90.ErrorCollection, ByVal bMitPaletten As Boolean, ByRef lCountUpdated As Integer) As Boolean
        Sub gSeriennummerSonderfreigabeAendern(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bAktiv As Boolean, ByVal lSonderfreigabe As Integer, ByVal sBezeichnung As String, ByVal bMitPaletten As Boolean, ByVal lCountUpdated As Integer, ByRef oErrors As OLSysIInterop90.ErrorCollection)
        Function glSeriennummerCountPaletten(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bFreigabeStatusPruefen As Boolean, ByVal lFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS) As Integer
        ''' <summary>
        ''' bRekursiv is typed Object rather than Boolean, so any value is accepted at this
        ''' interface.
        ''' </summary>
        Function glSeriennummerCountWEPaletten(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bFreigabeStatusPruefen As Boolean, ByVal lFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS, ByVal bRekursiv As Object) As Integer
        Function gbSeriennummerAddArbeitsplatz(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal sMaschinennummer As String) As Boolean
        ''' <summary>
        ''' Returns one abaSerienNrDruck describing the print. nAnzahlEtiketten is a Short, matching
        ''' nAnzahl on that interface.
        ''' </summary>
        Function gProbenEtikett(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal sDrucker As String, ByVal sBericht As String, ByVal nAnzahlEtiketten As Short, ByVal bPreview As Boolean, ByVal bPreviewManuellGesetzt As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNr90.abaSerienNrDruck
        Function gProbenEtiketten(ByVal oMan As OLSysIInterop90.Mandant, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNr90.abaSerienNrDruckCol
    End Interface

    Public Interface __SerienNrFunctions
    End Interface

    ''' <summary>
    ''' Progress notifications come in pairs. MeterInit passes a text and a count before MeterUpdate
    ''' and MeterRemove, and StatusInit passes a text before StatusRemove.
    ''' </summary>
    Public Interface __SerienNrFunctions_Event
        Event MeterInit As abaISerienNr90.__SerienNrFunctions_MeterInitEventHandler
        Event MeterUpdate As abaISerienNr90.__SerienNrFunctions_MeterUpdateEventHandler
        Event MeterRemove As abaISerienNr90.__SerienNrFunctions_MeterRemoveEventHandler
        Event StatusInit As abaISerienNr90.__SerienNrFunctions_StatusInitEventHandler
        Event StatusRemove As abaISerienNr90.__SerienNrFunctions_StatusRemoveEventHandler
    End Interface

    ''' <summary>
    ''' Only the two Init delegates carry arguments; the update and remove delegates have none.
    ''' </summary>
    Public Delegate Sub __SerienNrFunctions_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)

    Public Delegate Sub __SerienNrFunctions_MeterRemoveEventHandler()

    Public Delegate Sub __SerienNrFunctions_MeterUpdateEventHandler()

    Public Delegate Sub __SerienNrFunctions_StatusInitEventHandler(ByVal sText As String)

    Public Delegate Sub __SerienNrFunctions_StatusRemoveEventHandler()

    ''' <summary>
    ''' The Default Item lets callers index the list directly with an Integer, returning
    ''' OLPpsIRueck90.Rueckmeldung entries.
    ''' </summary>
    Public Interface abaRueckmeldungenSn
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal index As Integer) As OLPpsIRueck90.Rueckmeldung
    End Interface

    ''' <summary>
    ''' Every member is read-only, so a print request read through this interface cannot be changed
    ''' by its caller.
    ''' </summary>
    Public Interface abaSerienNrDruck
        ReadOnly Property lDruckID As Integer
        ReadOnly Property sArtikelnummer As String
        ReadOnly Property lAuspraegungID As Integer
        ReadOnly Property sSeriennummer As String
        ReadOnly Property sDrucker As String
        ReadOnly Property sBericht As String
        ReadOnly Property nAnzahl As Short
        ReadOnly Property bVorschau As Boolean
    End Interface

    Public Interface abaSerienNrDruckCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal index As Integer) As abaISerienNr90.abaSerienNrDruck
    End Interface

    ''' <summary>
    ''' Entries are abaISerienNrErw90.SerienNrItem objects, reached by Integer index through the
    ''' Default Item.
    ''' </summary>
    Public Interface abaSollSerienNrn
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal index As Integer) As abaISerienNrErw90.SerienNrItem
    End Interface

End Namespace
