' Declares the dual COM collection of GrobplApArtikelIv items, reachable by integer position or by
' a Date key, with Add, Clear, Remove by index and Count.
Imports System.Runtime.InteropServices

Namespace selveZo
<ComImport(), Guid("3A03B3B1-8FD0-4400-8EAB-1EFB200F15E7"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface _GrobplApArtikelIvCol
   Inherits System.Collections.IEnumerable
   ''' <summary>
   ''' DispId 0 makes Item the default member, so COM clients can index the collection without
   ''' naming Item.
   ''' </summary>
   <DispId(0)> Default ReadOnly Property Item(ByVal Index As Integer) As selveZo.GrobplApArtikelIv
   <DispId(1745027073)> ReadOnly Property ItemByKey(ByVal key As Date) As selveZo.GrobplApArtikelIv
   <DispId(1610809346)> Sub Add(ByVal oItem As selveZo.GrobplApArtikelIv)
   <DispId(1610809347)> Sub Clear()
   <DispId(1610809348)> Sub Remove(ByVal lIndex As Integer)
   <DispId(1745027072)> ReadOnly Property Count() As Integer
   ''' <summary>
   ''' DispId -4 marks the COM enumerator; the custom marshaler exposes it as IEnumVARIANT, and
   ''' Shadows replaces the inherited IEnumerable signature.
   ''' </summary>
   <DispId(-4)> Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator
End Interface
End Namespace
