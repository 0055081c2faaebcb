' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBeleg.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Declares no members; MdeBeleg inherits it, so it adds nothing to MdeBeleg.
    ''' </summary>
    Public Interface _MdeBeleg
    End Interface

    Public Interface __MdeBeleg
    End Interface

    ''' <summary>
    ''' The events are declared with parameter lists, so VB creates a delegate type for each one,
    ''' such as MeterInitEventHandler, nested in this interface. MeterUpdate carries no argument
    ''' here.
    ''' </summary>
    Public Interface __MdeBeleg_Event
        Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
        Event MeterUpdate()
        Event MeterRemove()
        Event StatusInit(ByVal sText As String)
        Event StatusRemove()
    End Interface

    ''' <summary>
    ''' The two Inherits lines are equivalent to one comma list, so MdeBeleg joins the data members
    ''' below with the meter and status events.
    ''' </summary>
    Public Interface MdeBeleg
        Inherits _MdeBeleg
        Inherits __MdeBeleg_Event
        Property sMachineID() As String
        ReadOnly Property lSessionID() As Integer
        ReadOnly Property sMdeBelID() As String
        Property nBelegjahr() As Short
        ReadOnly Property goLadungstraegerContainer() As Object
        Property sInBearbeitung() As String
        ''' <summary>
        ''' Typed as MdeBeleg itself, so a document can point to another document; a chain of such
        ''' links is possible.
        ''' </summary>
        Property oMdeMasterbeleg() As belteBex.MdeBeleg
        ReadOnly Property glAenderungsNr() As Integer
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property sMdeBelegKennzeichen() As String
        Property sMdeBelegart() As String
        Property sBelegkennzeichen() As String
        Property sBelegart() As String
        Property lVorgangID() As Integer
        Property lLagerJobID() As Integer
        Property lFarbeID() As Integer
        Property sEmpfaenger() As String
        Property sEmpfaengerILN() As String
        Property dtBelegdatum() As Date
        Property sMdeErfasser() As String
        Property sBearbeiter() As String
        Property sKostenstelle() As String
        Property sKostentraeger() As String
        Property sMemo() As String
        Property lStatus() As belteBex.MDE_BELEG_STATUS
        Property sStatusbearbeiter() As String
        Property dtStatusdatum() As Date
        Property sBestellnummer() As String
        Property sReferenzTyp() As String
        Property sReferenznummer() As String
        Property lReferenzBelId() As Integer
        Property lBelIdKHK() As Integer
        Property sBelegnummerKHK() As String
        Property bIstSollBeleg() As Boolean
        Property bIstMdeFolgebeleg() As Boolean
        Property sRowGuid() As String
        ''' <summary>
        ''' Read-only, so callers can add to the positions collection but cannot replace it.
        ''' </summary>
        ReadOnly Property oMdePositionen() As belteBex.MdePositionen
        Property sTransportEinheit() As String
        Property bTransporteinheitSchliessen() As Boolean
        Property dtLiefertermin() As Date
        Property bIstVerarbeitet() As Boolean
        Property bIstBearbeitet() As Boolean
        Property lFaBelID() As Integer
        Property sProjektnummer() As String
        Property sProjektMatchcode() As String
        Property dtEndtermin() As Date
        Property bAutoFreigabe() As Boolean
        Property bIstSammelbeleg() As Boolean
        Property lDefaultZiellagerplatzID() As Integer
        Property sMatchcode() As String
        Property nZielbelegDrucken() As Short
        Property oSemaphore() As OLSysIInterop90.Semaphore
        ''' <summary>
        ''' istFehler and istWarnung report whether there are errors and warnings, while sFehler and
        ''' sWarnungen below return them as text.
        ''' </summary>
        ReadOnly Property istFehler() As Boolean
        ReadOnly Property istWarnung() As Boolean
        ''' <summary>
        ''' del defaults to vbCrLf, so warnings come back one per line unless the caller passes
        ''' another separator; the default is fixed into each calling assembly.
        ''' </summary>
        ReadOnly Property sWarnungen(Optional ByVal del As String = vbCrLf) As String
        ReadOnly Property sFehler(Optional ByVal del As String = vbCrLf) As String
        Property UserProperties() As OLSysIInterop90.UserPropertyCollection
        Property UserDefinedProperty(ByVal name As String) As Object
        ''' <summary>
        ''' Takes the Mandant, document year and document code, so it sets up a document before it
        ''' is saved or loaded.
        ''' </summary>
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal belegjahr As Short, ByVal mdeBelegKennzeichen As String) As Boolean
        ''' <summary>
        ''' bSave takes an MDE_SAVE_MODE and a flag that decides whether the implementation opens
        ''' its own transaction; bLoad takes the same mode along with the key values and a change
        ''' number.
        ''' </summary>
        Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal useOwnTrans As Boolean) As Boolean
        Function bSaveFehler(ByVal unterobjekte As Boolean, ByVal overwrite As Boolean) As Boolean
        Function bLock(ByVal errors As OLSysIInterop90.ErrorCollection) As Boolean
        Function bLoad(ByVal machId As String, ByVal sessionID As Integer, ByVal belegID As String, ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean
        Function bDelete(ByVal useOwnTrans As Boolean) As Boolean
        Sub Clear()
        ''' <summary>
        ''' deepCopy and onlyInfos are separate flags, so a caller chooses how much of sourceBeleg
        ''' is copied.
        ''' </summary>
        Sub CopyValues(ByVal sourceBeleg As belteBex.MdeBeleg, ByVal deepCopy As Boolean, ByVal onlyInfos As Boolean)
        Function bEqual(ByVal beleg As belteBex.MdeBeleg) As Boolean
        Function bPalettenLagerplatzAktualisieren(ByVal modeProgressbar As Short) As Boolean
        Function bSeriennummernInPalettenEinfuegen(ByVal modeProgressbar As Short) As Boolean
        ''' <summary>
        ''' Returns the new position, so the caller fills it in through the returned
        ''' MdeBelegPosition.
        ''' </summary>
        Function addPosition() As belteBex.MdeBelegPosition
        Sub ClearFehler(ByVal unterobjekte As Boolean)
        Function bSetEmpfaenger(ByVal empfaenger As String) As Boolean
        Function oMdeSollbeleg() As belteBex.MdeBeleg
        ''' <summary>
        ''' This Dispose is a plain interface member. MdeBeleg does not inherit IDisposable, so a
        ''' Using block will not accept a variable of this type, and callers must call Dispose
        ''' themselves.
        ''' </summary>
        Sub Dispose()
        Function bSetKonto(ByVal empfaenger As String) As Boolean
        ''' <summary>
        ''' Given a parts-list position, it returns another position of the same document type, its
        ''' parent.
        ''' </summary>
        Function oGetStuecklistenParentForItem(ByVal oMdePosSt As belteBex.MdeBelegPosition) As belteBex.MdeBelegPosition
        ReadOnly Property colDCMProperties() As OLSysIInterop90.ParameterBag
        ''' <summary>
        ''' Read-only, so the properties object is obtained from the document and cannot be assigned
        ''' to it.
        ''' </summary>
        ReadOnly Property Eigenschaften() As belteBex.MdeObjektEigenschaften
    End Interface

End Namespace
