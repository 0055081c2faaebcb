Imports System.Runtime.CompilerServices
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Helper

    ''' <summary>Shared helpers of the cost engine: the costs each open document holds and reference costs.</summary>
    Public Class BasicFunctions

        ''' <summary>
        ''' Keyed by the document object itself, not by its Handle, so lookups match only the same
        ''' Beleg instance. The table holds its entry only while that document stays reachable.
        ''' Being Shared, one table serves every ZusatzkostenManager in the process.
        ''' </summary>
        Private Shared ReadOnly _belegZusatzkosten As New ConditionalWeakTable(Of Beleg, ZusatzkostenCollection)

        ''' <summary>The costs held for the document in entry; Nothing when none were initialised.</summary>
        Public Shared Function GetZusatzkosten(beleg As Beleg) As ZusatzkostenCollection
            Dim zk As ZusatzkostenCollection = Nothing
            ' When the document has no entry, TryGetValue leaves zk as Nothing, which is what
            ' callers test for.
            _belegZusatzkosten.TryGetValue(beleg, zk)
            Return zk
        End Function

        Public Shared Sub SetZusatzkosten(beleg As Beleg, zk As ZusatzkostenCollection)
            ' ConditionalWeakTable.Add throws when the key is already present, so removing first
            ' makes this a replace; Remove on a document without an entry is harmless.
            _belegZusatzkosten.Remove(beleg)
            _belegZusatzkosten.Add(beleg, zk)
        End Sub

        Public Shared Function ReferenzTyp(erfassungsart As OLAbfITool90.AbfErfassungsart) As String
            ' Only purchase entry maps to "EK"; every other entry mode, not just sales, maps to
            ' "VK".
            Return If(erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf, "EK", "VK")
        End Function

        ''' <summary>The stored costs of other documents charged to the document (their target reference), read now.</summary>
        Public Shared Function GetBelegZusatzkostenReferenzenLoad(man As Mandant, beleg As Beleg) As ZusatzkostenCollection
            Dim zk As New ZusatzkostenCollection
            ' Position id 0 asks for the document as a whole, where
            ' GetPositionZusatzkostenReferenzenLoad passes a line handle. Each call reads the
            ' store again into a new collection, with no caching.
            For Each item In ZusatzkostenData.LoadByReferenz(man, False, ReferenzTyp(beleg.Erfassungsart), beleg.Handle, 0)
                zk.Add(item)
            Next
            Return zk
        End Function

    End Class

    ''' <summary>Goods value, costs and landed unit prices of the lines of a document.</summary>
    Public Class BelegCalculator

        ''' <summary>
        ''' Only the references are kept. Every property below is computed on each read, so results
        ''' follow later changes to the lines or the costs.
        ''' </summary>
        Public Sub New(beleg As Beleg, zk As ZusatzkostenCollection)
            Me.Beleg = beleg
            Zusatzkosten = zk
        End Sub

        Public ReadOnly Property Beleg As Beleg
        Public ReadOnly Property Zusatzkosten As ZusatzkostenCollection

        Public ReadOnly Property Warenwert As Decimal
            Get
                ' Each line's value comes from ZusatzkostenCalculator.Wert, the same value
                ' GetEinstandspreis adds the cost shares to.
                Return Beleg.Positionen.Sum(Function(p) ZusatzkostenCalculator.Wert(p))
            End Get
        End Property

        Public ReadOnly Property SummeZusatzkosten As Decimal
            Get
                Return Zusatzkosten.Sum(Function(z) z.GesamtBetragEw)
            End Get
        End Property

        ''' <summary>The line's value plus its share of all costs, per base unit.</summary>
        Public Function GetEinstandspreis(belPosId As Integer) As Decimal
            Dim pos = Beleg.Positionen.FirstOrDefault(Function(p) p.Handle = belPosId)
            If pos Is Nothing OrElse pos.MengeBasis = 0 Then Return 0
            ' For example, Wert 100 with split shares 5 and 3 over MengeBasis 4 gives (100 + 8) /
            ' 4 = 27. An unknown line id or a zero base quantity returns 0 instead of dividing by
            ' zero. Math.Round on Decimal with digits uses banker's rounding at the midpoint.
            Return Math.Round((ZusatzkostenCalculator.Wert(pos) + Zusatzkosten.Sum(Function(z) z.ZusatzkostenSplit.GetBetrag(belPosId))) / pos.MengeBasis, 4)
        End Function

    End Class

    ''' <summary>The costs of the document in entry: initialise, add, recalculate, check and remove them.</summary>
    Public Class ZusatzkostenManager

        ''' <summary>
        ''' The document last worked on, set by InitBelegZusatzkosten and by
        ''' GetBelegZusatzkostenReferenzen; BelegCalculator and BelegCalculatorGueltig refer to it.
        ''' </summary>
        Private _beleg As Beleg
        ''' <summary>
        ''' Cached references for _beleg only; cleared whenever the document is initialised again or
        ''' Dispose runs.
        ''' </summary>
        Private _referenzen As ZusatzkostenCollection

        Public Property Errors As New ApplicationStateInfo
        Public ReadOnly Property Properties As New ParameterBag

        Public ReadOnly Property BelegCalculator As BelegCalculator
            Get
                ' Returns Nothing until costs are registered for the current document; each read
                ' builds a new calculator over the held collection.
                If _beleg Is Nothing OrElse BasicFunctions.GetZusatzkosten(_beleg) Is Nothing Then Return Nothing
                Return New BelegCalculator(_beleg, BasicFunctions.GetZusatzkosten(_beleg))
            End Get
        End Property

        Public Function BelegCalculatorGueltig(beleg As Beleg) As Boolean
            ' Compared by reference, so a reloaded copy of the same document does not count as
            ' valid.
            Return _beleg Is beleg AndAlso BelegCalculator IsNot Nothing
        End Function

        ''' <summary>
        ''' Makes the document's costs the ones to work on: the held ones, else (laden) those stored for a saved
        ''' document. neuBerechnen recalculates them for the document's current lines.
        ''' </summary>
        Public Function InitBelegZusatzkosten(man As Mandant, beleg As Beleg, laden As Boolean, neuBerechnen As Boolean) As IList(Of ZusatzkostenItem)
            _beleg = beleg
            ' Dropping the cache makes the next reference query re-read the store for the new
            ' document.
            _referenzen = Nothing
            Dim zk = BasicFunctions.GetZusatzkosten(beleg)
            ' A collection already held is reused as it is, so laden has no effect then and
            ' unsaved edits to it are kept.
            If zk Is Nothing Then
                zk = New ZusatzkostenCollection
                ' An unsaved document (Handle 0) starts with an empty collection because there is
                ' nothing stored to load.
                If laden AndAlso beleg.Handle <> 0 Then ZusatzkostenData.LoadZusatzkosten(man, zk, beleg, False)
                ' Registered before any recalculation so that calls made during it already find
                ' the collection.
                BasicFunctions.SetZusatzkosten(beleg, zk)
            End If
            ' All items are recalculated, not only dirty ones; whether every total could be split
            ' is not passed on here.
            If neuBerechnen Then RecalcZusatzkosten(man, zk, beleg, False)
            ' Repeats what RecalcZusatzkosten does so that the footprint is also taken when no
            ' recalculation runs.
            zk.SetFootprint(man, beleg)
            Return zk
        End Function

        Public Function GetBelegZusatzkosten(man As Mandant, beleg As Beleg) As ZusatzkostenCollection
            Return BasicFunctions.GetZusatzkosten(beleg)
        End Function

        Public Function InitPositionZusatzkosten(man As Mandant, pos As BelegPosition) As IList(Of ZusatzkostenItem)
            ' Lazy set-up loads stored costs, but it also makes pos.Parent the manager's current
            ' document and drops the cached references.
            If BasicFunctions.GetZusatzkosten(pos.Parent) Is Nothing Then InitBelegZusatzkosten(man, pos.Parent, True, False)
            Return GetPositionZusatzkosten(man, pos)
        End Function

        Public Function GetPositionZusatzkosten(man As Mandant, pos As BelegPosition) As IList(Of ZusatzkostenItem)
            Dim zk = BasicFunctions.GetZusatzkosten(pos.Parent)
            If zk Is Nothing Then Return Nothing
            ' Matches by object identity, so costs for the whole document (no Position) are left
            ' out. The result is a new list; changing it does not change the held collection.
            Return zk.Where(Function(z) z.Position Is pos).ToList()
        End Function

        Public Sub RemoveBelegZusatzkosten(man As Mandant, beleg As Beleg)
            Dim zk = BasicFunctions.GetZusatzkosten(beleg)
            ' Clears in place, so the entry stays registered and later lookups return an empty
            ' collection rather than Nothing.
            If zk IsNot Nothing Then zk.Clear()
        End Sub

        Public Sub RemovePositionZusatzkosten(man As Mandant, pos As BelegPosition)
            Dim zk = BasicFunctions.GetZusatzkosten(pos.Parent)
            If zk Is Nothing Then Return
            ' The matches are copied with ToList first so the collection is not changed while it
            ' is being enumerated.
            For Each z In zk.Where(Function(x) x.Position Is pos).ToList()
                zk.Remove(z)
            Next
        End Sub

        ''' <summary>Recalculates every cost of the collection for the document. False when a total cannot be split.</summary>
        Public Shared Function RecalcZusatzkosten(man As Mandant, zk As ZusatzkostenCollection, beleg As Beleg, nurGeaenderte As Boolean) As Boolean
            Dim ok = True
            For Each item In zk
                If nurGeaenderte AndAlso Not item.Dirty Then Continue For
                ' Each item is pointed at the given document before its totals are recalculated
                ' against that document's lines.
                item.Beleg = beleg
                ' Recalc is called before AndAlso, so after one failure the remaining items are
                ' still recalculated instead of being short-circuited.
                ok = ZusatzkostenCalculator.Recalc(item) AndAlso ok
            Next
            zk.SetFootprint(man, beleg)
            Return ok
        End Function

        ''' <summary>Adds a cost of the type to the document (positionen: line ids, 0 for the whole document).</summary>
        Public Shared Function AddBelegZusatzkostenItem(man As Mandant, kostenart As String, beleg As Beleg, positionen As List(Of Integer), zk As ZusatzkostenCollection) As ZusatzkostenItem
            Dim item = NewItem(man, kostenart, beleg, zk)
            ' Only a single nonzero id binds the item to a line. An empty list, [0] or several ids
            ' leave it on the whole document, and an id that is not on the document sets Position
            ' to Nothing.
            If positionen.Count = 1 AndAlso positionen(0) <> 0 Then item.Position = beleg.Positionen.FirstOrDefault(Function(p) p.Handle = positionen(0))
            ZusatzkostenCalculator.Recalc(item)
            Return item
        End Function

        Public Shared Function AddPositionZusatzkostenItem(man As Mandant, kostenart As String, pos As BelegPosition, zk As ZusatzkostenCollection) As ZusatzkostenItem
            Dim item = NewItem(man, kostenart, pos.Parent, zk)
            item.Position = pos
            ZusatzkostenCalculator.Recalc(item)
            Return item
        End Function

        ''' <summary>A new cost of the type in the collection; the creditor is the supplier of a purchase document.</summary>
        Private Shared Function NewItem(man As Mandant, kostenart As String, beleg As Beleg, zk As ZusatzkostenCollection) As ZusatzkostenItem
            Dim item As New ZusatzkostenItem With {.Beleg = beleg}
            ' The exception is raised before zk.Add, so an unknown cost type leaves nothing behind
            ' in the collection.
            If Not item.SetKostenart(man, kostenart) Then Throw New OfficeLineException("Zusatzkostenart " & kostenart & " ist nicht angelegt.")
            ' On purchase documents the supplier becomes the creditor; other documents leave
            ' Kreditor as the item's default.
            If beleg.Erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf Then item.Kreditor = beleg.A0Empfaenger
            zk.Add(item)
            Return item
        End Function

        ''' <summary>Every cost of the document must be split over its lines without a difference.</summary>
        Public Function ValidateAufteilungsdifferenzen(man As Mandant, beleg As Beleg, errors As ApplicationStateInfo) As Boolean
            Dim ok = True
            ' A document with no held costs validates against an empty collection and so passes.
            For Each item In If(BasicFunctions.GetZusatzkosten(beleg), New ZusatzkostenCollection)
                ' For example, a total of 100.00 split as three times 33.33 leaves 0.01 and
                ' reports error 25100. Every item is checked, so each faulty one is listed.
                Dim differenz = item.GesamtBetragEw - item.ZusatzkostenSplit.Summe
                If differenz <> 0 Then
                    errors.AppendError(25100, "Zusatzkosten " & item.Kostenart & ": Aufteilungsdifferenz " & differenz.ToString("0.00"))
                    ok = False
                End If
            Next
            Return ok
        End Function

        ''' <summary>Every cost of the document needs a creditor that is a personal account of the company (none only with platzhalterZulaessig).</summary>
        Public Function ValidateKreditoren(man As Mandant, beleg As Beleg, platzhalterZulaessig As Boolean, errors As ApplicationStateInfo) As Boolean
            Dim ok = True
            For Each item In If(BasicFunctions.GetZusatzkosten(beleg), New ZusatzkostenCollection)
                ' VB string comparison treats Nothing as equal to "", so a creditor that is
                ' Nothing is also taken as missing.
                If item.Kreditor = "" Then
                    If platzhalterZulaessig Then Continue For
                    errors.AppendError(25101, "Zusatzkosten " & item.Kostenart & ": kein Kreditor angegeben")
                    ok = False
                ElseIf Sagede.Core.Tools.ConversionHelper.ToInt32(TableAccess.Command(man, "SELECT COUNT(*) FROM KHKKontokorrent WHERE Mandant = @p0 AND Kto = @p1", man.Id, item.Kreditor).ExecuteScalar()) = 0 Then
                    errors.AppendError(25102, "Zusatzkosten " & item.Kostenart & ": Kreditor " & item.Kreditor & " ist nicht angelegt")
                    ok = False
                End If
            Next
            Return ok
        End Function

        ''' <summary>Costs of other documents charged to the document (read once per document).</summary>
        Public Function GetBelegZusatzkostenReferenzen(man As Mandant, beleg As Beleg) As ZusatzkostenCollection
            ' The cache is reloaded whenever a different document is asked for. This also switches
            ' _beleg, which BelegCalculator then uses.
            If _referenzen Is Nothing OrElse _beleg IsNot beleg Then
                _beleg = beleg
                _referenzen = BasicFunctions.GetBelegZusatzkostenReferenzenLoad(man, beleg)
            End If
            Return _referenzen
        End Function

        Public Function GetPositionZusatzkostenReferenzen(man As Mandant, pos As BelegPosition) As IList(Of ZusatzkostenItem)
            ' Filters the cached set and skips items without a target reference; a stored change
            ' is seen only after the cache is reloaded.
            Return GetBelegZusatzkostenReferenzen(man, pos.Parent).Where(Function(z) z.ZusatzkostenReferenzZiel IsNot Nothing AndAlso z.ZusatzkostenReferenzZiel.ReferenzBelPosId = pos.Handle).ToList()
        End Function

        Public Function GetPositionZusatzkostenReferenzenLoad(man As Mandant, pos As BelegPosition) As IList(Of ZusatzkostenItem)
            ' Bypasses the cache and reads the store on every call, using the line's own entry
            ' mode to choose the reference type.
            Return ZusatzkostenData.LoadByReferenz(man, False, BasicFunctions.ReferenzTyp(pos.Erfassungsart), pos.Parent.Handle, pos.Handle)
        End Function

        Public Sub Dispose()
            ' Only the manager's references are dropped; the costs held in the shared table stay
            ' until their document is no longer reachable.
            _beleg = Nothing
            _referenzen = Nothing
        End Sub

    End Class

End Namespace
