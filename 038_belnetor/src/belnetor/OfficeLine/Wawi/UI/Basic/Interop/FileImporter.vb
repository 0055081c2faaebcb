Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

Imports belnetor.OfficeLine.Wawi.UI.Basic
Imports belnetor.OfficeLine.Wawi.UI.Basic.Helper
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' Diese Klasse ermöglicht das Einlesen und Importieren von diversen Stammdaten-Formaten.
    ''' </summary>
    <ProgId("drareLia.abaUIFileImporter")>
    <ComDefaultInterface(GetType(drareLia._abaUIFileImporter))>
    <Guid("432ca42e-0d0a-46b0-b8b2-f1db2b7381a3")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class FileImporter
        Implements drareLia.abaUIFileImporter

#Region " Interne Variablen und Properties "

        ''' <summary>
        ''' The .NET class is named FileImporter. COM clients find it through the ProgId and Guid
        ''' above, so changing those attributes breaks them, while renaming the class does not.
        ''' </summary>
        Private _realObject As UI.Basic.BusinessLogic.FileImporter

        Public Sub New()
            ' The full qualification is needed. Inside this class, an unqualified FileImporter
            ' means the wrapper itself.
            _realObject = New UI.Basic.BusinessLogic.FileImporter
        End Sub

        Public Sub New(ByVal realObject As UI.Basic.BusinessLogic.FileImporter)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As UI.Basic.BusinessLogic.FileImporter
            Return _realObject
        End Function

#End Region

#Region " Methoden-Implementierungen von drareLia.abaUIFileImporter "

        ''' <summary>
        ''' Beendet den Dienst
        ''' </summary>
        Public Sub Dispose() Implements drareLia.abaUIFileImporter.Dispose
            Call _realObject.Dispose()
        End Sub

        ''' <summary>
        ''' Führt den Importvorgang aus.
        ''' </summary>
        Sub Import() Implements drareLia.abaUIFileImporter.Import
            Call _realObject.Import()
        End Sub

        ''' <summary>
        ''' Gibt die Felder der Importrecords zurück.
        ''' </summary>
        ''' <param name="maxRecords">Anzahl der zu lesenden Datensätze</param>
        ''' <returns>Die Feldwerte</returns>
        Function ImportPrewView(ByVal maxRecords As Integer) As drareLia.abaUIStringCollection _
                                              Implements drareLia.abaUIFileImporter.ImportPrewView
            Dim returnStringCollection As UiStringCollection = Nothing

            returnStringCollection = _realObject.ImportPrewView(maxRecords)

            ' Buildende Collection der Wrapper-Klasse zurückliefern.
            If returnStringCollection Is Nothing Then
                ' Nothing is passed on as Nothing, not as an empty collection. Callers must check
                ' with Is Nothing before reading the preview.
                Return Nothing
            Else
                Return New abaUIStringCollection(returnStringCollection)
            End If
        End Function

        ''' <summary>
        ''' Initialisiert das FileImporter-Objekt
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="sFile">Physikalischer Dateiname</param>
        ''' <param name="oImportDef">Importdefinition</param>
        ''' <param name="sDestinationTable">Name der Zieltabelle</param>
        Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal sFile As String, ByVal oImportDef As drareLia.abaUIImportDef,
                       ByVal sDestinationTable As String) Implements drareLia.abaUIFileImporter.Initialize
            Call COMInteropHelper.HandleString(sFile)
            Call COMInteropHelper.HandleString(sDestinationTable)

            ' oImportDef must be an abaUIImportDef from this assembly. A Nothing oImportDef or
            ' oMan throws NullReferenceException on GetRealObject.
            Call _realObject.Initialize(CType(oMan, Mandant).GetRealObject, sFile, CType(oImportDef, abaUIImportDef).GetRealObject,
                                        sDestinationTable)
        End Sub

        ''' <summary>
        ''' Liefert/setzt die Meldung
        ''' </summary>
        Property oMessage() As OLAbfIBasic90.AbfMessage Implements drareLia.abaUIFileImporter.oMessage
            Get
                ' Builds a new AbfMessage wrapper on every read.
                Return New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage(_realObject.Message)
            End Get
            Set(ByVal Value As OLAbfIBasic90.AbfMessage)
                ' Value must be the interop AbfMessage class. Nothing throws
                ' NullReferenceException on GetRealObject.
                _realObject.Message = CType(Value, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject
            End Set
        End Property

        ''' <summary>
        ''' Liefert ImportedRecords
        ''' </summary>
        ReadOnly Property lImportedRecords() As Integer Implements drareLia.abaUIFileImporter.lImportedRecords
            Get
                Return _realObject.ImportedRecords
            End Get
        End Property

        ''' <summary>
        ''' Liefert TotalRecordsInFile
        ''' </summary>
        ReadOnly Property lTotalRecords() As Integer Implements drareLia.abaUIFileImporter.lTotalRecords
            Get
                Return _realObject.TotalRecords
            End Get
        End Property

        ''' <summary>
        ''' Liefert ein ImportDef-Objekt zurück
        ''' </summary>
        ReadOnly Property oImportDef() As drareLia.abaUIImportDef Implements drareLia.abaUIFileImporter.oImportDef
            Get
                ' Returns Nothing before Initialize has supplied a definition. Otherwise it
                ' returns a new wrapper on every read.
                If _realObject.ImportDefinition Is Nothing Then
                    Return Nothing
                Else
                    Return New abaUIImportDef(_realObject.ImportDefinition)
                End If

            End Get
        End Property

        ''' <summary>
        ''' Liefert die Anzahl der Items im Importprotokoll zurück.
        ''' </summary>
        ''' <returns>Anzahl der Items</returns>
        Function lCountProtokollItems() As Integer Implements drareLia.abaUIFileImporter.lCountProtokollItems
            ' Reads the log's Items directly, unlike the warning and error counts, which go
            ' through importer methods. A Nothing Protokoll throws NullReferenceException here.
            Return _realObject.Protokoll.Items.Count
        End Function

        ''' <summary>
        ''' Liefert die Anzahl der Warnings im Importprotokoll zurück.
        ''' </summary>
        ''' <returns>Anzahl der Warnings</returns>
        Function lCountProtokollWarnings() As Integer Implements drareLia.abaUIFileImporter.lCountProtokollWarnings
            Return _realObject.CountProtokollWarnings()
        End Function

        ''' <summary>
        ''' Liefert die Anzahl der Fehlermeldungen im Importprotokoll zurück.
        ''' </summary>
        ''' <returns>Anzahl der Fehlermeldungen</returns>
        Function lCountProtokollErrors() As Integer Implements drareLia.abaUIFileImporter.lCountProtokollErrors
            Return _realObject.CountProtokollErrors()
        End Function

        ''' <summary>
        ''' Liefert eine abaUIProtokoll-Collection zurück.
        ''' </summary>
        ''' <returns>abaUIProtokoll</returns>
        Function oProtokollToUiProtokoll() As drareLia.abaUIProtokoll Implements drareLia.abaUIFileImporter.oProtokollToUiProtokoll
            Dim oRealProtokoll As UI.Basic.BusinessLogic.UiProtokoll

            oRealProtokoll = _realObject.ProtokollToUiProtokoll

            ' Nothing is passed on as Nothing, so COM callers can test the result with Is Nothing.
            If oRealProtokoll Is Nothing Then
                Return Nothing
            Else
                Return New abaUIProtokoll(oRealProtokoll)
            End If
        End Function

        ''' <summary>
        ''' Liefert DestinationTable
        ''' </summary>
        ReadOnly Property sDestinationTable() As String Implements drareLia.abaUIFileImporter.sDestinationTable
            Get
                Return _realObject.DestinationTable
            End Get
        End Property

        ''' <summary>
        ''' Datei, aus der importiert wird (physikalischer Pfad + Dateiname)
        ''' </summary>
        Property sFile() As String Implements drareLia.abaUIFileImporter.sFile
            Get
                Return _realObject.Filename
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.Filename = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
