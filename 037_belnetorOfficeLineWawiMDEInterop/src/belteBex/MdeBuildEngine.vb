' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildEngine.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' The engine's properties and methods sit on this underscore interface, while its events are
    ''' in __MdeBuildEngine_Event. Its bInitialize has the same parameter shape as on
    ''' MdeBuildAbfBelege, with the parameters prefixed oMan, oMdeBeleg and oErrors instead.
    ''' </summary>
    Public Interface _MdeBuildEngine
        Property nBelegjahr As Short
        Function bInitialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal oMdeBeleg As belteBex.MdeBeleg, ByVal oErrors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean
        ''' <summary>
        ''' Execute and Prepare are both Subs, so neither returns a result.
        ''' </summary>
        Sub Execute()
        Property bAutoVerarbeiten As Boolean
        Property bTrotzWarnungSpeichern As Boolean
        ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection
        ReadOnly Property oMdeBeleg As belteBex.MdeBeleg
        ReadOnly Property oMdeProtokoll As belteBex.MdeProtokoll
        ReadOnly Property oQuellPaletten As Object
        ReadOnly Property oZielPaletten As Object
        ReadOnly Property oPrintPaletten As Object
        ''' <summary>
        ''' oMessage is read-write and typed by AbfMessage, the same type the converters'
        ''' bInitialize takes as oMsg.
        ''' </summary>
        Property oMessage As OLAbfIBasic90.AbfMessage
        Sub Prepare()
        ''' <summary>
        ''' oBelegResults returns an MdeBelegResults, which can be walked with For Each since it is
        ''' IEnumerable, or indexed through Count and Item.
        ''' </summary>
        ReadOnly Property oBelegResults As belteBex.MdeBelegResults
        Property bSilentMode As Boolean
        ReadOnly Property lDruckmodusPaletten As abaIShared90.DruckModusBerichte
        ReadOnly Property lPalettenDruckJobId As Integer
    End Interface

    Public Interface __MdeBuildEngine
    End Interface

    Public Interface __MdeBuildEngine_Event
        ''' <summary>
        ''' These events are declared with inline parameter lists rather than named delegates.
        ''' Handlers must match these parameters exactly, for instance a String and an Integer for
        ''' MeterInit.
        ''' </summary>
        Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
        Event MeterRemove()
        Event MeterUpdate()
        Event StatusInit(ByVal sText As String)
        Event StatusRemove()
    End Interface

    ''' <summary>
    ''' Combines the members and events; declaring a variable WithEvents of this type gives access
    ''' to both.
    ''' </summary>
    Public Interface MdeBuildEngine
        Inherits _MdeBuildEngine
        Inherits __MdeBuildEngine_Event
    End Interface

End Namespace
