Imports System.Runtime.InteropServices

' Own COM type library drareLia (import definitions, file import, import log, column mapping) as
' plain .NET interfaces: each coclass interface X inherits its default interface _X, which holds the
' members the classes implement. The enums carry the values of the package's own enums.
Namespace drareLia

    ''' <summary>
    ''' Only two programs are listed. lProgrammID on abaUIImportDef and all five mapping functions
    ''' take this type.
    ''' </summary>
    Public Enum SECURITY_APPS
        SECURITY_APP_UI_ADRESSEN = belnetor.OfficeLine.Wawi.UI.Basic.SecurityApp.UiAdressen
        SECURITY_APP_UI_ABSATZ = belnetor.OfficeLine.Wawi.UI.Basic.SecurityApp.UiAbsatz
    End Enum

    ''' <summary>
    ''' UIProtokollTypen has the single member UIProtokollImport.
    ''' </summary>
    Public Enum UIProtokollTypen
        UIProtokollImport = belnetor.OfficeLine.Wawi.UI.Basic.ProtokollTyp.Import
    End Enum

    ''' <summary>
    ''' There are three levels: information, warning and error.
    ''' </summary>
    Public Enum UITraceLevel
        UITraceInfo = belnetor.OfficeLine.Wawi.UI.Basic.TraceLevel.Info
        UITraceWarning = belnetor.OfficeLine.Wawi.UI.Basic.TraceLevel.Warning
        UITraceError = belnetor.OfficeLine.Wawi.UI.Basic.TraceLevel.Error
    End Enum

    ''' <summary>
    ''' Initialize takes the Mandant, the program and the ErrorCollection. lProgrammID and oErrors
    ''' have no setters, so this interface offers no other way to change them.
    ''' </summary>
    Public Interface _abaUIImportDef
        Property bHasColumnTitles() As Boolean
        ''' <summary>
        ''' bLoad takes sDefinition as a String and returns a Boolean, as bSave and bSaveColumn also
        ''' do.
        ''' </summary>
        Function bLoad(sDefinition As String) As Boolean
        ''' <summary>
        ''' bOem2Ansi and bUtf8ToAnsi are independent Boolean properties.
        ''' </summary>
        Property bOem2Ansi() As Boolean
        Property bUtf8ToAnsi() As Boolean
        Function bSave() As Boolean
        Function bSaveColumn(oImportDefCol As abaUIImportDefCol) As Boolean
        Sub DeleteColumns()
        Sub Dispose()
        Sub Initialize(oMan As OLSysIInterop90.Mandant, lProgrammID As SECURITY_APPS, oErrors As OLSysIInterop90.ErrorCollection)
        ReadOnly Property lProgrammID() As SECURITY_APPS
        ''' <summary>
        ''' Both separators exist twice, once as a Short code and once as a String, and nothing in
        ''' the interface ties the two together.
        ''' </summary>
        Property nColumnSeparatorCode() As Short
        Property nFormat() As Short
        Property nTextSeparatorCode() As Short
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property sColumnSeparator() As String
        Property sDecimalSign() As String
        Property sDefinitionName() As String
        Property sTextSeparator() As String
        ''' <summary>
        ''' oSpaltenCollection is read-only, and its type is the interface implemented by the
        ''' abaUIImportDefCols class.
        ''' </summary>
        ReadOnly Property oSpaltenCollection() As abaUIImportDefCols
        Function bPrepareUserDefinedFields(importTableName As String, userClassName As String) As Boolean
        ''' <summary>
        ''' sMdeBelegArtNegative, sMdeBelegArtPositive and sMdeBelegArtUmbuchung are plain settable
        ''' Strings.
        ''' </summary>
        Property sMdeBelegArtNegative() As String
        Property sMdeBelegArtPositive() As String
        Property sMdeBelegArtUmbuchung() As String
        Property sOptions() As String
        ''' <summary>
        ''' Single options are written with SetOptionValue, which takes the value as an Object plus
        ''' a VisualBasicType. They are read back as an Object through vntGetOptionValue.
        ''' </summary>
        Sub SetOptionValue(sOption As String, vntValue As Object, lType As VisualBasicType)
        Function vntGetOptionValue(sOption As String) As Object
    End Interface
    Public Interface abaUIImportDef
        Inherits _abaUIImportDef
    End Interface

    Public Interface _abaUIImportDefCol
        Property sFeld() As String
        Property lSpalte() As Integer
        Property sTitel() As String
        Property sOptions() As String
    End Interface
    Public Interface abaUIImportDefCol
        Inherits _abaUIImportDefCol
    End Interface

    ''' <summary>
    ''' GetEnumerator is redeclared with Shadows over the one from IEnumerable, which lets
    ''' abaUIImportDefCols implement both with a single method.
    ''' </summary>
    Public Interface _abaUIImportDefCols
        Inherits IEnumerable
        Sub Add(oImportDefCol As abaUIImportDefCol)
        Sub Remove(Index As Integer)
        Function Count() As Integer
        Sub Clear()
        ''' <summary>
        ''' Default makes Item the indexer, so clients can write cols(i). Its Index is an Object.
        ''' </summary>
        Default ReadOnly Property Item(Index As Object) As abaUIImportDefCol
        Shadows Function GetEnumerator() As IEnumerator
    End Interface
    Public Interface abaUIImportDefCols
        Inherits _abaUIImportDefCols
    End Interface

    ''' <summary>
    ''' Initialize takes the Mandant, the file path, the import definition and the destination
    ''' table. Afterwards sFile can still be set, while sDestinationTable and oImportDef are
    ''' read-only.
    ''' </summary>
    Public Interface _abaUIFileImporter
        Sub Dispose()
        Sub Import()
        ''' <summary>
        ''' ImportPrewView takes maxRecords and returns an abaUIStringCollection.
        ''' </summary>
        Function ImportPrewView(maxRecords As Integer) As abaUIStringCollection
        Sub Initialize(oMan As OLSysIInterop90.Mandant, sFile As String, oImportDef As abaUIImportDef, sDestinationTable As String)
        Property oMessage() As OLAbfIBasic90.AbfMessage
        ''' <summary>
        ''' lImportedRecords and lTotalRecords are read-only Integer counts.
        ''' </summary>
        ReadOnly Property lImportedRecords() As Integer
        ReadOnly Property lTotalRecords() As Integer
        ReadOnly Property oImportDef() As abaUIImportDef
        ''' <summary>
        ''' There are three Integer counts, for log items, warnings and errors.
        ''' oProtokollToUiProtokoll returns the log as an abaUIProtokoll.
        ''' </summary>
        Function lCountProtokollItems() As Integer
        Function lCountProtokollWarnings() As Integer
        Function lCountProtokollErrors() As Integer
        Function oProtokollToUiProtokoll() As abaUIProtokoll
        ReadOnly Property sDestinationTable() As String
        Property sFile() As String
    End Interface
    Public Interface abaUIFileImporter
        Inherits _abaUIFileImporter
    End Interface

    ''' <summary>
    ''' Each function takes the Mandant, a field name and the program, except
    ''' gsGetUIMappingTableName, which takes only the program.
    ''' </summary>
    Public Interface _abaUIMappingFunctions
        Function gbIstImportSpaltePflichtfeld(oMan As OLSysIInterop90.Mandant, sField As String, lProgrammID As SECURITY_APPS) As Boolean
        Function gbIstImportSpalteSichtbar(oMan As OLSysIInterop90.Mandant, sField As String, lProgrammID As SECURITY_APPS) As Boolean
        Function gsGetAlternativFelder(oMan As OLSysIInterop90.Mandant, sField As String, lProgrammID As SECURITY_APPS) As String
        Function gsGetAlternativFeldVerweise(oMan As OLSysIInterop90.Mandant, sField As String, lProgrammID As SECURITY_APPS) As String
        Function gsGetUIMappingTableName(lProgrammID As SECURITY_APPS) As String
    End Interface
    Public Interface abaUIMappingFunctions
        Inherits _abaUIMappingFunctions
    End Interface

    ''' <summary>
    ''' abaUIProtokoll adds GetEnumerator2 to the members it inherits.
    ''' </summary>
    Public Interface abaUIProtokoll
        Inherits _abaUIProtokoll
        Function GetEnumerator2() As IEnumerator
    End Interface

    ''' <summary>
    ''' abaUIProtokollItem, abaUIStringCollection, abaUIStringCollectionItem and ILicProvider add
    ''' nothing to the interfaces they inherit.
    ''' </summary>
    Public Interface abaUIProtokollItem
        Inherits _abaUIProtokollItem
    End Interface

    Public Interface abaUIStringCollection
        Inherits _abaUIStringCollection
    End Interface

    Public Interface abaUIStringCollectionItem
        Inherits _abaUIStringCollectionItem
    End Interface

    Public Interface ILicProvider
        Inherits _ILicProvider
    End Interface

End Namespace
