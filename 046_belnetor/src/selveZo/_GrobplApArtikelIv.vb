' Declares the dual COM interface through which managed code calls an existing COM object, either
' late-bound by DispId or through the vtable. The object reports dates, an integer week number,
' Currency quantities and FarbeID as read-only values. Memo is its only writable property. Parent
' leads up to a GrobplApArtikel, and GrobplApArtikelIvFaCollection leads down to
' GrobplApArtikelIvFa items whose own Parent returns a GrobplApArtikelIv again. The three methods
' take collection objects as arguments, so callers must already hold them.
Imports System.Runtime.InteropServices

Namespace selveZo
''' <summary>
''' With ComImport and InterfaceIsDual, the order of the members below fixes the vtable layout, so
''' reordering or inserting members would send vtable calls to the wrong slot.
''' </summary>
<ComImport(), Guid("1D4A2A37-9A20-4637-8A55-DEB7D41F1F1A"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface _GrobplApArtikelIv
   <DispId(1745027087)> ReadOnly Property Parent() As selveZo.GrobplApArtikel
   <DispId(1745027086)> ReadOnly Property intervall() As Date
   <DispId(1745027085)> ReadOnly Property intervallDauer() As selveZo.GrobplanIntervallDauer
   <DispId(1745027084)> ReadOnly Property Kalenderwoche() As Integer
   <DispId(1745027083)> ReadOnly Property KalenderwocheDatumBeginn() As Date
   <DispId(1745027082)> ReadOnly Property KalenderwocheDatumEnde() As Date
   <DispId(1745027081)> Property Memo() As String
   ''' <summary>
   ''' Currency marshalling passes the Decimal as a COM CURRENCY, a 64-bit integer scaled by 10,000,
   ''' so only four decimal places survive; the same holds for every quantity property below.
   ''' </summary>
   <DispId(1745027080)> ReadOnly Property Fertigungsmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027079)> ReadOnly Property Istmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027078)> ReadOnly Property Restmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027077)> ReadOnly Property AnzahlPaletten() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027076)> ReadOnly Property FertigungsmengeFaMengeneinheit() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027075)> ReadOnly Property FarbeID() As Integer
   <DispId(1745027074)> ReadOnly Property GrobplApArtikelIvFaCollection() As selveZo.GrobplApArtikelIvFaCol
   <DispId(1745027073)> ReadOnly Property GrobplFaVerschiebungen() As selveZo.GrobplFaVerschiebungCol
   <DispId(1745027072)> ReadOnly Property ToStringFaBelege() As String

   <DispId(1610809360)> Function GetGrobplFaVerschiebungen(ByVal FaBelID As Integer) As selveZo.GrobplFaVerschiebungCol

   ''' <summary>
   ''' The mode is passed as a plain Short, and the two collections are handed over as COM object
   ''' references.
   ''' </summary>
   <DispId(1610809361)> Sub AddNewFa(<MarshalAs(UnmanagedType.Currency)> ByVal Fertigungsmenge As Decimal, ByVal Sollstarttermin As Date, ByVal Einlasten As Boolean, ByVal nModusMengenAenderung As Short, ByVal Kalenderwochen As selveZo.GrobplanIntervallCol, ByVal GrobplApCollection As selveZo.GrobplApCol)

   <DispId(1610809362)> Sub SynchronizeFaVerschiebungen(ByVal grobplanFaVerschiebungen As selveZo.GrobplFaVerschiebungCol)
End Interface
End Namespace
