' Own COM type library abaIUIAdressen90 (address import) as plain .NET types: the default interface,
' the coclass interface, the source (event) interface with its .NET event form and delegates, and the
' import modes (values of UiAdressenEnum.UiAdressImportModes).
Namespace Global.abaIUIAdressen90

    ''' <summary>
    ''' Each member takes its value from the business logic's UiAdressImportModes. A cast between
    ''' the two enums therefore keeps its meaning, and a mode added on one side needs a matching
    ''' member on the other.
    ''' </summary>
    Public Enum UIAdressImportModes
        UIAdressImportAdressen = belnetor.OfficeLine.Wawi.UI.Adressen.BusinessLogic.UiAdressenEnum.UiAdressImportModes.Adressen
        UIAdressImportKunden = belnetor.OfficeLine.Wawi.UI.Adressen.BusinessLogic.UiAdressenEnum.UiAdressImportModes.Kunden
        UIAdressImportLieferanten = belnetor.OfficeLine.Wawi.UI.Adressen.BusinessLogic.UiAdressenEnum.UiAdressImportModes.Lieferanten
    End Enum

    ''' <summary>
    ''' One delegate per method of the source interface __abaUIAdressImporter, with the same
    ''' parameters, so each event can be raised with the arguments a COM sink expects.
    ''' </summary>
    Public Delegate Sub __abaUIAdressImporter_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __abaUIAdressImporter_MeterUpdateEventHandler(ByVal nIncrement As Short)
    Public Delegate Sub __abaUIAdressImporter_MeterRemoveEventHandler()
    Public Delegate Sub __abaUIAdressImporter_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __abaUIAdressImporter_StatusRemoveEventHandler()

    ''' <summary>
    ''' bImportAdressen reports only success as a Boolean; any further detail is available through
    ''' the read-only properties.
    ''' </summary>
    Public Interface _abaUIAdressImporter
        Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lImportModus As UIAdressImportModes)
        Sub Dispose()
        Function bImportAdressen(ByVal oImportdefinition As drareLia.abaUIImportDef) As Boolean
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property lImportID() As Integer
        ReadOnly Property oProtokoll() As drareLia.abaUIProtokoll
        ReadOnly Property oImportedKeys() As drareLia.abaUIStringCollection
    End Interface

    ''' <summary>
    ''' Outgoing (source) interface. COM sinks implement these five methods, which match the events
    ''' below by name and signature.
    ''' </summary>
    Public Interface __abaUIAdressImporter
        Sub MeterInit(ByVal sText As String, ByVal lCount As Integer)
        Sub MeterUpdate(ByVal nIncrement As Short)
        Sub MeterRemove()
        Sub StatusInit(ByVal sText As String)
        Sub StatusRemove()
    End Interface

    Public Interface __abaUIAdressImporter_Event
        Event MeterInit As __abaUIAdressImporter_MeterInitEventHandler
        Event MeterUpdate As __abaUIAdressImporter_MeterUpdateEventHandler
        Event MeterRemove As __abaUIAdressImporter_MeterRemoveEventHandler
        Event StatusInit As __abaUIAdressImporter_StatusInitEventHandler
        Event StatusRemove As __abaUIAdressImporter_StatusRemoveEventHandler
    End Interface

    ''' <summary>
    ''' Combines the methods with the .NET events, so one reference lets a client both call the
    ''' importer and subscribe to it.
    ''' </summary>
    Public Interface abaUIAdressImporter
        Inherits _abaUIAdressImporter, __abaUIAdressImporter_Event
    End Interface

End Namespace
