Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>
    ''' COM wrapper of a work station in the rough plan: its articles, totals per article and interval,
    ''' and its capacity.
    ''' </summary>
    <ProgId("selveZo.GrobplAp")>
    <ComDefaultInterface(GetType(_GrobplAp))>
    <Guid("5e2a8c41-7d93-4b1f-a6e0-3c9d1b7f4a28")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanAp
        Implements GrobplAp

        ''' <summary>
        ''' The wrapped entity; every member of this class reads it or calls it directly and keeps
        ''' no other state.
        ''' </summary>
        Private ReadOnly _realObject As Entity.Grobplan.GrobplanAp

        ''' <summary>
        ''' Parameterless constructor with a new empty entity, as COM creation by ProgId requires.
        ''' </summary>
        Public Sub New()
            _realObject = New Entity.Grobplan.GrobplanAp()
        End Sub

        ''' <summary>
        ''' Stores the given entity itself, so everything read through this wrapper is that entity's
        ''' live state; GrobplanApArtikel.Parent builds wrappers this way.
        ''' </summary>
        Public Sub New(realObject As Entity.Grobplan.GrobplanAp)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Entity.Grobplan.GrobplanAp
            Return _realObject
        End Function

        ReadOnly Property arbeitsplatz As String Implements _GrobplAp.arbeitsplatz
            Get
                Return _realObject.Arbeitsplatz
            End Get
        End Property

        ReadOnly Property ArbeitsplatzMatchcode As String Implements _GrobplAp.ArbeitsplatzMatchcode
            Get
                Return _realObject.ArbeitsplatzMatchcode
            End Get
        End Property

        ReadOnly Property GrobplApArtikelCollection As GrobplApArtikelCol Implements _GrobplAp.GrobplApArtikelCollection
            Get
                ' Each read builds a new collection wrapper over the entity's collection, so two
                ' reads give two different wrapper objects.
                Return New GrobplanApArtikelCollection(_realObject.GrobplanApArtikelCollection)
            End Get
        End Property

        ReadOnly Property IstmengeGesamtArtikelnummer(Artikelnummer As String) As Decimal Implements _GrobplAp.IstmengeGesamtArtikelnummer
            Get
                ' The article totals pass the article number through COMInteropHelper.HandleString
                ' first and then return the entity's figure for that article.
                Sagede.Core.Tools.COMInteropHelper.HandleString(Artikelnummer)
                Return _realObject.IstmengeGesamtArtikelnummer(Artikelnummer)
            End Get
        End Property

        ReadOnly Property RestmengeGesamtArtikelnummer(Artikelnummer As String) As Decimal Implements _GrobplAp.RestmengeGesamtArtikelnummer
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(Artikelnummer)
                Return _realObject.RestmengeGesamtArtikelnummer(Artikelnummer)
            End Get
        End Property

        ReadOnly Property AnzahlPalettenGesamtArtikelnummer(Artikelnummer As String) As Decimal Implements _GrobplAp.AnzahlPalettenGesamtArtikelnummer
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(Artikelnummer)
                Return _realObject.AnzahlPalettenGesamtArtikelnummer(Artikelnummer)
            End Get
        End Property

        ReadOnly Property FertigungsmengeFaMengeneinheitGesamtArtikelnummer(Artikelnummer As String) As Decimal Implements _GrobplAp.FertigungsmengeFaMengeneinheitGesamtArtikelnummer
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(Artikelnummer)
                Return _realObject.FertigungsmengeFaMengeneinheitGesamtArtikelnummer(Artikelnummer)
            End Get
        End Property

        ReadOnly Property FertigungsmengeGesamtKalenderwoche(intervall As Date) As Decimal Implements _GrobplAp.FertigungsmengeGesamtKalenderwoche
            Get
                ' The interval totals are keyed only by the interval's Date; unlike the members
                ' taking GrobplanIntervallDauer below, no duration is passed.
                Return _realObject.FertigungsmengeGesamtKalenderwoche(intervall)
            End Get
        End Property

        ReadOnly Property IstmengeGesamtKalenderwoche(intervall As Date) As Decimal Implements _GrobplAp.IstmengeGesamtKalenderwoche
            Get
                Return _realObject.IstmengeGesamtKalenderwoche(intervall)
            End Get
        End Property

        ReadOnly Property RestmengeGesamtKalenderwoche(intervall As Date) As Decimal Implements _GrobplAp.RestmengeGesamtKalenderwoche
            Get
                Return _realObject.RestmengeGesamtKalenderwoche(intervall)
            End Get
        End Property

        ReadOnly Property AnzahlPalettenGesamtKalenderwoche(intervall As Date) As Decimal Implements _GrobplAp.AnzahlPalettenGesamtKalenderwoche
            Get
                Return _realObject.AnzahlPalettenGesamtKalenderwoche(intervall)
            End Get
        End Property

        ReadOnly Property FertigungsmengeGesamtKalenderwocheFarbe(intervall As Date, intervallDauer As GrobplanIntervallDauer) As Integer Implements _GrobplAp.FertigungsmengeGesamtKalenderwocheFarbe
            Get
                ' Needs both the interval start and its GrobplanIntervallDauer, which the entity
                ' receives unchanged; the result is an Integer, not a Decimal like the totals.
                Return _realObject.FertigungsmengeGesamtKalenderwocheFarbe(intervall, intervallDauer)
            End Get
        End Property

        Function GetKapazitaetZeitFrei(intervall As Date, intervallDauer As GrobplanIntervallDauer) As Decimal Implements _GrobplAp.GetKapazitaetZeitFrei
            ' Both capacity functions pass the interval and duration straight to the entity, so
            ' the caller supplies the duration, for example from BasicFunctions.GetIntervallDauer.
            Return _realObject.GetKapazitaetZeitFrei(intervall, intervallDauer)
        End Function

        Function GetGesamtKapazitaet(intervall As Date, intervallDauer As GrobplanIntervallDauer) As Decimal Implements _GrobplAp.GetGesamtKapazitaet
            Return _realObject.GetGesamtKapazitaet(intervall, intervallDauer)
        End Function

        ReadOnly Property Verpackungslinie As String Implements _GrobplAp.Verpackungslinie
            Get
                Return _realObject.Verpackungslinie
            End Get
        End Property

        ''' <summary>
        ''' These flags are read-only through COM; the interface offers no way to change them.
        ''' </summary>
        ReadOnly Property AnzeigeGrobplan As Boolean Implements _GrobplAp.AnzeigeGrobplan
            Get
                Return _realObject.AnzeigeGrobplan
            End Get
        End Property

        ReadOnly Property AnzeigeGrundproduktion As Boolean Implements _GrobplAp.AnzeigeGrundproduktion
            Get
                Return _realObject.AnzeigeGrundproduktion
            End Get
        End Property
    End Class

End Namespace
