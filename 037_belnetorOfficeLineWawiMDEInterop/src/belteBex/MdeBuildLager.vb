' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildLager.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' These delegates have the same shapes as the MdeBuildKomm ones but are distinct types. A
    ''' handler method can be attached to both with AddressOf, but a delegate instance of one type
    ''' cannot be assigned to the other's event.
    ''' </summary>
    Public Delegate Sub __MdeBuildLager_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBuildLager_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBuildLager_MeterUpdateEventHandler()
    Public Delegate Sub __MdeBuildLager_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeBuildLager_StatusRemoveEventHandler()
    ''' <summary>
    ''' Empty. The members are declared on MdeBuildLager itself, so this type exposes none of them.
    ''' </summary>
    Public Interface _MdeBuildLager
    End Interface

    Public Interface __MdeBuildLager
    End Interface

    Public Interface __MdeBuildLager_Event
        Event MeterInit As __MdeBuildLager_MeterInitEventHandler
        Event MeterUpdate As __MdeBuildLager_MeterUpdateEventHandler
        Event MeterRemove As __MdeBuildLager_MeterRemoveEventHandler
        Event StatusInit As __MdeBuildLager_StatusInitEventHandler
        Event StatusRemove As __MdeBuildLager_StatusRemoveEventHandler
    End Interface

    Public Interface MdeBuildLager
        Inherits _MdeBuildLager
        Inherits __MdeBuildLager_Event
        ''' <summary>
        ''' The properties from nBelegjahr to bTrotzWarnungSpeichern repeat MdeBuildKomm's in the
        ''' same order and types. The two interfaces share no base, so code that serves both needs a
        ''' separate cast for each.
        ''' </summary>
        Property nBelegjahr() As Short
        ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property oMdeBelegHelper() As belteBex.MdeBelegHelper
        Property bAutoVerarbeiten() As Boolean
        ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll
        ReadOnly Property bMitPaletten() As Boolean
        Property bTrotzWarnungSpeichern() As Boolean
        Property lReferenzBelId() As Integer
        ''' <summary>
        ''' Of the three storage-library objects, only oLagerJob can be assigned. oLagerbuchungen
        ''' and oLagerFunctions can only be read.
        ''' </summary>
        ReadOnly Property oLagerbuchungen() As OLAbfILager90.LagerplatzBuchungen
        ReadOnly Property oLagerFunctions() As OLAbfILager90.clsAbfLagerFunctions
        Property oLagerJob() As OLAbfILager90.clsAbfLagerJob
        ReadOnly Property oQuellPaletten() As Object
        ReadOnly Property oZielPaletten() As Object
        ReadOnly Property oPrintPaletten() As Object
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean
        Function bInitBeleg(ByVal addIn As Object) As Boolean
        Function bAddPosition(ByVal mdePos As belteBex.MdeBelegPosition) As Boolean
        ''' <summary>
        ''' Takes the position, movement type, movement date and reference, and returns a
        ''' clsAbfLagerplatzBuchung. bAddPosition, by contrast, reports only a Boolean.
        ''' </summary>
        Function oAddLagerbuchung(ByVal mdePos As belteBex.MdeBelegPosition, ByVal lagerbewegungsart As String, ByVal bewegungsdatum As Date, ByVal referenz As String) As OLAbfILager90.clsAbfLagerplatzBuchung
        ''' <summary>
        ''' The order is useOwnTransaction, then silentValidation, which is the reverse of
        ''' bKomSaveBeleg and _MdeBuildPps.bSaveBeleg. A swap of these two Booleans compiles
        ''' unnoticed.
        ''' </summary>
        Function bSaveLagerbuchungen(ByVal useOwnTransaction As Boolean, ByVal silentValidation As Boolean) As Boolean
        Sub SaveErrors()
        Function bMdeBelegVorbereiten() As Boolean
    End Interface

End Namespace
