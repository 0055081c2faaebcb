' Declares the dual COM interface for a GrobplApArtikelIvFa, whose Parent returns the owning
' GrobplApArtikelIv and whose StuecklistenArtikelFa returns another object of this same type. Most
' members are read-only flags, dates and Currency quantities. Only AnzahlPaletten,
' Fertigungsmenge, ReihenfolgeNeu and IstGesperrt can be written, and Einlasten is the only
' method.
Imports System.Runtime.InteropServices

Namespace selveZo
<ComImport(), Guid("8AA6F070-23BC-441B-9890-3E1C10B8CD03"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
Public Interface _GrobplApArtikelIvFa
   ''' <summary>
   ''' DispIds count down from the first member; they must stay as declared, because late-bound COM
   ''' callers dispatch by these numbers.
   ''' </summary>
   <DispId(1745027091)> ReadOnly Property Dirty() As Boolean
   <DispId(1745027090)> ReadOnly Property FaBelID() As Integer
   <DispId(1745027089)> ReadOnly Property StuecklistenArtikelFa() As selveZo.GrobplApArtikelIvFa
   <DispId(1745027088)> ReadOnly Property Istmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
   ''' <summary>
   ''' The return type comes from the OLAbfITool90 interop assembly, which therefore must be
   ''' referenced.
   ''' </summary>
   <DispId(1745027087)> ReadOnly Property StuecklistenTyp() As OLAbfITool90.AbfStuecklistentyp
   <DispId(1745027086)> ReadOnly Property StuecklistenMenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027085)> Property AnzahlPaletten() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027084)> Property Fertigungsmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027083)> ReadOnly Property Restmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027082)> ReadOnly Property FertigungsmengeFaMengeneinheit() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027081)> ReadOnly Property IstBegonnen() As Boolean
   <DispId(1745027080)> ReadOnly Property IstBeendet() As Boolean
   <DispId(1745027079)> ReadOnly Property Sollstarttermin() As Date
   <DispId(1745027078)> ReadOnly Property IstEingelastet() As Boolean
   <DispId(1745027077)> ReadOnly Property FarbeID() As Integer
   ''' <summary>
   ''' Reihenfolge is read-only, so an order can only be set through ReihenfolgeNeu below.
   ''' </summary>
   <DispId(1745027076)> ReadOnly Property Reihenfolge() As Integer
   <DispId(1745027075)> Property ReihenfolgeNeu() As Integer
   <DispId(1745027074)> ReadOnly Property KapazitaetBenoetigt() As <MarshalAs(UnmanagedType.Currency)> Decimal
   <DispId(1745027073)> ReadOnly Property Parent() As selveZo.GrobplApArtikelIv
   <DispId(1745027072)> Property IstGesperrt() As Boolean

   <DispId(1610809364)> Sub Einlasten()
End Interface
End Namespace
