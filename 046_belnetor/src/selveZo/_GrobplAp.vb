' Embedded COM interface for one planning workstation and the totals over its articles. Most
' figures are read-only properties, indexed either by an article number or by an interval date,
' plus two capacity functions over an interval and its duration. Decimal figures travel as COM
' Currency. That type is a 64-bit fixed-point value with four decimal places, so finer fractions
' are rounded and values beyond about ±922 trillion cannot be carried. The DispIds are fixed by
' the type library and must not be renumbered.
Imports System.Runtime
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports OLSysIInterop90


Namespace selveZo
<ComImport()> _
<Guid("B6AA1710-5A68-45DE-81B6-199FDABACC8B")> _
<TypeIdentifier()> _
Public Interface _GrobplAp

#Region "Properties"
    <DispId(1745027088)> _
    ReadOnly Property arbeitsplatz() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027087)> _
    ReadOnly Property ArbeitsplatzMatchcode() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' The per-article rows, whose own quantities the ...Artikelnummer totals below are keyed
    ''' against.
    ''' </summary>
    <DispId(1745027086)> _
    ReadOnly Property GrobplApArtikelCollection() As <MarshalAs(UnmanagedType.Interface)> GrobplApArtikelCol

    ''' <summary>
    ''' A parameterised property: the article number is a BSTR argument. A VB caller writes
    ''' IstmengeGesamtArtikelnummer("x") just like a method call.
    ''' </summary>
    <DispId(1745027084)> _
    ReadOnly Property IstmengeGesamtArtikelnummer(<[In], MarshalAs(UnmanagedType.BStr)> ByVal Artikelnummer As String) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027083)> _
    ReadOnly Property RestmengeGesamtArtikelnummer(<[In], MarshalAs(UnmanagedType.BStr)> ByVal Artikelnummer As String) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027082)> _
    ReadOnly Property AnzahlPalettenGesamtArtikelnummer(<[In], MarshalAs(UnmanagedType.BStr)> ByVal Artikelnummer As String) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027081)> _
    ReadOnly Property FertigungsmengeFaMengeneinheitGesamtArtikelnummer(<[In], MarshalAs(UnmanagedType.BStr)> ByVal Artikelnummer As String) As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' <summary>
    ''' These Kalenderwoche totals are indexed by a Date rather than an article. Which dates a total
    ''' accepts is decided by the COM implementation.
    ''' </summary>
    <DispId(1745027079)> _
    ReadOnly Property FertigungsmengeGesamtKalenderwoche(<[In]> ByVal intervall As Date) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027078)> _
    ReadOnly Property IstmengeGesamtKalenderwoche(<[In]> ByVal intervall As Date) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027077)> _
    ReadOnly Property RestmengeGesamtKalenderwoche(<[In]> ByVal intervall As Date) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027076)> _
    ReadOnly Property AnzahlPalettenGesamtKalenderwoche(<[In]> ByVal intervall As Date) As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' <summary>
    ''' The only total here returned as Integer instead of Currency, and the only one that also
    ''' takes the GrobplanIntervallDauer, 0 for Kalenderwochen or 1 for Arbeitstage.
    ''' </summary>
    <DispId(1745027075)> _
    ReadOnly Property FertigungsmengeGesamtKalenderwocheFarbe(<[In]> ByVal intervall As Date, <[In]> ByVal intervallDauer As GrobplanIntervallDauer) As Integer

    ''' <summary>
    ''' Declared as dispatch methods rather than properties. Both take the same interval and
    ''' duration pair as the Integer total above.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809361)> _
    Function GetKapazitaetZeitFrei(<[In]> ByVal intervall As Date, <[In]> ByVal intervallDauer As GrobplanIntervallDauer) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809362)> _
    Function GetGesamtKapazitaet(<[In]> ByVal intervall As Date, <[In]> ByVal intervallDauer As GrobplanIntervallDauer) As <MarshalAs(UnmanagedType.Currency)> Decimal

    <DispId(1745027074)> _
    ReadOnly Property Verpackungslinie() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' This flag and AnzeigeGrundproduktion are separate Booleans, so both, either or neither can
    ''' be True.
    ''' </summary>
    <DispId(1745027073)> _
    ReadOnly Property AnzeigeGrobplan() As Boolean

    <DispId(1745027072)> _
    ReadOnly Property AnzeigeGrundproduktion() As Boolean
#End Region

End Interface
End Namespace
