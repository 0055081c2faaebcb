' Declares the dual COM collection of GrobplApArtikelIvFa items, reachable by integer position or
' by a String key, with Add, Clear, Remove by index and Count.
Imports System.Runtime.InteropServices

Namespace selveZo
<ComImport(), Guid("B306F16C-C4E2-4B1B-88F1-F22E4BA2E256"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface _GrobplApArtikelIvFaCol
   Inherits System.Collections.IEnumerable
   <DispId(0)> Default ReadOnly Property Item(ByVal Index As Integer) As selveZo.GrobplApArtikelIvFa
   ''' <summary>
   ''' The key here is a String, unlike the Date key of the GrobplApArtikelIv collection.
   ''' </summary>
   <DispId(1745027073)> ReadOnly Property ItemByKey(ByVal key As String) As selveZo.GrobplApArtikelIvFa
   <DispId(1610809346)> Sub Add(ByVal oItem As selveZo.GrobplApArtikelIvFa)
   <DispId(1610809347)> Sub Clear()
   <DispId(1610809348)> Sub Remove(ByVal lIndex As Integer)
   <DispId(1745027072)> ReadOnly Property Count() As Integer
   ''' <summary>
   ''' DispId -4 with the enumerator marshaler lets COM clients use For Each over this collection
   ''' through IEnumVARIANT.
   ''' </summary>
   <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator
End Interface
End Namespace
