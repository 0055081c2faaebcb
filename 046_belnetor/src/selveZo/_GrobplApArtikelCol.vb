' Embedded COM interface for a collection of article rows. Rows can be reached by index, by
' article number plus AuspraegungId through a key built by MakeKey, or by enumeration. The
' collection also adds, removes and clears rows and reports Count.
Imports System.Runtime
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports OLSysIInterop90

Namespace selveZo
<ComImport()> _
<Guid("57740EAE-F2DD-45B0-8592-0B8737177E68")> _
<TypeIdentifier()> _
Public Interface _GrobplApArtikelCol
    Inherits System.Collections.IEnumerable

#Region "Indexer"
    ''' <summary>
    ''' DispId 0 is the COM default member, so late-bound callers can write col(i) without naming
    ''' Item.
    ''' </summary>
    <DispId(0)> _
    Default ReadOnly Property Item(<[In]> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> GrobplApArtikel

    ''' <summary>
    ''' Looks a row up by the same two values that MakeKey combines into its string key.
    ''' </summary>
    <DispId(1745027073)> _
    ReadOnly Property ItemByKey(<[In], MarshalAs(UnmanagedType.BStr)> ByVal sArtikelnummer As String, <[In]> ByVal lAuspraegungId As Integer) As <MarshalAs(UnmanagedType.Interface)> GrobplApArtikel
#End Region

#Region "Methods"
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809346)> _
    Function MakeKey(<[In], MarshalAs(UnmanagedType.BStr)> ByVal sArtikelnummer As String, <[In]> ByVal lAuspraegungId As Integer) As <MarshalAs(UnmanagedType.BStr)> String

    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809347)> _
    Sub Add(<[In], MarshalAs(UnmanagedType.Interface)> _
     ByVal oItem As GrobplApArtikel)

    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809348)> _
    Sub Clear()

    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809349)> _
    Sub Remove(<[In]> ByVal lIndex As Integer)
#End Region

#Region "Properties"
    <DispId(1745027072)> _
    ReadOnly Property Count() As Integer
#End Region

#Region "Enumerator"
    ''' <summary>
    ''' DispId -4 marks the COM enumerator. The custom marshaler turns the returned IEnumVARIANT
    ''' into an IEnumerator so For Each works from .NET. Shadows is needed because IEnumerable
    ''' already declares GetEnumerator.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(-4)> _
    Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> IEnumerator
#End Region

End Interface
End Namespace
