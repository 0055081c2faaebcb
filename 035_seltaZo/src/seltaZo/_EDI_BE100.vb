' Declares, for .NET callers, a COM interface with no managed implementation: eight String
' properties, an Integer Fehlernummer with its FehlerText, a UserProperties collection and Clear.
' Option Strict Off lets callers use late binding and implicit narrowing conversions.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop

Namespace seltaZo
''' <summary>
''' Guid must equal the COM interface ID; declaration order fixes vtable slots, so never reorder members.
''' </summary>
<ComImport(), Guid("6D568DEE-7978-4DE4-AEB7-76D2F55DDAE0")> 
Public Interface _EDI_BE100
	<DispId(1610809354)> Sub Clear()
	<DispId(1745027081)> Property BELEGART() As String
	<DispId(1745027080)> Property NACHR_FUNKTION() As String
	<DispId(1745027079)> Property NACHR_ART() As String
	<DispId(1745027078)> Property NACHRICHTEN_NR() As String
	<DispId(1745027077)> Property ANTWORTART() As String
	<DispId(1745027076)> Property KONDITIONSPERRE() As String
	<DispId(1745027075)> Property RELI_TYP() As String
	<DispId(1745027074)> Property LF_NR_BIS() As String
	<DispId(1745027073)> Property Fehlernummer() As Integer
	<DispId(1745027072)> Property FehlerText() As String
	''' <summary>
	''' UserProperties has the highest DispId but sits last, so late-bound callers resolve it by
	''' DispId and early-bound callers by its position.
	''' </summary>
	<DispId(1745027084)> Property UserProperties() As OLSysIInterop90.UserPropertyCollection
End Interface
End Namespace
