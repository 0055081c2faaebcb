Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' Stellt die für das UI 2005 benötigten Mappingfunktionen zur Verfügung.
    ''' </summary>
    <ProgId("drareLia.abaUIMappingFunctions")>
    <ComDefaultInterface(GetType(drareLia._abaUIMappingFunctions))>
    <Guid("01c5e739-3a4a-4fa9-b512-31ecafb17fff")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIMappingFunctions
        Implements drareLia.abaUIMappingFunctions

        ''' <summary>
        ''' Prüft, ob eine Importspalte ein Pflichtfeld ist.
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="sField">Tabellenspaltenname im Englischen</param>
        Function gbIstImportSpaltePflichtfeld(ByVal oMan As OLSysIInterop90.Mandant, ByVal sField As String,
                                              ByVal lProgrammID As drareLia.SECURITY_APPS) As Boolean _
                                          Implements drareLia.abaUIMappingFunctions.gbIstImportSpaltePflichtfeld
            ' Every string that arrives from a COM caller passes through
            ' COMInteropHelper.HandleString before it is used. All wrappers in this assembly
            ' follow that pattern, so a new string parameter should get the same call.
            Call COMInteropHelper.HandleString(sField)

            ' The COM Mandant is cast to the interop Mandant class to reach the underlying object.
            ' Another implementation of the interface fails here with InvalidCastException, and
            ' Nothing fails with NullReferenceException on GetRealObject.
            Return UI.Basic.Helper.UiMappingFunctions.IstImportSpaltePflichtfeld(
                CType(oMan, Mandant).GetRealObject, sField, lProgrammID)
        End Function

        ''' <summary>
        ''' Prüft, ob eine Importspalte sichtbar ist.
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="sField">Tabellenspaltenname im Englischen</param>
        Function gbIstImportSpalteSichtbar(ByVal oMan As OLSysIInterop90.Mandant, ByVal sField As String,
                                           ByVal lProgrammID As drareLia.SECURITY_APPS) As Boolean _
                                          Implements drareLia.abaUIMappingFunctions.gbIstImportSpalteSichtbar
            Call COMInteropHelper.HandleString(sField)

            Return UI.Basic.Helper.UiMappingFunctions.IstImportSpalteSichtbar(
                CType(oMan, Mandant).GetRealObject, sField, lProgrammID)
        End Function

        ''' <summary>
        ''' Gibt die alternativen Importfelder einer Tabellenspalte zurück.
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="sField">Tabellenspaltenname im Englischen</param>
        ''' <returns>Strings, durch ";" getrennt.</returns>
        Function gsGetAlternativFelder(ByVal oMan As OLSysIInterop90.Mandant, ByVal sField As String,
                                       ByVal lProgrammID As drareLia.SECURITY_APPS) As String _
                                          Implements drareLia.abaUIMappingFunctions.gsGetAlternativFelder
            Call COMInteropHelper.HandleString(sField)

            ' The class holds no state: each call forwards directly to UiMappingFunctions, so
            ' instances can be created and dropped freely.
            Return UI.Basic.Helper.UiMappingFunctions.GetAlternativFelder(
                CType(oMan, Mandant).GetRealObject, sField, lProgrammID)
        End Function

        ''' <summary>
        ''' Gibt die alternativen Tabellenspalten mit Tabellen- bzw. Importtyp zu einer Tabellenspalte zurück.
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="sField">Tabellenspaltenname im Englischen</param>
        ''' <returns>Strings, je Tabellenspalte durch ";" getrennt, Tabellen-/Importtype, Tabellen- und Tabellenspaltenname durch ":" getrennt.</returns>
        Function gsGetAlternativFeldVerweise(ByVal oMan As OLSysIInterop90.Mandant, ByVal sField As String,
                                             ByVal lProgrammID As drareLia.SECURITY_APPS) As String _
                                          Implements drareLia.abaUIMappingFunctions.gsGetAlternativFeldVerweise
            Call COMInteropHelper.HandleString(sField)

            Return UI.Basic.Helper.UiMappingFunctions.GetAlternativFeldVerweise(
                CType(oMan, Mandant).GetRealObject, sField, lProgrammID)
        End Function

        ''' <summary>
        ''' Liefert den Namen der Mapping-Tabelle zurück.
        ''' </summary>
        ''' <param name="lProgrammID">Programm-ID</param>
        ''' <returns>Name der Mapping-Tabelle</returns>
        Function gsGetUIMappingTableName(ByVal lProgrammID As drareLia.SECURITY_APPS) As String _
                                             Implements drareLia.abaUIMappingFunctions.gsGetUIMappingTableName
            ' This is the only mapping call that needs neither a Mandant nor a field. The table
            ' name depends on the program ID alone.
            Return UI.Basic.Helper.UiMappingFunctions.GetUiMappingTableName(lProgrammID)
        End Function
    End Class
End Namespace
