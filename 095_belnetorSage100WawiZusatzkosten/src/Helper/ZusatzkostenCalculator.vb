Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Helper

    ''' <summary>
    ''' Computes one cost: its allocation base over the lines it covers (value, quantity or weight by the cost
    ''' type's Umlageverfahren), the unit price (entered, or from the creditor's price list), the total and
    ''' the split of the total over the lines in proportion to their base.
    ''' </summary>
    Public Class ZusatzkostenCalculator

        Private ReadOnly _item As ZusatzkostenItem

        Public Sub New()
        End Sub

        Public Sub New(item As ZusatzkostenItem)
            _item = item
        End Sub

        Public ReadOnly Property UmlageBasis As Decimal
            Get
                Return If(_item Is Nothing, 0D, _item.UmlageBasis)
            End Get
        End Property

        Public ReadOnly Property UmlageBasisME As String
            Get
                Return If(_item Is Nothing, "", _item.UmlageBasisME)
            End Get
        End Property

        ''' <summary>The user changed one value of the cost: mark it as entered by hand and recompute the others.</summary>
        Public Sub ChangeZusatzkosten(item As ZusatzkostenItem, aenderung As ZusatzkostenAenderung)
            Select Case aenderung
                Case ZusatzkostenAenderung.Betrag
                    item.IstEinzelpreisManuell = True
                    item.IstGesamtBetragManuell = False
                Case ZusatzkostenAenderung.GesamtBetrag
                    item.IstGesamtBetragManuell = True
                    item.IstEinzelpreisManuell = False
                Case ZusatzkostenAenderung.Prozentsatz
                    item.IstManuell = True
                    item.IstGesamtBetragManuell = False
            End Select
            item.Dirty = True
            Recalc(item)
        End Sub

        ''' <summary>The lines a cost covers: its own line, or all lines of its document.</summary>
        Public Shared Function Positionen(item As ZusatzkostenItem) As List(Of BelegPosition)
            If item.Position IsNot Nothing Then Return New List(Of BelegPosition) From {item.Position}
            If item.Beleg Is Nothing Then Return New List(Of BelegPosition)
            Return item.Beleg.Positionen.ToList()
        End Function

        Public Shared Function Wert(pos As BelegPosition) As Decimal
            Return If(pos.Gesamtpreis <> 0, pos.Gesamtpreis, pos.Menge * pos.Einzelpreis)
        End Function

        Private Shared Function Basis(item As ZusatzkostenItem, pos As BelegPosition) As Decimal
            Select Case item.ZusatzkostenArt.Umlageverfahren
                Case Umlageverfahren.Menge
                    Return pos.MengeBasis
                Case Umlageverfahren.Gewicht
                    Return Math.Max(pos.Gewicht, item.ZusatzkostenArt.MindestgewichtVE)
                Case Else
                    Return Wert(pos)
            End Select
        End Function

        ''' <summary>Recomputes base, unit price, total and split of the cost. False when the total cannot be split (no base).</summary>
        Public Shared Function Recalc(item As ZusatzkostenItem) As Boolean
            Dim positionen = ZusatzkostenCalculator.Positionen(item)
            Dim basen = positionen.Select(Function(p) Basis(item, p)).ToList()
            item.UmlageBasis = basen.Sum()
            Select Case item.ZusatzkostenArt.Umlageverfahren
                Case Umlageverfahren.Menge
                    item.UmlageBasisME = If(positionen.Select(Function(p) p.Mengeneinheit).Distinct().Count() = 1, positionen(0).Mengeneinheit, "")
                Case Umlageverfahren.Gewicht
                    item.UmlageBasisME = "kg"
                Case Else
                    item.UmlageBasisME = If(item.Beleg Is Nothing, "", item.Beleg.Wkz)
            End Select

            If item.ZusatzkostenArt.Preisfindung = Preisfindung.Preisliste AndAlso Not item.IstEinzelpreisManuell AndAlso Not item.IstGesamtBetragManuell Then
                SetPreisAusPreisliste(item)
            End If
            If item.ZusatzkostenArt.Preisfindung = Preisfindung.Prozent Then
                If Not item.IstGesamtBetragManuell Then item.GesamtBetragEw = Math.Round(positionen.Sum(Function(p) Wert(p)) * item.Prozentsatz / 100D, 2)
            ElseIf item.IstGesamtBetragManuell Then
                If item.UmlageBasis <> 0 Then item.Betrag = Math.Round(item.GesamtBetragEw * item.Preisquotient / item.UmlageBasis, 4)
            Else
                item.GesamtBetragEw = Math.Round(item.Betrag * item.UmlageBasis / item.Preisquotient, 2)
            End If

            item.ZusatzkostenSplit.Clear()
            If item.UmlageBasis = 0 Then Return item.GesamtBetragEw = 0
            For i As Integer = 0 To positionen.Count - 1
                item.ZusatzkostenSplit.Add(New ZusatzkostenSplitItem With {.Position = positionen(i), .BelPosId = positionen(i).Handle, .Basis = basen(i),
                                           .Betrag = Math.Round(item.GesamtBetragEw * basen(i) / item.UmlageBasis, 2)})
            Next
            ' The rounding difference goes to the line with the largest base.
            Dim groesste = item.ZusatzkostenSplit.OrderByDescending(Function(s) s.Basis).First()
            groesste.Betrag += item.GesamtBetragEw - item.ZusatzkostenSplit.Summe
            Return True
        End Function

        ''' <summary>
        ''' The unit price of the creditor's price list valid at the document date: the tier of the cost type
        ''' with the largest quantity up to the allocation base.
        ''' </summary>
        Private Shared Sub SetPreisAusPreisliste(item As ZusatzkostenItem)
            item.MitRahmenvertrag = False
            If item.Beleg Is Nothing Then Return
            Dim man = item.Beleg.Mandant
            Dim zonen = Read(Of ZusatzkostenKreditorZonenItem)(man, ZusatzkostenKreditorZonenItemData.Table, "Mandant = @p0 AND Kreditor = @p1", man.Id, item.Kreditor)
            For Each zone In zonen
                Dim liste = Read(Of ZusatzkostenKreditorZonenPreislistenItem)(man, ZusatzkostenKreditorZonenPreislistenItemData.Table, "Mandant = @p0 AND ZonenId = @p1 AND GueltigVon <= @p2 ORDER BY GueltigVon DESC", man.Id, zone.Id, item.Beleg.Belegdatum).FirstOrDefault()
                If liste Is Nothing Then Continue For
                Dim stufe = Read(Of ZusatzkostenKreditorZonenPreislistenPosItem)(man, ZusatzkostenKreditorZonenPreislistenPosItemData.Table, "Mandant = @p0 AND PreislistenId = @p1 AND Kostenart = @p2 AND AbMenge <= @p3 ORDER BY AbMenge DESC", man.Id, liste.Id, item.Kostenart, item.UmlageBasis).FirstOrDefault()
                If stufe Is Nothing Then Continue For
                item.Betrag = stufe.Einzelpreis
                item.Preiseinheit = liste.Preiseinheit
                item.MitRahmenvertrag = True
                Return
            Next
        End Sub

    End Class

End Namespace
