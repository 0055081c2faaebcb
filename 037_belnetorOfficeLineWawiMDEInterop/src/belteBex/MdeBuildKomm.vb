' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildKomm.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' MeterInit is the only meter event with arguments, a text and a count. MeterUpdate and
    ''' MeterRemove carry nothing, so a listener that shows progress must keep the count from
    ''' MeterInit and track its own position on each MeterUpdate.
    ''' </summary>
    Public Delegate Sub __MdeBuildKomm_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBuildKomm_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBuildKomm_MeterUpdateEventHandler()
    Public Delegate Sub __MdeBuildKomm_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeBuildKomm_StatusRemoveEventHandler()
    ''' <summary>
    ''' Empty, yet MdeBuildKomm inherits it, so a variable typed _MdeBuildKomm reaches none of the
    ''' builder's members. _MdeBuildPps differs: it carries its members itself.
    ''' </summary>
    Public Interface _MdeBuildKomm
    End Interface

    Public Interface __MdeBuildKomm
    End Interface

    Public Interface __MdeBuildKomm_Event
        Event MeterInit As __MdeBuildKomm_MeterInitEventHandler
        Event MeterUpdate As __MdeBuildKomm_MeterUpdateEventHandler
        Event MeterRemove As __MdeBuildKomm_MeterRemoveEventHandler
        Event StatusInit As __MdeBuildKomm_StatusInitEventHandler
        Event StatusRemove As __MdeBuildKomm_StatusRemoveEventHandler
    End Interface

    Public Interface MdeBuildKomm
        Inherits _MdeBuildKomm
        Inherits __MdeBuildKomm_Event
        Property nBelegjahr() As Short
        ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property oMdeBelegHelper() As belteBex.MdeBelegHelper
        Property bAutoVerarbeiten() As Boolean
        ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll
        ReadOnly Property bMitPaletten() As Boolean
        Property bTrotzWarnungSpeichern() As Boolean
        ReadOnly Property oKomBeleg() As Object
        ReadOnly Property oQuellPaletten() As Object
        ReadOnly Property oZielPaletten() As Object
        ReadOnly Property oPrintPaletten() As Object
        Property lReferenzBelId() As Integer
        ''' <summary>
        ''' nBelegjahr and bAutoVerarbeiten are also settable properties below, so the values given
        ''' here can be changed after initialization.
        ''' </summary>
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean
        ''' <summary>
        ''' addIn is passed ByVal here, while _MdeBuildPps.bInitBeleg takes it ByRef.
        ''' </summary>
        Function bInitBeleg(ByVal addIn As Object) As Boolean
        Function bKomAddPosition(ByVal mdePos As belteBex.MdeBelegPosition) As Boolean
        ''' <summary>
        ''' The order is silentValidation, then useOwnTransaction, which is the reverse of
        ''' bSaveLagerbuchungen and bSavePaletten. Both are Boolean, so swapped positional arguments
        ''' still compile; named arguments avoid the mix-up.
        ''' </summary>
        Function bKomSaveBeleg(ByVal silentValidation As Boolean, ByVal useOwnTransaction As Boolean) As Boolean
        Function bMdeBelegVorbereiten() As Boolean
        Sub SaveErrors()
        ReadOnly Property lDruckmodusPaletten() As abaIShared90.DruckModusBerichte
        ReadOnly Property lPalettenDruckJobId() As Integer
    End Interface

End Namespace
