' Declares the COM interface of a manager object. It exposes read-only settings: counts, Integer
' display values, a quantity kind, an interval duration and decimal places. It also exposes an
' error collection from OLSysIInterop90 and the collections that the manager holds. Its methods
' cover initialization, execution, synchronization and saving. Method DispIds run from 1610809362
' to 1610809369 in the order the methods are declared.
Imports System.Runtime.InteropServices

Namespace selveZo
    '''<summary>
    '''Exposes the belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.selveZo.GrobplManager interface.
    '''</summary>
    <ComImport>
    <Guid("9B64D894-60FB-4530-ACDA-1E81F9E0CB80")>
    Public Interface _GrobplManager

        ''' <summary>
        ''' This is the only property on the interface with a setter, so callers can change it
        ''' between calls to the other methods.
        ''' </summary>
        <DispId(1745027089)>
        Property UseGrobplanCollection4BestellDispo As Boolean

        ''' <summary>
        ''' The error collection type comes from the OLSysIInterop90 interop library, not from this
        ''' namespace.
        ''' </summary>
        <DispId(1745027088)>
        ReadOnly Property Errors As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.ErrorCollection

        <DispId(1745027087)>
        ReadOnly Property AnzahlIntervalleVorschau As Short

        <DispId(1745027086)>
        ReadOnly Property GrobplanIntervalle As <MarshalAs(UnmanagedType.Interface)> GrobplanIntervallCol

        ''' <summary>
        ''' Each display property returns a plain Integer, and the interface gives no encoding for
        ''' it.
        ''' </summary>
        <DispId(1745027085)>
        ReadOnly Property FarblDarstellungFaBegonnen As Integer

        <DispId(1745027084)>
        ReadOnly Property FarblDarstellungFaBeendet As Integer

        <DispId(1745027083)>
        ReadOnly Property FarblDarstellungFaNichtEingelastet As Integer

        <DispId(1745027082)>
        ReadOnly Property FarblDarstellungFaNeu As Integer

        <DispId(1745027081)>
        ReadOnly Property FarblDarstellungKalenderwocheMemo As Integer

        <DispId(1745027080)>
        ReadOnly Property FarblDarstellungKalenderwocheSumme As Integer

        <DispId(1745027079)>
        ReadOnly Property FarblDarstellungArbeitsplatzgruppeSumme As Integer

        <DispId(1745027078)>
        ReadOnly Property Mengenart As GrobplanMengenart

        <DispId(1745027077)>
        ReadOnly Property ArtikelgruppenGrundproduktion As <MarshalAs(UnmanagedType.BStr)> String

        <DispId(1745027076)>
        ReadOnly Property MengeneinheitDezimalstellen As Short

        <DispId(1745027075)>
        ReadOnly Property grobplanApCollection() As <MarshalAs(UnmanagedType.Interface)> GrobplApCol

        ''' <summary>
        ''' Both collection properties return interface pointers. The second one is typed as
        ''' GrobplIvGrundprodCol.
        ''' </summary>
        <DispId(1745027074)>
        ReadOnly Property grobplanIvGrundproduktionCollection() As <MarshalAs(UnmanagedType.Interface)> GrobplIvGrundprodCol

        <DispId(1745027073)>
        ReadOnly Property AnzahlWerktage As Short

        <DispId(1745027072)>
        ReadOnly Property intervallDauer As GrobplanIntervallDauer

        ''' <summary>
        ''' Both Mandant-based initializers take the same OLSysIInterop90.Mandant type. One of them
        ''' starts from an Integer, the other from a DateTime.
        ''' </summary>
        <DispId(1610809362)>
        Sub InitializeKalenderwochen(<[In], MarshalAs(UnmanagedType.Interface)> ByVal man As OLSysIInterop90.Mandant, <[In]> ByVal kalenderwocheStart As Integer)

        <DispId(1610809363)>
        Sub InitializeArbeitstage(<[In], MarshalAs(UnmanagedType.Interface)> ByVal man As OLSysIInterop90.Mandant, <[In]> ByVal datumStart As DateTime)

        ''' <summary>
        ''' These two initializers take no arguments and return nothing.
        ''' </summary>
        <DispId(1610809364)>
        Sub InitializeGrobplanCollection()

        <DispId(1610809365)>
        Sub InitializeGrundproduktion()

        <DispId(1610809366)>
        Sub Execute()

        ''' <summary>
        ''' The caller passes in a collection of type GrobplFaVerschiebungCol, and nothing is
        ''' returned.
        ''' </summary>
        <DispId(1610809367)>
        Sub SynchronizeFaVerschiebungen(<[In], MarshalAs(UnmanagedType.Interface)> ByVal grobplanFaVerschiebungen As GrobplFaVerschiebungCol)

        <DispId(1610809368)>
        Sub SaveGrundproduktion()

        ''' <summary>
        ''' The interval is passed as a DateTime, the same type as the intervall property on the
        ''' item interface.
        ''' </summary>
        <DispId(1610809369)>
        Sub SaveReihenfolge(<[In]> ByVal intervall As DateTime)

    End Interface
End Namespace
