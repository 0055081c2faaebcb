' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildPps.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Delegate Sub __MdeBuildPps_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBuildPps_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBuildPps_MeterUpdateEventHandler()
    Public Delegate Sub __MdeBuildPps_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeBuildPps_StatusRemoveEventHandler()
    ''' <summary>
    ''' Unlike _MdeBuildKomm and _MdeBuildLager, this underscore interface carries the members, and
    ''' MdeBuildPps adds only the events. A variable typed _MdeBuildPps therefore has every property
    ''' and method but no events.
    ''' </summary>
    Public Interface _MdeBuildPps
        Property nBelegjahr As Short
        ReadOnly Property oMdeBeleg As belteBex.MdeBeleg
        ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection
        ReadOnly Property oMdeBelegHelper As belteBex.MdeBelegHelper
        Property bAutoVerarbeiten As Boolean
        Property bTrotzWarnungSpeichern As Boolean
        ''' <summary>
        ''' oBeleg is typed AbfBeleg. The palette and feedback properties below are Object, so using
        ''' their members needs a cast or late binding, and late binding requires Option Strict Off.
        ''' </summary>
        ReadOnly Property oBeleg As OLAbfIBeleg90.AbfBeleg
        ReadOnly Property oMdeProtokoll As belteBex.MdeProtokoll
        ReadOnly Property bMitPaletten As Boolean
        ReadOnly Property oQuellPaletten As Object
        ReadOnly Property oZielPaletten As Object
        ReadOnly Property oPrintPaletten As Object
        ReadOnly Property oRueckmeldungen As Object
        Property lReferenzBelId As Integer
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean
        ''' <summary>
        ''' addIn is ByRef here, so the implementation can replace the caller's variable. The other
        ''' builders take it ByVal.
        ''' </summary>
        Function bInitBeleg(ByRef addIn As Object) As Boolean
        Function bAddPosition(ByVal mdePos As belteBex.MdeBelegPosition) As Boolean
        Sub SaveErrors()
        ''' <summary>
        ''' silentValidation comes first and useOwnTransaction second, matching bKomSaveBeleg.
        ''' </summary>
        Function bSaveBeleg(ByVal silentValidation As Boolean, ByVal useOwnTransaction As Boolean) As Boolean
        Function bMdeBelegVorbereiten() As Boolean
        ''' <summary>
        ''' lDruckmodusPaletten and lPalettenDruckJobId also appear on MdeBuildKomm but not on
        ''' MdeBuildLager.
        ''' </summary>
        ReadOnly Property lDruckmodusPaletten As abaIShared90.DruckModusBerichte
        ReadOnly Property lPalettenDruckJobId As Integer
    End Interface

    Public Interface __MdeBuildPps
    End Interface

    Public Interface __MdeBuildPps_Event
        Event MeterInit As __MdeBuildPps_MeterInitEventHandler
        Event MeterUpdate As __MdeBuildPps_MeterUpdateEventHandler
        Event MeterRemove As __MdeBuildPps_MeterRemoveEventHandler
        Event StatusInit As __MdeBuildPps_StatusInitEventHandler
        Event StatusRemove As __MdeBuildPps_StatusRemoveEventHandler
    End Interface

    Public Interface MdeBuildPps
        Inherits _MdeBuildPps
        Inherits __MdeBuildPps_Event
    End Interface

End Namespace
