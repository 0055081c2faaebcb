Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>COM wrapper of an article made on a work station in the rough plan.</summary>
    <ProgId("selveZo.GrobplApArtikel")>
    <ComDefaultInterface(GetType(_GrobplApArtikel))>
    <Guid("8c3f1a72-4e6b-4d29-b5a1-7f2e9c0d6b13")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanApArtikel
        Implements GrobplApArtikel

        ''' <summary>
        ''' The wrapped entity, the only state this class has.
        ''' </summary>
        Private ReadOnly _realObject As Entity.Grobplan.GrobplanApArtikel

        ''' <summary>
        ''' The only constructor takes an existing entity, so instances come from code that already
        ''' holds one, such as the interval's Parent or the collection's ItemByKey.
        ''' </summary>
        Public Sub New(realObject As Entity.Grobplan.GrobplanApArtikel)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Entity.Grobplan.GrobplanApArtikel
            Return _realObject
        End Function

        ReadOnly Property Parent As GrobplAp Implements _GrobplApArtikel.Parent
            Get
                ' Each read builds a new GrobplanAp wrapper, so comparing two Parent results by
                ' reference fails even when both wrap the same work station.
                Return New GrobplanAp(_realObject.Parent)
            End Get
        End Property
        ReadOnly Property Artikelnummer As String Implements _GrobplApArtikel.Artikelnummer
            Get
                Return _realObject.Artikelnummer
            End Get
        End Property
        ReadOnly Property AuspraegungId As Integer Implements _GrobplApArtikel.AuspraegungId
            Get
                Return _realObject.AuspraegungId
            End Get
        End Property
        ReadOnly Property MengenUmrechnung As selveZo.MengenUmrechnung Implements _GrobplApArtikel.MengenUmrechnung
            Get
                ' Wraps the entity's conversion in a new Interop.MengenUmrechnung; the Interop
                ' prefix keeps the class apart from the selveZo interface of the same name that is
                ' the return type.
                Return New Interop.MengenUmrechnung(_realObject.MengenUmrechnung)
            End Get
        End Property
        ReadOnly Property ArtikelnummerMatchcode As String Implements _GrobplApArtikel.ArtikelnummerMatchcode
            Get
                Return _realObject.ArtikelnummerMatchcode
            End Get
        End Property
        ReadOnly Property Artikelvariante As String Implements _GrobplApArtikel.Artikelvariante
            Get
                Return _realObject.Artikelvariante
            End Get
        End Property
        ReadOnly Property Fertigungsmenge As Decimal Implements _GrobplApArtikel.Fertigungsmenge
            Get
                Return _realObject.Fertigungsmenge
            End Get
        End Property
        ReadOnly Property Istmenge As Decimal Implements _GrobplApArtikel.Istmenge
            Get
                Return _realObject.Istmenge
            End Get
        End Property
        ReadOnly Property Restmenge As Decimal Implements _GrobplApArtikel.Restmenge
            Get
                Return _realObject.Restmenge
            End Get
        End Property
        ReadOnly Property AnzahlPaletten As Decimal Implements _GrobplApArtikel.AnzahlPaletten
            Get
                Return _realObject.AnzahlPaletten
            End Get
        End Property
        ReadOnly Property FertigungsmengeFaMengeneinheit As Decimal Implements _GrobplApArtikel.FertigungsmengeFaMengeneinheit
            Get
                Return _realObject.FertigungsmengeFaMengeneinheit
            End Get
        End Property
        ReadOnly Property GrobplApArtikelIvCollection As GrobplApArtikelIvCol Implements _GrobplApArtikel.GrobplApArtikelIvCollection
            Get
                ' The entity names this collection GrobplanApArtikelIntervallCollection; each read
                ' wraps it in a new GrobplanApArtikelIvCollection.
                Return New GrobplanApArtikelIvCollection(_realObject.GrobplanApArtikelIntervallCollection)
            End Get
        End Property
        ReadOnly Property DezimalstellenLager As Short Implements _GrobplApArtikel.DezimalstellenLager
            Get
                Return _realObject.DezimalstellenLager
            End Get
        End Property
        ReadOnly Property Mengeneinheit As String Implements _GrobplApArtikel.Mengeneinheit
            Get
                Return _realObject.Mengeneinheit
            End Get
        End Property
        ReadOnly Property MengeneinheitDezimalstellen As Short Implements _GrobplApArtikel.MengeneinheitDezimalstellen
            Get
                Return _realObject.MengeneinheitDezimalstellen
            End Get
        End Property
        ReadOnly Property ToStringKalenderwochenFaBelege As String Implements _GrobplApArtikel.ToStringKalenderwochenFaBelege
            Get
                Return _realObject.ToStringKalenderwochenFaBelege
            End Get
        End Property
    End Class

    ''' <summary>COM wrapper of the articles of a work station.</summary>
    <ProgId("selveZo.GrobplApArtikelCol")>
    <ComDefaultInterface(GetType(_GrobplApArtikelCol))>
    <Guid("2b7e4d90-1c5f-4a83-9e62-d4a0f3b8c715")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanApArtikelCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanApArtikel, Entity.Grobplan.GrobplanApArtikel)
        Implements GrobplApArtikelCol

        ''' <summary>
        ''' The entity collection. Add, Clear, Remove and Count call it directly, while the base
        ''' VBCollectionBase reaches it through the three protected overrides at the end of the
        ''' class.
        ''' </summary>
        Private ReadOnly _realObject As Entity.Grobplan.GrobplanApArtikelCollection

        Public Sub New(realObject As Entity.Grobplan.GrobplanApArtikelCollection)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Entity.Grobplan.GrobplanApArtikelCollection
            Return _realObject
        End Function

        Default Public Overloads ReadOnly Property Item(Index As Integer) As GrobplApArtikel Implements _GrobplApArtikelCol.Item
            Get
                ' Overloads hides the base Item to give the COM interface's return type, but the
                ' lookup itself is still done by the base class.
                Return MyBase.Item(Index)
            End Get
        End Property
        ReadOnly Property ItemByKey(sArtikelnummer As String, lAuspraegungId As Integer) As GrobplApArtikel Implements _GrobplApArtikelCol.ItemByKey
            Get
                ' Returns Nothing when no article matches the number and AuspraegungId pair,
                ' instead of raising an error; otherwise it returns a new wrapper on each call.
                Sagede.Core.Tools.COMInteropHelper.HandleString(sArtikelnummer)
                Dim realArtikel = _realObject.ItemByKey(sArtikelnummer, lAuspraegungId)
                Return If(realArtikel Is Nothing, Nothing, New GrobplanApArtikel(realArtikel))
            End Get
        End Property
        Function MakeKey(sArtikelnummer As String, lAuspraegungId As Integer) As String Implements _GrobplApArtikelCol.MakeKey
            ' Uses the entity collection's key builder, the same one GetRealItem uses, so keys
            ' made here match the base class's key lookups.
            Return Entity.Grobplan.GrobplanApArtikelCollection.MakeKey(sArtikelnummer, lAuspraegungId)
        End Function
        Overloads Sub Add(oItem As GrobplApArtikel) Implements _GrobplApArtikelCol.Add
            ' oItem must be this assembly's GrobplanApArtikel; CType raises InvalidCastException
            ' for other implementations, and Nothing fails at GetRealObject.
            _realObject.Add(CType(oItem, GrobplanApArtikel).GetRealObject)
        End Sub
        Overloads Sub Clear() Implements _GrobplApArtikelCol.Clear
            _realObject.Clear()
        End Sub
        Overloads Sub Remove(lIndex As Integer) Implements _GrobplApArtikelCol.Remove
            ' The index reaches RemoveAt unchanged, so it follows that list's own numbering.
            _realObject.RemoveAt(lIndex)
        End Sub
        ReadOnly Property Count As Integer Implements _GrobplApArtikelCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property
        ''' <summary>
        ''' The public GetEnumerator serves the COM interface and the private GetEnumerator2
        ''' satisfies IEnumerable; both return the base enumerator, so enumeration behaves the same
        ''' whichever way it is reached.
        ''' </summary>
        Public Overrides Function GetEnumerator() As IEnumerator Implements _GrobplApArtikelCol.GetEnumerator
            Return MyBase.GetEnumerator()
        End Function
        Private Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
            Return MyBase.GetEnumerator()
        End Function
        Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
            Get
                Return _realObject.GetEnumerator()
            End Get
        End Property
        Protected Overrides ReadOnly Property GetRealItem(key As String) As Entity.Grobplan.GrobplanApArtikel
            Get
                ' Scans the list in order and rebuilds each article's key with MakeKey. The first
                ' match wins if two articles share a key, and Nothing comes back when none
                ' matches, as with an empty list.
                Return _realObject.FirstOrDefault(Function(a) Entity.Grobplan.GrobplanApArtikelCollection.MakeKey(a.Artikelnummer, a.AuspraegungId) = key)
            End Get
        End Property
        Protected Overrides ReadOnly Property GetRealList As IList(Of Entity.Grobplan.GrobplanApArtikel)
            Get
                ' Hands the base class the entity collection itself, so changes made through the
                ' base go straight to the entity.
                Return _realObject
            End Get
        End Property
    End Class

End Namespace
