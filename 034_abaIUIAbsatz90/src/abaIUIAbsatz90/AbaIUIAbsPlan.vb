Imports System.Runtime.InteropServices

Namespace abaIUIAbsatz90
''' <summary>
''' The increment arrives as a 16-bit Short, so one step is at most 32767.
''' </summary>
Public Delegate Sub __abaUIAbsatzImporter_MeterUpdateEventHandler(<[In]()> ByVal nIncrement As Short)
''' <summary>
''' The status text crosses COM as a BSTR.
''' </summary>
Public Delegate Sub __abaUIAbsatzImporter_StatusInitEventHandler(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal sText As String)
Public Delegate Sub __abaUIAbsatzImporter_StatusRemoveEventHandler()

''' <summary>
''' With no InterfaceType attribute this interface is dual, so the member order must match the COM
''' vtable and the Guid must match the IID. Reordering members breaks the binding.
''' </summary>
<ComImport(), Guid("42CA2609-5F97-4D78-9737-15E321B0A21F")> _
Public Interface _abaUIAbsatzEnum
	''' <summary>
	''' These DispIds equal those of colSpaltenTitel and nMengeart on the importer. Each interface
	''' has its own dispatch ids, so the overlap is harmless.
	''' </summary>
	<DispId(1745027073)> _
	ReadOnly Property IMPORT_DEF_OPTION_COLUMN_TITLES_WITH_DATE_VALUES() As <MarshalAs(UnmanagedType.BStr)> String
	<DispId(1745027072)> _
	ReadOnly Property IMPORT_DEF_COLUMN_OPTION_COLUMN_TITLE_WITH_DATE_VALUE() As <MarshalAs(UnmanagedType.BStr)> String
End Interface

''' <summary>
''' The vtable order rule applies here too. Keep members in declared order and keep each DispId as
''' the server defines it.
''' </summary>
<ComImport(), Guid("70b1dafe-114a-49c4-b34d-8672f854bc28")> _
Public Interface _abaUIAbsatzImporter
	''' <summary>
	''' Initialisierungsroutine
	''' </summary>
	''' <param name="oMan">Der Mandant</param>
	''' <param name="oPlan">Der zu importierende Plan</param>
	<DispId(1610809351)> _
	Sub Initialize(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal oMan As OLSysIInterop90.Mandant, _
				   <[In](), MarshalAs(UnmanagedType.Interface)> ByVal oPlan As OLAbfIAbsatz90.clsAbfAbsPlan)

	''' <summary>
	''' Meldet die Instanz ab
	''' </summary>
	<DispId(1610809352)> _
	Sub Dispose()

	''' <summary>
	''' Startet den Importvorgang
	''' </summary>
	''' <param name="oImportdefinition">Die Importdefinition</param>
	''' <returns>Gibt True bei Erfolg zurück</returns>
	<DispId(1610809353)> _
	Function bImport(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal oImportdefinition As drareLia.abaUIImportDef) As Boolean

	''' <summary>
	''' Fehlercollection
	''' </summary>
	<DispId(1745027078)> _
	ReadOnly Property oErrors() As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.ErrorCollection

	''' <summary>
	''' Gibt die ID der letzten Importläufe zurück
	''' </summary>
	<DispId(1745027077)> _
	ReadOnly Property lImportID() As Integer

	''' <summary>
	''' Gibt das Protokoll des letzten Importvorgangs zurück
	''' </summary>
	<DispId(1745027076)> _
	ReadOnly Property oProtokoll() As <MarshalAs(UnmanagedType.Interface)> drareLia.abaUIProtokoll

	''' <summary>
	''' Gibt eine Collection mit den zuletzt importierten Objekten zurück
	''' </summary>
	<DispId(1745027075)> _
	ReadOnly Property oImportedKeys() As <MarshalAs(UnmanagedType.Interface)> drareLia.abaUIStringCollection

	''' <summary>
	''' Der zu importierende Plan
	''' </summary>
	<DispId(1745027074)> _
	Property oImportPlan() As <MarshalAs(UnmanagedType.Interface)> OLAbfIAbsatz90.clsAbfAbsPlan

	''' <summary>
	''' Collection mit den zugeordneten Titel
	''' </summary>
	<DispId(1745027073)> _
	Property colSpaltenTitel() As <MarshalAs(UnmanagedType.Interface)> drareLia.abaUIStringCollection

	''' <summary>
	''' Mengenart des Plans
	''' </summary>
	<DispId(1745027072)> _
	Property nMengeart() As OLSysIInterop90.AbfMengenEnum

End Interface
End Namespace
