Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports K = belnetor.OfficeLine.Wawi.Konditionen.Interop
Imports OLInt = Sagede.OfficeLine.Interop90
Imports BelegI = Sagede.OfficeLine.Wawi.BelegEngine.Interop90

''' <summary>The jobs of the conditions facade (fenvaTor) as the host calls them.</summary>
<Collection("Datenbank")>
Public Class KonditionenTests

    ''' <summary>
    ''' The fixture is shared by the whole collection and no test deletes its rows, so each test
    ''' seeds conditions under its own accounts and articles (D1/A1, D2/A2, ...), which keeps other
    ''' tests' rows out of its lookups.
    ''' </summary>
    Private ReadOnly _db As TestDatabase
    Private ReadOnly _man As OLInt.Mandant

    ''' <summary>
    ''' xUnit passes in the collection's single TestDatabase, and the interop company object is read
    ''' from it once here for all calls in the test.
    ''' </summary>
    Public Sub New(db As TestDatabase)
        _db = db
        _man = db.OMan
    End Sub

    ''' <summary>
    ''' A sales document (olVerkauf) for the given account, which is what account-level conditions
    ''' match on.
    ''' </summary>
    Private Function NeuerBeleg(konto As String) As Beleg
        Return New Beleg(_db.Mandant, OLAbfITool90.AbfErfassungsart.olVerkauf) With {.Kennzeichen = "VAB", .A0Empfaenger = konto}
    End Function

    ''' <summary>
    ''' Menge and MengeBasis get the same value. The line is added to the document so that tiers
    ''' counting the article's quantity across the document see it.
    ''' </summary>
    Private Function Position(beleg As Beleg, artikel As String, menge As Decimal, preis As Decimal, Optional einheit As String = "Stk") As BelegPosition
        Dim p As New BelegPosition(beleg) With {.Artikelnummer = artikel, .Menge = menge, .MengeBasis = menge, .Einzelpreis = preis, .Mengeneinheit = einheit}
        beleg.Positionen.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Create binds the row to the collection. The asserts read rows by index in the order this
    ''' helper was called, so the Init calls follow in display order.
    ''' </summary>
    Private Function Zeile(col As K.PreisherkunftCollection, pos As BelegPosition) As K.PreisherkunftItem
        Dim item As New K.PreisherkunftItem()
        item.Create(_man, New BelegI.AbfBelegPosition(pos), col)
        Return item
    End Function

    Private Shared Function Werte(col As K.PreisherkunftCollection, wert As Func(Of fenvaTor.PreisherkunftItem, Decimal)) As Decimal()
        Return col.Cast(Of fenvaTor.PreisherkunftItem).Select(wert).ToArray()
    End Function

    <Fact>
    Public Sub PriceOriginOfALineWithListPriceAndTwoDiscountsGivesItsRowsAndTotal()
        _db.Execute("INSERT INTO abaKonditionen (Mandant, Konto, Artikelnummer, Ebene, Bezeichnung, Prozentsatz) VALUES (1, 'D1', NULL, 1, 'Kundenrabatt', 10), (1, NULL, 'A1', 2, 'Aktion', 5)")
        Dim pos = Position(NeuerBeleg("D1"), "A1", 2D, 100D)
        Dim oPos As New BelegI.AbfBelegPosition(pos)
        Dim manager As New K.KonditionenManagerI()
        Dim kond = manager.goGetKonditionen(_man, oPos)
        Assert.Equal(2, kond.Count)
        manager.Recalc(_man, kond, oPos)
        ' Level 1 takes 10% of 100, which is 10 and leaves 90. Level 2 takes 5% of those 90, which
        ' is 4.5 and leaves 85.5. The line's discount is the total of 14.5 as a share of 100.
        Assert.Equal(14.5D, pos.Rabatt)

        Dim col As New K.PreisherkunftCollection()
        Zeile(col, pos).InitPosPreis(2)
        For i = 0 To kond.Count - 1
            Zeile(col, pos).InitPosKondition(4, kond.Item(i))
        Next
        Zeile(col, pos).InitPosErgebnis(5)
        Assert.Equal({"Einzelpreis", "Kundenrabatt", "Aktion", "Ergebnis"}, col.Cast(Of fenvaTor.PreisherkunftItem).Select(Function(i) i.sBezeichnung))
        ' cBetrag is each row's base, cAbzug what the row takes off and cGesamt the running value.
        ' The result row shows the starting 100, the summed 14.5 and the final 85.5.
        Assert.Equal({100D, 100D, 90D, 100D}, Werte(col, Function(i) i.cBetrag))
        Assert.Equal({0D, 10D, 4.5D, 14.5D}, Werte(col, Function(i) i.cAbzug))
        Assert.Equal({100D, 90D, 85.5D, 85.5D}, Werte(col, Function(i) i.cGesamt))
        Assert.Equal(14.5D, col.Item(3).cProzentsatz)
        Assert.Equal(fenvaTor.PREISHERKUNFT.phKondition, col.Item(2).lPreisherkunft)
        ' Asked on the Aktion row, the lookup finds level 1 as the level before it.
        Assert.Equal(1S, col.Item(2).nLookupPrevEbene(False))
    End Sub

    <Fact>
    Public Sub ConditionsOfOneLevelShareTheirBaseAndTiersCountTheArticlesQuantityOnTheDocument()
        _db.Execute("INSERT INTO abaKonditionen (Mandant, Konto, Artikelnummer, Ebene, Bezeichnung, Prozentsatz, MengeAb) VALUES " &
                    "(1, 'D2', NULL, 1, 'Rabatt A', 10, 0), (1, 'D2', NULL, 1, 'Rabatt B', 5, 0), (1, 'D2', 'A2', 2, 'Staffel', 2, 0), (1, 'D2', 'A2', 2, 'Staffel', 4, 5)")
        Dim beleg = NeuerBeleg("D2")
        Dim pos = Position(beleg, "A2", 3D, 100D)
        Position(beleg, "A2", 3D, 100D)
        Dim oPos As New BelegI.AbfBelegPosition(pos)
        Dim manager As New K.KonditionenManagerI()
        Dim kond = manager.goGetKonditionen(_man, oPos)
        ' The two level-1 discounts keep their own percentages. For level 2, the two A2 lines add
        ' up to 3 + 3 = 6, which reaches the tier from 5 and picks 4% over 2%.
        Assert.Equal({10D, 5D, 4D}, kond.Cast(Of fenvaTor.clsKondition).Select(Function(k) k.cProzentsatz))
        manager.Recalc(_man, kond, oPos)
        ' Both level-1 discounts apply to the same base of 100 (10 and 5, leaving 85). The tier
        ' then takes 4% of 85, which is 3.4, leaving 81.6 and a total discount of 18.4.
        Assert.Equal({10D, 5D, 3.4D}, kond.Cast(Of fenvaTor.clsKondition).Select(Function(k) k.cBetrag))
        Assert.Equal(81.6D, kond.cErgebnis)
        Assert.Equal(18.4D, pos.Rabatt)

        ' Alone on a document the line stays below the tier; a customer without conditions has none.
        Assert.Equal(2D, manager.goGetKonditionen(_man, New BelegI.AbfBelegPosition(Position(NeuerBeleg("D2"), "A2", 3D, 100D))).Item(2).cProzentsatz)
        ' With no matching condition the lookup returns Nothing rather than an empty collection.
        Assert.Null(manager.goGetKonditionen(_man, New BelegI.AbfBelegPosition(Position(NeuerBeleg("D9"), "X9", 1D, 10D))))
    End Sub

    <Fact>
    Public Sub ChangingALinesQuantityChoosesItsTierAgain()
        _db.Execute("INSERT INTO abaKonditionen (Mandant, Konto, Artikelnummer, Ebene, Bezeichnung, Prozentsatz, MengeAb) VALUES (1, NULL, 'A8', 1, 'Staffel', 3, 0), (1, NULL, 'A8', 1, 'Staffel', 6, 5)")
        Dim pos = Position(NeuerBeleg("D8"), "A8", 3D, 220D)
        Dim oPos As New BelegI.AbfBelegPosition(pos)
        Dim manager As New K.KonditionenManagerI()
        Assert.Equal(3D, manager.goGetKonditionen(_man, oPos).Item(0).cProzentsatz)

        ' Only Menge changes while MengeBasis stays 3, yet the new lookup reaches the 6% tier, so
        ' the tier follows Menge: 220 less 6% (13.2) is 206.8.
        pos.Menge = 6D
        Dim kond = manager.goGetKonditionen(_man, oPos)
        manager.Recalc(_man, kond, oPos)
        Assert.Equal(206.8D, kond.cErgebnis)
    End Sub

    <Fact>
    Public Sub ManualPercentAndAmountsAreRecalculatedAndSavedBackToTheLineAndCondition()
        _db.Execute("INSERT INTO abaKonditionen (Mandant, Konto, Artikelnummer, Ebene, Bezeichnung, Prozentsatz) VALUES (1, 'D3', NULL, 1, 'Kundenrabatt', 10)")
        Dim pos = Position(NeuerBeleg("D3"), "A3", 1D, 50D)
        Dim kond = New K.KonditionenManagerI().goGetKonditionen(_man, New BelegI.AbfBelegPosition(pos))
        Dim col As New K.PreisherkunftCollection()
        Dim preis = Zeile(col, pos)
        preis.InitPosPreis(2)
        Dim rabatt = Zeile(col, pos)
        rabatt.InitPosKondition(4, kond.Item(0))
        Zeile(col, pos).InitPosErgebnis(5)

        ' 20% of the base of 50 leaves 40, and the result row follows. A manual entry switches the
        ' row's origin to phManuell.
        rabatt.cProzentsatzManuell = 20D
        rabatt.RecalcGesamtWert(rabatt.lGetItemIndex())
        Assert.Equal({50D, 40D, 40D}, Werte(col, Function(i) i.cGesamt))
        Assert.Equal(fenvaTor.PREISHERKUNFT.phManuell, rabatt.lPreisherkunft)
        ' Saving writes the percentage into both the condition and the line's discount, and it
        ' clears the manual field.
        rabatt.SaveChanges()
        Assert.Equal(20D, kond.Item(0).cProzentsatz)
        Assert.Equal(20D, pos.Rabatt)
        Assert.Equal(0D, rabatt.cProzentsatzManuell)

        ' With a manual price of 60, the saved 20% now takes 12, so both the discount row and the
        ' result show 48.
        preis.cBetragManuell = 60D
        preis.RecalcGesamtWert(0)
        Assert.Equal({60D, 48D, 48D}, Werte(col, Function(i) i.cGesamt))
        preis.SaveChanges()
        Assert.Equal(60D, pos.Einzelpreis)
        Assert.True(pos.IstEinzelpreisManuell)

        ' A manual amount is saved as the percentage it is of the base.
        rabatt.cBetragManuell = 6D
        ' The base is now the saved price of 60. Taking 6 leaves 54, and 6 of 60 is stored as 10%.
        rabatt.RecalcGesamtWert(1)
        Assert.Equal(54D, col.Item(2).cGesamt)
        rabatt.SaveChanges()
        Assert.Equal(10D, kond.Item(0).cProzentsatz)
        Assert.Equal(10D, pos.Rabatt)
    End Sub

    <Fact>
    Public Sub DocumentDiscountsOfOneLevelShareTheGoodsValueAndTheNextLevelTakesWhatIsLeft()
        Dim beleg = NeuerBeleg("D4")
        Dim pos = Position(beleg, "A4", 2D, 50D)
        ' The first line is worth 2 × 50 less its 10%, which is 90. Together with the 10 of the
        ' second line, the goods value is 100.
        pos.Rabatt = 10D
        Position(beleg, "B4", 1D, 10D)
        beleg.Rabatt(1) = 3D
        Dim staffel As New BelegStaffelrabatt With {.Bezeichnung = "Staffelrabatt", .Prozent = 2D}
        beleg.Staffelrabatte.Add(staffel)

        Dim col As New K.PreisherkunftCollection()
        Zeile(col, pos).InitBelegErgebnis(9)
        Dim rabatt = Zeile(col, pos)
        rabatt.InitBelegRabatt(10, 1)
        Dim stf = Zeile(col, pos)
        stf.InitBelegStaffelrabatt(11, New BelegI.AbfBelegStaffelrabatt(staffel))
        Zeile(col, pos).InitBelegErgebnis2(9)
        ' Both discounts first share the base of 100: 3 and 2 are taken from it, giving 97 and
        ' then 95.
        Assert.Equal({100D, 97D, 95D, 95D}, Werte(col, Function(i) i.cGesamt))

        ' With nEbene 1 the tier discount takes 2% of the 97 that is left instead: 1.94, which
        ' gives 95.06 and a total deduction of 4.94.
        stf.nEbene = 1
        stf.RecalcGesamtWert(2)
        Assert.Equal({100D, 97D, 95.06D, 95.06D}, Werte(col, Function(i) i.cGesamt))
        Assert.Equal(4.94D, col.Item(3).cAbzug)

        ' SaveChanges writes a manual percentage into the document's discount slot even without a
        ' recalculation first.
        rabatt.cProzentsatzManuell = 5D
        rabatt.SaveChanges()
        Assert.Equal(5D, beleg.Rabatt(1))
    End Sub

    <Fact>
    Public Sub MarginIsTheResultLessTheCostPrice()
        Dim pos = Position(NeuerBeleg("D5"), "A5", 1D, 100D)
        pos.Einstandspreis = 60D
        Dim col As New K.PreisherkunftCollection()
        Zeile(col, pos).InitPosPreis(2)
        Zeile(col, pos).InitPosEinkaufspreis(6)
        Zeile(col, pos).InitPosErgebnis(5)
        Dim rohertrag = Zeile(col, pos)
        ' The margin row takes the result of 100 as its base and the cost price of 60 as its
        ' deduction, leaving 40, which is 40% of 100.
        rohertrag.InitPosRohertrag(8)
        Assert.Equal(100D, rohertrag.cBetrag)
        Assert.Equal(60D, rohertrag.cAbzug)
        Assert.Equal(40D, rohertrag.cGesamt)
        Assert.Equal(40D, rohertrag.cProzentsatz)
    End Sub

    <Fact>
    Public Sub TheDocumentsManagerIsRefusedByTheLicenceAndTheLicenceDialogRefuses()
        Dim beleg = NeuerBeleg("D6")
        Dim oBeleg As New BelegI.AbfBeleg(beleg)
        Dim manager As New K.KonditionenManagerI()
        ' Silent validation refuses without adding an error. The non-silent call adds one error to
        ' the document's errors.
        Assert.False(manager.gbValidateGrouping(_man, oBeleg, True))
        Assert.Equal(0, beleg.Errors.Count)
        Assert.False(manager.gbValidateGrouping(_man, oBeleg, False))
        Assert.Equal(1, beleg.Errors.Count)
        ' bInit asks without silence whatever it is given.
        Assert.False(manager.bInit(_man, oBeleg, True))
        Assert.Equal(2, beleg.Errors.Count)
        Dim errors As New OLInt.ErrorCollection()
        ' The licence dialog reports its refusal as one entry in the collection it is given.
        manager.ShowLicense(_man, errors)
        Assert.Equal(1, errors.GetRealObject().Count)
    End Sub

    <Fact>
    Public Sub LinesOfOneArticleWithDifferentUnitsAreNoValidGroup()
        Dim beleg = NeuerBeleg("D7")
        Dim pos = Position(beleg, "A7", 1D, 10D, "Stk")
        Position(beleg, "B7", 1D, 10D, "kg")
        ' The grouping is created once and reads the document's lines again on each
        ' ValidateGrouping call, which is why the line added afterwards changes its answer.
        Dim grouping = belnetor.Sage100.Wawi.Konditionen.KonditionenManagerAccess.Create(_man, New BelegI.AbfBelegPosition(pos), Nothing)
        Assert.True(grouping.ValidateGrouping())
        ' A second A7 line in kg conflicts with the first one in Stk, while a different article in
        ' kg did not. The error names the article.
        Position(beleg, "A7", 1D, 10D, "kg")
        Assert.False(grouping.ValidateGrouping())
        Assert.Contains("A7", beleg.Errors.GetDescriptionSummary())
    End Sub

End Class
