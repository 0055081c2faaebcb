' Declares the COM interface of a file importer. Initialize receives the Mandant, the source file,
' the import definition and the destination table. sDestinationTable and oImportDef have no
' setter, so Initialize is the only member here that accepts them. Import and ImportPrewView act
' on that input, while the record properties and protocol counters report the outcome.
Imports obvetorIBasic90
Imports System.Runtime.InteropServices
Imports OLSysIInterop90
Namespace drareLia

    <System.Runtime.InteropServices.ComImport()> _
    <System.Runtime.InteropServices.GuidAttribute("8883D20B-269B-45F2-8165-3EF0B141C5E1")> _
    Public Interface _obvetorUIFileImporter

        ''' <summary>
        ''' Method DispIds rise by one in declaration order, from 1610809350 here to 1610809357 on
        ''' Dispose.
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809350)> _
        Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal sFile As String, ByVal oImportDef As obvetorUIImportDef, ByVal sDestinationTable As String)

#Region "Properties"

#Region "Output"


        ''' <summary>
        ''' Property DispIds count down from 1745027077 on the first property to 1745027072 on the
        ''' last.
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1745027077)> _
        ReadOnly Property lImportedRecords() As Integer

        <System.Runtime.InteropServices.DispIdAttribute(1745027076)> _
        ReadOnly Property lTotalRecords() As Integer

#End Region

#Region "Input"

        <System.Runtime.InteropServices.DispIdAttribute(1745027075)> _
        ReadOnly Property sDestinationTable() As String

        ''' <summary>
        ''' Unlike sDestinationTable, sFile has a setter, so the file can be replaced after
        ''' Initialize.
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1745027074)> _
        Property sFile() As String

        ''' <summary>
        ''' Initialize takes no message object, so this setter is the only member of the interface
        ''' that supplies one.
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1745027073)> _
        Property oMessage() As OLAbfIBasic90.AbfMessage

        <System.Runtime.InteropServices.DispIdAttribute(1745027072)> _
        ReadOnly Property oImportDef() As obvetorUIImportDef

#End Region

#End Region

#Region "Methods"

#Region "Interface"

        ''' <summary>
        ''' Liefert die Anzahl der Protokollitems
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809351)> _
        Function lCountProtokollItems() As Integer

        ''' <summary>
        ''' Liefert die Anzahl der Warnungen im Protokoll
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809352)> _
        Function lCountProtokollWarnings() As Integer

        ''' <summary>
        '''    Liefert die Anzahl der Fehler im Protokoll
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809353)> _
        Function lCountProtokollErrors() As Integer

        ''' <summary>
        ''' Konvertiert ein Protokoll in ein 
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809354)> _
        Function oProtokollToUiProtokoll() As obvetorUIProtokoll

        ''' <summary>
        '''    Startet den Import
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809355)> _
        Sub Import()

        ''' <summary>
        ''' Liefert einen Vorshau auf die Daten 
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809356)> _
        Function ImportPrewView(ByVal maxRecords As Integer) As obvetorUIStringCollection

        ''' <summary>
        ''' The interface does not inherit IDisposable, so a Using block cannot release it; callers
        ''' must call this method directly.
        ''' </summary>
        <System.Runtime.InteropServices.DispIdAttribute(1610809357)> _
        Sub Dispose()

#End Region

#End Region

    End Interface

End Namespace
