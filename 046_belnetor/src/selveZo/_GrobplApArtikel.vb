' Embedded COM interface for one article row under a planning workstation. It carries a back
' reference to its GrobplAp, the article key (Artikelnummer plus AuspraegungId), a
' MengenUmrechnung for unit conversion and the row's quantities in COM Currency. It also exposes a
' nested collection of per-interval entries. The DispIds come from the type library.
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports OLSysIInterop90


Namespace selveZo
<ComImport()> _
<Guid("10D17E16-3151-4620-B66D-AE301D6444DD")> _
<TypeIdentifier()> _
Public Interface _GrobplApArtikel

#Region "Properties"
    ''' <summary>
    ''' Back reference to the owning workstation. Holding both directions keeps each COM object
    ''' reachable from the other.
    ''' </summary>
    <DispId(1745027087)> _
    ReadOnly Property Parent() As <MarshalAs(UnmanagedType.Interface)> selveZo.GrobplAp

    ''' <summary>
    ''' Together with AuspraegungId this is the pair that the article collection's MakeKey and
    ''' ItemByKey use to identify the row.
    ''' </summary>
    <DispId(1745027086)> _
    ReadOnly Property Artikelnummer() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027085)> _
    ReadOnly Property AuspraegungId() As Integer

    ''' <summary>
    ''' The converter wrapped for COM by the Interop.MengenUmrechnung class, giving unit conversions
    ''' for this article.
    ''' </summary>
    <DispId(1745027084)> _
    ReadOnly Property MengenUmrechnung() As <MarshalAs(UnmanagedType.Interface)> MengenUmrechnung

    <DispId(1745027083)> _
    ReadOnly Property ArtikelnummerMatchcode() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027082)> _
    ReadOnly Property Artikelvariante() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' Currency marshaling limits these quantities to four decimal places. A value such as 1.23456
    ''' arrives as 1.2346.
    ''' </summary>
    <DispId(1745027081)> _
    ReadOnly Property Fertigungsmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027080)> _
    ReadOnly Property Istmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027079)> _
    ReadOnly Property Restmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027078)> _
    ReadOnly Property AnzahlPaletten() As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027077)> _
    ReadOnly Property FertigungsmengeFaMengeneinheit() As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027076)> _
    ReadOnly Property GrobplApArtikelIvCollection() As <MarshalAs(UnmanagedType.Interface)> GrobplApArtikelIvCol

    ''' <summary>
    ''' A Short decimal-place count, available alongside the quantities above so callers can display
    ''' them with matching precision.
    ''' </summary>
    <DispId(1745027075)> _
    ReadOnly Property DezimalstellenLager() As Short

    <DispId(1745027074)> _
    ReadOnly Property Mengeneinheit() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027073)> _
    ReadOnly Property MengeneinheitDezimalstellen() As Short

    <DispId(1745027072)> _
    ReadOnly Property ToStringKalenderwochenFaBelege() As <MarshalAs(UnmanagedType.BStr)> String

#End Region


End Interface
End Namespace
