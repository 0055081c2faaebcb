Imports System.Runtime.InteropServices

Namespace landeZa

	''' <summary>
	''' Declares a COM interface imported by its GUID, so calls reach an existing COM object; member
	''' order and DispId values must match that COM type, or calls bind wrongly.
	''' </summary>
	<ComImport()> _
	<Guid("8CC1663E-FA62-42B6-A564-2026C3AB77FC")> _
	Public Interface _EDI_IO300
		<DispId(1610809350)> Sub Clear()
		<DispId(1745027077)> Property IO_Belegezaehler As Short
		<DispId(1745027076)> Property IO_GESAMTMENGE As Double
		<DispId(1745027075)> Property IO_GESAMTBETRAG As Double
		<DispId(1745027074)> Property IO_ANZAHLPOS As Integer
		<DispId(1745027073)> Property IO_Fehlernummer() As Integer
		''' <summary>
		''' Marshaled as a COM BSTR string.
		''' </summary>
		<DispId(1745027072)> Property IO_Fehlertext() As <MarshalAs(UnmanagedType.BStr)> String
		''' <summary>
		''' Marshaled as a COM interface pointer.
		''' </summary>
		<DispId(1745027080)> Property UserProperties() As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.UserPropertyCollection
	End Interface

End Namespace
