' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildPalInPal.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Delegate Sub __MdeBuildPalInPal_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBuildPalInPal_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBuildPalInPal_MeterUpdateEventHandler()
    Public Delegate Sub __MdeBuildPalInPal_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeBuildPalInPal_StatusRemoveEventHandler()
    Public Interface _MdeBuildPalInPal
    End Interface

    Public Interface __MdeBuildPalInPal
    End Interface

    Public Interface __MdeBuildPalInPal_Event
        Event MeterInit As __MdeBuildPalInPal_MeterInitEventHandler
        Event MeterUpdate As __MdeBuildPalInPal_MeterUpdateEventHandler
        Event MeterRemove As __MdeBuildPalInPal_MeterRemoveEventHandler
        Event StatusInit As __MdeBuildPalInPal_StatusInitEventHandler
        Event StatusRemove As __MdeBuildPalInPal_StatusRemoveEventHandler
    End Interface

    ''' <summary>
    ''' Declares only bInitialize and bSavePaletten itself. Its other members come through
    ''' MdeBuildBase and MdeBuildBaseCore, and its events through __MdeBuildPalInPal_Event.
    ''' </summary>
    Public Interface MdeBuildPalInPal
        Inherits _MdeBuildPalInPal
        Inherits MdeBuildBase
        Inherits MdeBuildBaseCore
        Inherits __MdeBuildPalInPal_Event
        ''' <summary>
        ''' Takes the same five arguments, in the same order, as the bInitialize of the other
        ''' builder interfaces.
        ''' </summary>
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean
        ''' <summary>
        ''' useOwnTransaction precedes silentValidation, as in bSaveLagerbuchungen and unlike
        ''' bKomSaveBeleg. Both are Boolean, so swapped arguments still compile.
        ''' </summary>
        Function bSavePaletten(ByVal useOwnTransaction As Boolean, ByVal silentValidation As Boolean) As Boolean
    End Interface

End Namespace
