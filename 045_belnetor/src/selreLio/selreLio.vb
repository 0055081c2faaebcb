' Declares COM interop interfaces over an external type library for two EDI record types, IL240
' and IL300, each paired with a collection interface. Callers fill or read a record's properties,
' add it to the matching collection, then walk that collection by index through Count and Item or
' through the enumerator from NewEnum. Each record also exposes a UserProperties collection from
' the imported OLSysIInterop90 library.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports OLSysIInterop90

Namespace selreLio

''' <summary>
''' The GUID must stay identical to the type library's.
''' </summary>
<ComImport(), Guid("35BC2B6F-3EE1-466B-A0C1-5F2455ED0CF9")>
Public Interface _EDI_IL240
	''' <summary>
	''' Without an InterfaceType attribute these imports are dual, so members bind by vtable slot in
	''' declaration order, and reordering or inserting members breaks calls even when every DispId
	''' is kept.
	''' </summary>
	<DispId(1610809358)> Sub Clear()
	<DispId(1745027085)> Property IL_Belegezaehler() As Short
	<DispId(1745027084)> Property IL_VERSION() As String
	<DispId(1745027083)> Property IL_Liefertermin() As String
	<DispId(1745027082)> Property IL_LieferanschriftName1() As String
	<DispId(1745027081)> Property IL_LieferanschriftName2() As String
	<DispId(1745027080)> Property IL_LieferanschriftName3() As String
	<DispId(1745027079)> Property IL_LieferanschriftStrasse1() As String
	<DispId(1745027078)> Property IL_LieferanschriftStrasse2() As String
	<DispId(1745027077)> Property IL_LieferanschriftStrasse3() As String
	<DispId(1745027076)> Property IL_LieferanschriftOrt() As String
	<DispId(1745027075)> Property IL_LieferanschriftPlz() As String
	<DispId(1745027074)> Property IL_LieferanschriftLand() As String
	<DispId(1745027073)> Property IL_Fehlernummer() As Integer
	<DispId(1745027072)> Property IL_Fehlertext() As String
	<DispId(1745027088)> Property UserProperties() As UserPropertyCollection
End Interface


<ComImport(), Guid("C2CFB99A-C7B5-409E-9AF5-8A9BE65F0A29")>
Public Interface _EDI_IL240Col
	''' <summary>
	''' Add takes the record ByRef to match the type library signature, and switching to ByVal
	''' changes how the parameter is marshaled.
	''' </summary>
	<DispId(1610809345)> Sub Add(ByRef ILx As EDI_IL240)
	<DispId(1610809346)> Sub Remove(ByVal lIndex As Integer)
	<DispId(1610809347)> Function Count() As Integer
	''' <summary>
	''' Default lets callers write col(i) instead of col.Item(i), and the index base is decided by
	''' the COM server.
	''' </summary>
	<DispId(1745027072)> Default ReadOnly Property Item(ByVal Index As Integer) As EDI_IL240
	<DispId(1610809348)> Sub Clear()
	''' <summary>
	''' MarshalAs IUnknown returns the raw enumerator object rather than a dispatch wrapper.
	''' </summary>
	<DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
End Interface


<ComImport(), Guid("02739B77-AA9D-4882-A0C7-FC14460019D7")>
Public Interface _EDI_IL300
	<DispId(1610809351)> Sub Clear()
	<DispId(1745027078)> Property IL_Belegezaehler() As Short
	<DispId(1745027077)> Property IL_VERSION() As String
	<DispId(1745027076)> Property IL_Bruttogewicht() As Double
	<DispId(1745027075)> Property IL_BruttogewichtEinheit() As String
	<DispId(1745027074)> Property IL_AnzahlPositionen() As Integer
	<DispId(1745027073)> Property IL_Fehlernummer() As Integer
	<DispId(1745027072)> Property IL_Fehlertext() As String
	<DispId(1745027081)> Property UserProperties() As UserPropertyCollection
End Interface


''' <summary>
''' Mirrors _EDI_IL240Col member for member, with IL300 records in place of IL240.
''' </summary>
<ComImport(), Guid("2905FFC3-8FFD-4744-9D8C-5D47B3424839")>
Public Interface _EDI_IL300Col
	<DispId(1610809345)> Sub Add(ByRef ILx As EDI_IL300)
	<DispId(1610809346)> Sub Remove(ByVal lIndex As Integer)
	<DispId(1610809347)> Function Count() As Integer
	<DispId(1745027072)> Default ReadOnly Property Item(ByVal Index As Integer) As EDI_IL300
	<DispId(1610809348)> Sub Clear()
	<DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
End Interface


End Namespace
