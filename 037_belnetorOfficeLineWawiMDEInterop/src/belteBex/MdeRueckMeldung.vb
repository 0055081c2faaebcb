' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeRueckMeldung.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeRueckMeldung
    End Interface

    Public Interface __MdeRueckMeldung
    End Interface

    ''' <summary>
    ''' Identity, status and message members are read-only. The working values the client can set
    ''' are times, quantities, employee number, stoppage number, type and the set-up and end flags.
    ''' </summary>
    Public Interface MdeRueckMeldung
        Inherits _MdeRueckMeldung
        ''' <summary>
        ''' bInitialize takes the Mandant. bSave, bLoad and bDelete each report their outcome as a
        ''' Boolean.
        ''' </summary>
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean
        ''' <summary>
        ''' These four identifying values have no setters. bLoad takes a machine ID, a feedback ID,
        ''' a document ID and a document line ID of the same types, plus an MDE_SAVE_MODE and a
        ''' change number.
        ''' </summary>
        ReadOnly Property sMachineID() As String
        ReadOnly Property lReferenzBelPosId() As Integer
        ReadOnly Property lReferenzBelId() As Integer
        ReadOnly Property lMdeRueckMeldungID() As Integer
        ReadOnly Property lFARueckmeldungID() As Integer
        Property sArbeitsplatzNummer() As String
        Property sRowGuid() As String
        ReadOnly Property sRueckmeldungNummer() As String
        ReadOnly Property nStatus() As Short
        ReadOnly Property sStatusbearbeiter() As String
        ReadOnly Property dtStatusdatum() As Date
        ReadOnly Property sMdeErfasserStart() As String
        ReadOnly Property sMdeErfasserEnde() As String
        ReadOnly Property sMdeFehler() As String
        ReadOnly Property sMdeWarnungen() As String
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property lAenderungsNr() As Integer
        ''' <summary>
        ''' The type can be set as a Short through nTyp but only read as a String through sTyp.
        ''' </summary>
        Property nTyp() As Short
        ReadOnly Property sTyp() As String
        Property PosType() As Integer
        Property bIstRuesten() As Boolean
        Property sMitarbeiternummer() As String
        Property dtDatumZeitStart() As Date
        Property dtDatumZeitEnde() As Date
        Property dtPauseBeginn() As Date
        Property dtPauseEnde() As Date
        Property cMenge() As Decimal
        Property cMengeGut() As Decimal
        Property bIstEnde() As Boolean
        Property sStillstandnummer() As String
        ''' <summary>
        ''' istFehler and istWarnung are read-only flags beside sFehler and sWarnungen, which return
        ''' the messages as a String.
        ''' </summary>
        ReadOnly Property istFehler() As Boolean
        ReadOnly Property istWarnung() As Boolean
        ''' <summary>
        ''' The optional del parameter defaults to vbCrLf, the carriage-return and line-feed pair,
        ''' for both sWarnungen and sFehler.
        ''' </summary>
        ReadOnly Property sWarnungen(Optional ByVal del As String = vbCrLf) As String
        ReadOnly Property sFehler(Optional ByVal del As String = vbCrLf) As String
        Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE) As Boolean
        Function bLoad(ByVal machineID As String, ByVal mdeRueckMeldungID As Integer, ByVal referenzBelId As Integer, ByVal referenzBelPosId As Integer, ByVal lMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean
        Sub Clear()
        Sub ClearFehler()
        Function bDelete() As Boolean
        ''' <summary>
        ''' CopyValues takes another MdeRueckMeldung as its source together with an onlyInfos flag.
        ''' </summary>
        Sub CopyValues(ByVal source As belteBex.MdeRueckMeldung, ByVal onlyInfos As Boolean)
        Function bEqual(ByVal posRM As belteBex.MdeRueckMeldung) As Boolean
        ''' <summary>
        ''' bSave2PPSRueckmeldung takes addIn untyped as Object, a silentValidation flag and the
        ''' ErrorCollection to use.
        ''' </summary>
        Function bSave2PPSRueckmeldung(ByVal addIn As Object, ByVal silentValidation As Boolean, ByVal errors As OLSysIInterop90.ErrorCollection) As Boolean
        Sub ProtokollAddRecord(ByVal protokollJobId As Integer)
    End Interface

End Namespace
