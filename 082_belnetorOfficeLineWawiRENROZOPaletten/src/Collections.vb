' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: the lists of the pallet object model. Items
' are found by position or by key (the key given when added, else the natural key).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' Looks up items by a key that each derived list supplies through Schluessel. Keys are
    ''' compared ordinally and ignoring case, so "abc" and "ABC" find the same item. Adding items
    ''' never checks keys, so several items may share one key.
    ''' </summary>
    Public MustInherit Class SchluesselListe(Of T)
        Inherits List(Of T)

        ''' <summary>
        ''' Gives the lookup key of one item. Contains, the key indexer and Remove(key) all compare
        ''' against this value.
        ''' </summary>
        Protected MustOverride Function Schluessel(item As T) As String

        Public Overloads Function Contains(key As String) As Boolean
            Return Me.Any(Function(i) String.Equals(Schluessel(i), key, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Returns the first item whose key matches, or Nothing when none does; it never throws for
        ''' an unknown key.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(key As String) As T
            Get
                Return Me.FirstOrDefault(Function(i) String.Equals(Schluessel(i), key, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        ''' <summary>
        ''' Removes every item with the key, not just the first, because duplicate keys are
        ''' possible.
        ''' </summary>
        Public Overloads Sub Remove(key As String)
            RemoveAll(Function(i) String.Equals(Schluessel(i), key, StringComparison.OrdinalIgnoreCase))
        End Sub
    End Class

    Public Class PalettenCollection
        Inherits SchluesselListe(Of IPalette)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A Nothing errors argument is replaced with a fresh ApplicationStateInfo, so Errors is
        ''' never Nothing.
        ''' </summary>
        Public Sub New(mandant As Mandant, behavior As BehaviorConfiguration, errors As ApplicationStateInfo)
            Me.Mandant = mandant
            Me.Behavior = behavior
            Me.Errors = If(errors, New ApplicationStateInfo())
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property Behavior As BehaviorConfiguration
        Public ReadOnly Property Errors As ApplicationStateInfo = New ApplicationStateInfo()

        ''' <summary>
        ''' The CollectionKey wins whenever it is not Nothing, even when it is an empty string.
        ''' Otherwise the key is NVE and year joined by a slash; for example, NVE "X" with Belegjahr
        ''' 24 gives "X/24".
        ''' </summary>
        Protected Overrides Function Schluessel(item As IPalette) As String
            Return If(item.CollectionKey, item.Versandeinheit & "/" & item.Belegjahr)
        End Function

        ''' <summary>
        ''' Yields only the items that are Palette instances. Other IPalette implementations are
        ''' skipped by every member built on this.
        ''' </summary>
        Public ReadOnly Property Paletten As IEnumerable(Of Palette)
            Get
                Return Me.OfType(Of Palette)()
            End Get
        End Property

        ''' <summary>The load carrier of the pallets when all share one, else "".</summary>
        Public ReadOnly Property Ladungstraeger As String
            Get
                ' Pallets without a carrier are ignored. If two pallets carry "A" and one carries
                ' "B", there are two distinct marks, so the result is "".
                Dim kz = Paletten.Where(Function(p) p.Ladungstraeger IsNot Nothing).Select(Function(p) p.Ladungstraeger.Kennzeichen).Distinct().ToList()
                Return If(kz.Count = 1, kz(0), "")
            End Get
        End Property

        ''' <summary>Loading metres of all pallets' carriers.</summary>
        Public ReadOnly Property LadungstraegerLaenge As Decimal
            Get
                Return Paletten.Where(Function(p) p.Ladungstraeger IsNot Nothing).Sum(Function(p) p.Ladungstraeger.Lademeter)
            End Get
        End Property

        ''' <summary>The carriers of all pallets, summed per carrier when summieren is set.</summary>
        Public Function GetLadungstraegerCollection(summieren As Boolean) As LadungstraegerCollection
            ' Gathers each pallet's carrier and its layer separators. With summieren, an entry
            ' matching on both Kennzeichen and Typ takes the added Anzahl. For example, two
            ' pallets that each have carrier "A" with Anzahl 1 give one entry with Anzahl 2.
            ' Without summieren, each carrier gets its own entry.
            Dim col As New LadungstraegerCollection()
            For Each p In Paletten
                Dim lts As New List(Of Ladungstraeger)
                If p.Ladungstraeger IsNot Nothing Then lts.Add(p.Ladungstraeger)
                If p.Lagentrenner IsNot Nothing Then lts.AddRange(p.Lagentrenner)
                For Each lt In lts
                    Dim vorhanden = If(summieren, col.FirstOrDefault(Function(x) x.Kennzeichen = lt.Kennzeichen AndAlso x.Typ = lt.Typ), Nothing)
                    If vorhanden Is Nothing Then col.Add(lt.Clone()) Else vorhanden.Anzahl += lt.Anzahl
                Next
            Next
            Return col
        End Function

        Public Sub SortBy(sortOrder1 As Integer, desc As Boolean, sortOrder2 As Integer, desc2 As Boolean)
            ' Builds the sort key for one criterion: 1 sorts by production date, 2 by bin ID, and
            ' any other value by NVE. Items that are not Palette instances get Date.MinValue or 0,
            ' so they come first in ascending order.
            Dim key = Function(p As IPalette, s As Integer) As IComparable
                          Dim pal = TryCast(p, Palette)
                          Select Case s
                              Case 1 : Return If(pal Is Nothing, Date.MinValue, pal.Herstellungsdatum)
                              Case 2 : Return If(pal Is Nothing, 0, pal.LagerplatzID)
                              Case Else : Return p.Versandeinheit
                          End Select
                      End Function
            Dim sorted = If(desc, Me.OrderByDescending(Function(p) key(p, sortOrder1)), Me.OrderBy(Function(p) key(p, sortOrder1)))
            sorted = If(desc2, sorted.ThenByDescending(Function(p) key(p, sortOrder2)), sorted.ThenBy(Function(p) key(p, sortOrder2)))
            ' The LINQ query is lazy over this list itself. It must be turned into a list before
            ' Clear; otherwise clearing would empty its source.
            Dim list = sorted.ToList()
            Clear()
            AddRange(list)
        End Sub

        ''' <summary>
        ''' The copy shares Mandant, Behavior and Errors and holds the same items, so changing an
        ''' item is seen through both lists.
        ''' </summary>
        Public Function Clone() As PalettenCollection
            Dim c As New PalettenCollection(Mandant, Behavior, Errors)
            c.AddRange(Me)
            Return c
        End Function

        ''' <summary>
        ''' Flattens the references of every line of every pallet into one list. The sort order is
        ''' applied once, to the whole list, not per pallet.
        ''' </summary>
        Public Function ToPalPosReferenceCollection(sort As Integer) As PalettePosReferenceCollection
            Dim col As New PalettePosReferenceCollection()
            For Each p In Paletten
                For Each pos As PalettePosition In p.Positionen
                    col.AddRange(pos.ToPalPosReferenceCollection(0))
                Next
            Next
            col.Sort(sort)
            Return col
        End Function
    End Class

    Public Class PalettePositionenCollection
        Inherits SchluesselListe(Of IPalettePosition)

        ''' <summary>
        ''' Falls back to the StID as text when no CollectionKey is set.
        ''' </summary>
        Protected Overrides Function Schluessel(item As IPalettePosition) As String
            Return If(item.CollectionKey, CStr(item.StID))
        End Function

        ''' <summary>
        ''' This overload yields only PalettePosition items. It is used when the variable is typed
        ''' as this class; through the base List, the non-generic interface or an IEnumerable(Of
        ''' IPalettePosition), enumeration returns all items.
        ''' </summary>
        Public Overloads Function GetEnumerator() As IEnumerator(Of PalettePosition)
            Return Me.OfType(Of PalettePosition)().GetEnumerator()
        End Function
    End Class

    Public Class PaletteDruckCollection
        Inherits SchluesselListe(Of IPaletteDruck)

        Protected Overrides Function Schluessel(item As IPaletteDruck) As String
            Return If(item.CollectionKey, item.Versandeinheit & "/" & item.Belegjahr)
        End Function

        ''' <summary>One print run for all when every request uses the same report and printer.</summary>
        Public Function ContinuousPrintingPossible() As Boolean
            ' Compares the report and printer pairs of the PaletteDruck items. An empty list, or
            ' one with a single distinct pair, gives True.
            Return OfType(Of PaletteDruck)().Select(Function(d) d.Bericht & "|" & d.Drucker).Distinct().Count() <= 1
        End Function
    End Class

    ''' <summary>The batches of a pallet line.</summary>
    Public Class ChargenCollection
        Inherits List(Of ChargenEintrag)
    End Class

    Public Class LadungstraegerCollection
        Inherits List(Of Ladungstraeger)
    End Class

End Namespace
