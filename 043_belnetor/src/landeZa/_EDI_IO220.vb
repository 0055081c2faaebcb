' Exposes an existing COM object's clear method and record fields to .NET code, with strings
' marshaled as BSTRs and the user-property collection passed as a COM interface pointer.
Imports System.Runtime.InteropServices

Namespace landeZa

	''' <summary>
	''' The runtime binds this declaration to the COM interface by its Guid, so member order must
	''' match the COM definition.
	''' </summary>
	<ComImport()> _
	<Guid("7220DEEC-0529-46AF-83A2-CDA7771C67E0")> _
	Public Interface _EDI_IO220
		<DispId(1610809349)> Sub Clear()
		<DispId(1745027076)> Property IO_Belegezaehler As Short
		<DispId(1745027075)> Property IO_LIEFERDATARTIKEL As <MarshalAs(UnmanagedType.BStr)> String
		<DispId(1745027074)> Property IO_Positionsnummer() As Integer
		<DispId(1745027073)> Property IO_Fehlernummer() As Integer
		<DispId(1745027072)> Property IO_Fehlertext() As <MarshalAs(UnmanagedType.BStr)> String
		<DispId(1745027079)> Property UserProperties() As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.UserPropertyCollection
	End Interface

End Namespace
