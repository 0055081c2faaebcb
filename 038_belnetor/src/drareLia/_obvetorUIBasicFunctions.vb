Imports OLSysIBasic90
Imports OLSysIInterop90
Imports System.Runtime.InteropServices
Imports obvetorIBasic90
Imports OLAbfIBasic90

Namespace drareLia

    ''' <summary>
    ''' Without an InterfaceType attribute this imported interface is dual. Early-bound callers use
    ''' the order of the declarations as vtable slots, and late-bound callers use the DispIds.
    ''' Reordering, inserting or renumbering members therefore breaks existing clients.
    ''' gcConvertDecimal hands its Decimal back as a COM Currency, which keeps at most four decimal
    ''' places and the range of about plus or minus 922 trillion. A value like 1.23456 cannot come
    ''' back unchanged.
    ''' </summary>
    <ComImport()> _
    <GuidAttribute("1E6198F9-7F57-41C5-B3DD-F163F80FC854")>
    Public Interface _obvetorUIBasicFunctions

        ''' <summary>
        '''   <This method is used to access the licenses assigned to document>
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="lSecurityApp">SecurityAppl-Id</param>
        <DispId(1610809344)> Sub LicenseEdit(ByVal oMan As Mandant, ByVal lSecurityApp As SECURITY_APPS, ByVal oErrors As ErrorCollection)

        ''' <summary>
        '''     <This method is used to verify whether a (client) license for the 
        '''      specific Add-In has already been assigned and to display the 
        '''       license information form>
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="lSecurityApp">SecurityAppl-Id</param>
        <DispId(1610809345)> Function bLicValid(ByVal oMan As Mandant, ByVal lSecurityApp As SECURITY_APPS, <MarshalAs(UnmanagedType.IDispatch)> ByVal oAddIn As Object, ByVal bSilentValidation As Boolean, ByVal oErrors As ErrorCollection) As Boolean

        ''' <summary>
        '''   Konvertiert Dezimalzahl
        ''' </summary>
        ''' <param name="sExpr">Der zu Konvertierende Ausdruck.</param>
        ''' <param name="sDecimalSign">Das zu erkennende Dezimaltrennzeichen. Wenn kein Dezimaltrennzeichen als Parameter an diese Funktion übergeben wird, so wird das in der Systemsteuerung eingestellte Dezimaltrennzeichen verwendet.</param>
        ''' <returns>Die konvertierte Dezimalzahl</returns>
        <DispId(1610809346)> Function gcConvertDecimal(ByVal sExpr As String, ByVal sDecimalSign As String) As <MarshalAs(UnmanagedType.Currency)> Decimal

        ''' <summary>
        '''   Konvertiert Dezimalzahl
        ''' </summary>
        ''' <param name="sExpr">Der zu Konvertierende Ausdruck.</param>
        ''' <param name="sDecimalSign">Das zu erkennende Dezimaltrennzeichen. Wenn kein Dezimaltrennzeichen als Parameter an diese Funktion übergeben wird, so wird das in der Systemsteuerung eingestellte Dezimaltrennzeichen verwendet.</param>
        ''' <returns>Die konvertierte Dezimalzahl mit doppelter Genauigkeit</returns>
        <DispId(1610809347)> Function gdConvertDouble(ByVal sExpr As String, ByVal sDecimalSign As String) As Double

        ''' <summary>
        ''' When sDefinition is omitted, the caller passes an empty string. Optional defaults are
        ''' compiled into each caller, so changing this one does not reach callers that are already
        ''' built.
        ''' </summary>
        <DispId(1610809348)> Function gsGetClauseImportDef(ByVal oMan As Mandant, ByVal lProgrammID As SECURITY_APPS, Optional ByVal sDefinition As String = "") As String

        ''' <summary>
        '''   Exportiert die übergebene Importdefinition 
        ''' </summary>
        ''' <param name="oMan">Ein Mandantenobjekt</param>
        ''' <param name="lProgrammID">Die Programnummer, anhand derer die Importdefinition zu suchen ist</param>
        ''' <param name="sDefinition">Importdefinitionname</param>
        ''' <param name="sFilename">Der zu verwendende Dateiname</param>
        ''' <param name="oErrors">Eine Fehlercollection</param>
        <DispId(1610809349)> Function gbImportDefExport(ByVal oMan As Mandant, ByVal lProgrammID As SECURITY_APPS, ByVal sDefinition As String, ByVal sFilename As String, ByVal oErrors As ErrorCollection) As String

        ''' <summary>
        '''    Es wird versucht, die übergebene Importdefinition zu importieren
        ''' </summary>
        ''' <param name="oMan">Ein Mandantenobjekt</param>
        ''' <param name="lProgrammID">Die Programnummer, anhand derer die Importdefinition zu suchen ist</param>
        ''' <param name="sFilename">Der zu verwendende Dateiname</param>
        ''' <param name="oErrors">Eine Fehlercollection</param>
        <DispId(1610809350)> Function gbImportDefImport(ByVal oMan As Mandant, ByVal lProgrammID As SECURITY_APPS, ByVal sDefinition As String, ByVal sFilename As String, ByVal oErrors As ErrorCollection) As String

        ''' <summary>
        ''' Liefert den Namen der Sicherheitsappliation
        ''' </summary>
        <DispId(1610809351)> Function gsGetSecurityAppName(ByVal lProgrammID As SECURITY_APPS) As String

        ''' <summary>
        ''' nIncrement is a Short, so increments above 32767 cannot be passed. When it is omitted
        ''' the caller supplies 1, and that default is fixed into the caller when it is compiled.
        ''' </summary>
        <DispId(1610809352)> Function glGetBelnetorTan(ByVal oMan As Mandant, ByVal sKey As String, Optional ByVal nIncrement As Short = 1) As Integer

        ''' <summary>
        ''' Liefert einen Wert als String nach Definition der Visual Basic Daten Typen
        ''' </summary>
        <DispId(1610809353)> Function gsGetOptionValueString(ByVal value As System.Object, ByVal datentyp As VisualBasicType, ByVal includeType As Boolean) As String

        ''' <summary>
        ''' Liefert den Wert einer Option
        ''' </summary>
        <DispId(1610809354)> Function gvntGetOptionListValue(ByVal optionList As String, ByVal optionName As String) As System.Object

        ''' <summary>
        ''' Ermittelt, ob es sich um eine Excel Datei handelt
        ''' </summary>
        <DispId(1610809355)> Function gbIsExcelFile(ByVal sFilename As String) As Boolean


    End Interface


End Namespace
