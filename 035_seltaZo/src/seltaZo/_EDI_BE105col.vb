' Declares the COM collection of EDI_BE105 items, with Add, indexed Remove and Item, Count, Clear
' and enumeration. Inheriting IEnumerable lets .NET code run For Each over it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop

Namespace seltaZo
<ComImport(), Guid("2C8E036A-C769-469B-895A-4F1D2AA04FF7")> 
Public Interface _EDI_BE105col
	Inherits System.Collections.IEnumerable
	<DispId(1610809345)> Sub Add(ByRef bestx As EDI_BE105)
	<DispId(1610809346)> Sub Remove(ByVal lIndex As Integer)
	<DispId(1610809347)> Function Count() As Integer
	<DispId(1745027072)> Default ReadOnly Property Item(ByVal Index As Integer) As EDI_BE105
    <DispId(1610809348)> Sub Clear()
    ''' <summary>
    ''' DispId -4 is the COM new-enum ID; the marshaler turns the returned IEnumVARIANT into an
    ''' IEnumerator.
    ''' </summary>
    <DispId(-4)> Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator

End Interface
End Namespace
