' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeUmlagerungsBelege.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' These are the delegate types for the events of __MdeUmlagerungsBelege_Event. MeterInit
    ''' carries a text and an Integer count, StatusInit carries a text, and the other four carry
    ''' nothing.
    ''' </summary>
    Public Delegate Sub __MdeUmlagerungsBelege_MessageBoxEventHandler()
    Public Delegate Sub __MdeUmlagerungsBelege_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeUmlagerungsBelege_MeterRemoveEventHandler()
    Public Delegate Sub __MdeUmlagerungsBelege_MeterUpdateEventHandler()
    Public Delegate Sub __MdeUmlagerungsBelege_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeUmlagerungsBelege_StatusRemoveEventHandler()
    ''' <summary>
    ''' _MdeUmlagerungsBelege holds every callable member. bInitialize takes the Mandant, an
    ''' AbfMessage and an ErrorCollection, which oMessage and oErrors also expose as settable
    ''' properties.
    ''' </summary>
    Public Interface _MdeUmlagerungsBelege
        Function bInitialize(ByVal oMan As OLSysIInterop90.Mandant,          ByVal oMsg As OLAbfIBasic90.AbfMessage, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function bValidate() As Boolean
        Sub Prepare()
        Function sGetStatusText() As String
        Sub Execute()
        Sub Dispose()
        ''' <summary>
        ''' sQuellbereich and sZiellbereich are the two settable area strings. sMdeBelegart and
        ''' sLagerbewegungsart each have a read-only Bez property beside them.
        ''' </summary>
        Property sQuellbereich() As String
        Property sZiellbereich() As String
        Property sMdeBelegart() As String
        ReadOnly Property sMdeBelegartBez() As String
        Property sLagerbewegungsart() As String
        ReadOnly Property sLagerbewegungsartBez() As String
        Property bMitDispoEinkauf() As Boolean
        Property dtBedarfstermin() As Date
        Property nMdeBelegmatchcodeArt() As Byte
        Property oErrors() As OLSysIInterop90.ErrorCollection
        ''' <summary>
        ''' oMdeProtokoll and oMdeSollBelege are read-only and typed as this library's MdeProtokoll
        ''' and MdeBelege.
        ''' </summary>
        ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll
        ReadOnly Property oMdeSollBelege() As belteBex.MdeBelege
        Property oMessage() As OLAbfIBasic90.AbfMessage
    End Interface

    Public Interface __MdeUmlagerungsBelege
    End Interface

    ''' <summary>
    ''' The events sit on their own interface, which MdeUmlagerungsBelege inherits together with
    ''' _MdeUmlagerungsBelege.
    ''' </summary>
    Public Interface __MdeUmlagerungsBelege_Event
        Event MeterInit As __MdeUmlagerungsBelege_MeterInitEventHandler
        Event MeterRemove As __MdeUmlagerungsBelege_MeterRemoveEventHandler
        Event MeterUpdate As __MdeUmlagerungsBelege_MeterUpdateEventHandler
        Event StatusInit As __MdeUmlagerungsBelege_StatusInitEventHandler
        Event StatusRemove As __MdeUmlagerungsBelege_StatusRemoveEventHandler
        Event MessageBox As __MdeUmlagerungsBelege_MessageBoxEventHandler
    End Interface

    ''' <summary>
    ''' Because it inherits both interfaces, a variable of this type reaches the methods and can
    ''' also be declared WithEvents to handle the six events.
    ''' </summary>
    Public Interface MdeUmlagerungsBelege
        Inherits _MdeUmlagerungsBelege
        Inherits __MdeUmlagerungsBelege_Event
    End Interface

End Namespace
