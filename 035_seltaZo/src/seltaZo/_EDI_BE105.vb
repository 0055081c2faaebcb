' Declares the COM interface of an object with twelve String properties, an Integer Fehlernummer
' with its FehlerText, a UserProperties collection and Clear. ComImport routes every call through
' the runtime wrapper to the COM object, so nothing here runs managed code.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop

Namespace seltaZo
<ComImport(), Guid("87913BB6-254D-4BA4-9B64-00616BC6CEB9")> 
Public Interface _EDI_BE105
	<DispId(1610809358)> Sub Clear()
	<DispId(1745027085)> Property DAT_QUALIFIER() As String
	<DispId(1745027084)> Property DATUM() As String
	<DispId(1745027083)> Property ZEIT() As String
	<DispId(1745027082)> Property REF_CODE() As String
	<DispId(1745027081)> Property REF_NUMMER() As String
	<DispId(1745027080)> Property BESCHREIBUNG() As String
	<DispId(1745027079)> Property DAT_TYP_FORMAT() As String
	<DispId(1745027078)> Property ZEITRAUM_TAG() As String
	<DispId(1745027077)> Property ZEITRAUM_STD() As String
	<DispId(1745027076)> Property DATUM_KW_KW() As String
	<DispId(1745027075)> Property DATUM_KW() As String
	<DispId(1745027074)> Property DATUM_MO() As String
	''' <summary>
	''' Fehlernummer and FehlerText use the same DispIds as on _EDI_BE100, so late-bound error
	''' reading works alike on both.
	''' </summary>
	<DispId(1745027073)> Property Fehlernummer() As Integer
	<DispId(1745027072)> Property FehlerText() As String
	<DispId(1745027088)> Property UserProperties() As OLSysIInterop90.UserPropertyCollection
End Interface
End Namespace
