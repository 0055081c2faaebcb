' Own COM type library abaIUIAbsatz90 (sales-plan import), the parts not in AbaIUIAbsPlan.vb, as
' plain .NET types: the coclass interface, the source (event) interface and its .NET event form.
Namespace abaIUIAbsatz90

    Public Delegate Sub __abaUIAbsatzImporter_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __abaUIAbsatzImporter_MeterRemoveEventHandler()

    Public Interface __abaUIAbsatzImporter
        Sub MeterInit(ByVal sText As String, ByVal lCount As Integer)
        Sub MeterUpdate(ByVal nIncrement As Short)
        Sub MeterRemove()
        Sub StatusInit(ByVal sText As String)
        Sub StatusRemove()
    End Interface

    Public Interface __abaUIAbsatzImporter_Event
        Event MeterInit As __abaUIAbsatzImporter_MeterInitEventHandler
        Event MeterUpdate As __abaUIAbsatzImporter_MeterUpdateEventHandler
        Event MeterRemove As __abaUIAbsatzImporter_MeterRemoveEventHandler
        Event StatusInit As __abaUIAbsatzImporter_StatusInitEventHandler
        Event StatusRemove As __abaUIAbsatzImporter_StatusRemoveEventHandler
    End Interface

    Public Interface abaUIAbsatzImporter
        Inherits _abaUIAbsatzImporter, __abaUIAbsatzImporter_Event
    End Interface

End Namespace
