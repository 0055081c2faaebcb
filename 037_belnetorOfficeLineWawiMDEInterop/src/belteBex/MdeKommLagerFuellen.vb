' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeKommLagerFuellen.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Delegate Sub __MdeKommLagerFuellen_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeKommLagerFuellen_MeterRemoveEventHandler()
    Public Delegate Sub __MdeKommLagerFuellen_MeterUpdateEventHandler()
    Public Delegate Sub __MdeKommLagerFuellen_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeKommLagerFuellen_StatusRemoveEventHandler()
    ''' <summary>
    ''' All methods and properties live on this underscore interface, and MdeKommLagerFuellen only
    ''' adds the events. A variable of this type therefore cannot attach handlers.
    ''' </summary>
    Public Interface _MdeKommLagerFuellen
        ''' <summary>
        ''' oErrors and oMessage are also writable properties of the same types, so the objects
        ''' given here can be set again later.
        ''' </summary>
        Function bInitialize(ByVal oMan As Mandant, ByVal oMsg As AbfMessage, ByVal oErrors As ErrorCollection) As Boolean
        Function bValidate() As Boolean
        Sub Prepare()
        Function sGetStatusText() As String
        Sub Execute()
        ''' <summary>
        ''' The interface does not inherit IDisposable, so a Using block rejects it and Dispose has
        ''' to be called explicitly.
        ''' </summary>
        Sub Dispose()
        Property bArtikelMitPickplatz As Boolean
        Property bKomSollbelege As Boolean
        Property bLagerbestandQuellagerPruefen As Boolean
        Property bPpsSollbelege As Boolean
        Property bSollbelegeLoeschen As Boolean
        Property bStuecklistenAufloesen As Boolean
        Property bVerkaufSollbelege As Boolean
        Property bMdeQuellbelegeFilternZiellager As Boolean
        Property bAuffuellenAufLagerbestandsgrenze As Boolean
        Property lModeMengenBerechnung As MDE_KOMM_LAGER_CALC_MODE
        ''' <summary>
        ''' lZiellagerMode can only be read, while sZiellager, sZiellagerplatz and lZiellagerplatzID
        ''' are all settable.
        ''' </summary>
        ReadOnly Property lZiellagerMode As MDE_LAGER_MODE
        Property lZiellagerplatzID As Integer
        Property nAnzahlGeraete As Short
        ''' <summary>
        ''' This property is WriteOnly, so the value cannot be read back through the interface. A
        ''' caller that needs it later must keep its own copy.
        ''' </summary>
        WriteOnly Property nLagerplatzzuordnungArt As Byte
        Property nMdeSollbelegLagerposMode As MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE
        Property lChargenMode As MdeKommissionierlagerChargenMode
        Property oErrors As ErrorCollection
        ReadOnly Property oMdeProtokoll As belteBex.MdeProtokoll
        ReadOnly Property oMdeSollBelege As belteBex.MdeBelege
        Property oMessage As AbfMessage
        Property sLagerbewegungsart As String
        ''' <summary>
        ''' sLagerbewegungsartBez and sMdeBelegartBez are read-only companions of the settable
        ''' sLagerbewegungsart and sMdeBelegart.
        ''' </summary>
        ReadOnly Property sLagerbewegungsartBez As String
        Property sMdeBelegart As String
        ReadOnly Property sMdeBelegartBez As String
        Property sMdeQuellbelegarten As String
        Property sZiellager As String
        Property sZiellagerplatz As String
        Property sZielStandort As String
        Property bIgnoreNichtFreigegebeneChargenInZiellager As Boolean
    End Interface

    Public Interface __MdeKommLagerFuellen
    End Interface

    Public Interface __MdeKommLagerFuellen_Event
        Event MeterInit As __MdeKommLagerFuellen_MeterInitEventHandler
        Event MeterRemove As __MdeKommLagerFuellen_MeterRemoveEventHandler
        Event MeterUpdate As __MdeKommLagerFuellen_MeterUpdateEventHandler
        Event StatusInit As __MdeKommLagerFuellen_StatusInitEventHandler
        Event StatusRemove As __MdeKommLagerFuellen_StatusRemoveEventHandler
        ''' <summary>
        ''' MessageBox declares its parameters inline, so VB generates a nested
        ''' MessageBoxEventHandler delegate for it instead of using a named top-level delegate. It
        ''' is the only event here with no counterpart on the builder interfaces.
        ''' </summary>
        Event MessageBox(ByVal sMessage As String, ByVal sTitel As String, ByVal lIcon As Integer)
    End Interface

    Public Interface MdeKommLagerFuellen
        Inherits _MdeKommLagerFuellen
        Inherits __MdeKommLagerFuellen_Event
    End Interface

End Namespace
