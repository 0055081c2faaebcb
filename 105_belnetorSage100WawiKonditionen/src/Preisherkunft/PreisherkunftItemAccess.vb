Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Konditionen.Entities

Namespace belnetor.Sage100.Wawi.Konditionen.Preisherkunft

    ''' <summary>
    ''' One row of a line's price origin: price, discounts and conditions, results, purchase price and margin,
    ''' and the document's discounts. The rows of a collection form a chain: each discount row takes its
    ''' percentage (or a manual amount) of the value the lower levels left (Betrag) and lowers the running
    ''' value (Gesamt) by it (Abzug); rows of one level (Ebene) share their base.
    ''' </summary>
    Public Class PreisherkunftItemAccess

        ''' <summary>
        ''' The company handle; it is used here only for the host's purchase price lookup and for
        ''' the conditions manager that ChangesToBeleg builds for a condition row.
        ''' </summary>
        Private ReadOnly _mandant As Mandant
        ''' <summary>
        ''' The collection shared by all rows of the grid. The constructor appends each row, and a
        ''' row finds its index, predecessors and base by position in it, so the list order is the
        ''' chain order.
        ''' </summary>
        Private ReadOnly _items As List(Of PreisherkunftItemAccess)
        ''' <summary>
        ''' The row's own kind, set only through Init; RecalcAbzug and ChangesToBeleg branch on it,
        ''' whereas GridPosType is stored as given and not read in this class.
        ''' </summary>
        Private _art As PreisherkunftPosTypes
        ''' <summary>
        ''' Which of the document's discounts this row reads and writes back; set only by
        ''' InitBelegRabatt.
        ''' </summary>
        Private _belegRabattIndex As Short
        ''' <summary>
        ''' For a document result row: True takes the running value after the document discounts,
        ''' False the plain goods value.
        ''' </summary>
        Private _nachBelegRabatt As Boolean

        ''' <summary>A new row of the line, added to the end of the collection.</summary>
        Public Sub New(man As Mandant, position As BelegPosition, items As List(Of PreisherkunftItemAccess))
            _mandant = man
            _items = items
            BelegPosition = position
            Mengeneinheit = position.Mengeneinheit
            ' The row is appended before the key is built, so the key carries the row's 1-based
            ' position: the third row of a line with handle 7 gets "P7_3".
            items.Add(Me)
            CollectionKey = "P" & position.Handle & "_" & items.Count
        End Sub

        Public ReadOnly Property BelegPosition As BelegPosition
        Public ReadOnly Property BelegStaffelrabatt As BelegStaffelrabatt
        Public ReadOnly Property Kondition As KonditionAbfItem
        Public ReadOnly Property Konditionen As KonditionenAbfItem
        Public ReadOnly Property CollectionKey As String
        Public ReadOnly Property Abzug As Decimal
        Public Property GridPosType As PreisherkunftPosTypes
        Public Property Ebene As Short
        Public Property Bezeichnung As String = ""
        Public Property Mengeneinheit As String = ""
        Public Property Betrag As Decimal
        Public Property BetragManuell As Decimal
        Public Property Prozentsatz As Decimal
        Public Property ProzentsatzManuell As Decimal
        ''' <summary>
        ''' The running value after this row. Later chain rows read it as their base or running
        ''' value, so a change here only reaches them through RecalcGesamtWert.
        ''' </summary>
        Public Property Gesamt As Decimal

        Public ReadOnly Property Preisherkunft As PreisherkunftArt
            Get
                ' A pending manual amount or percentage wins over every other source, so the row
                ' reports Manuell until ChangesToBeleg clears both values.
                If BetragManuell <> 0D OrElse ProzentsatzManuell <> 0D Then Return PreisherkunftArt.Manuell
                If Kondition IsNot Nothing Then Return PreisherkunftArt.Kondition
                ' Result, margin, group head, supplier purchase and document result rows fall
                ' through to Keine unless they carry a manual value.
                If IstAbzug(_art) OrElse _art = PreisherkunftPosTypes.Preis OrElse _art = PreisherkunftPosTypes.Einkaufspreis Then Return PreisherkunftArt.Beleg
                Return PreisherkunftArt.Keine
            End Get
        End Property

        Private ReadOnly Property Beleg As Beleg
            Get
                Return BelegPosition.Parent
            End Get
        End Property

        Private ReadOnly Property ProzentsatzWirksam As Decimal
            Get
                ' Zero counts as no manual percentage, so the stored percentage then applies.
                Return If(ProzentsatzManuell <> 0D, ProzentsatzManuell, Prozentsatz)
            End Get
        End Property

        Private Sub Init(art As PreisherkunftPosTypes, posType As PreisherkunftPosTypes, bezeichnung As String)
            _art = art
            GridPosType = posType
            Me.Bezeichnung = bezeichnung
            ' Init computes the row at once from the rows already in the list, so rows must be
            ' created in chain order; a discount created before its price row finds no base and
            ' gets 0.
            RecalcAbzug()
        End Sub

        Public Sub InitGruppenKopf(posType As PreisherkunftPosTypes, bezeichnung As String)
            Init(PreisherkunftPosTypes.GruppenKopf, posType, bezeichnung)
        End Sub

        Public Sub InitPosPreis(posType As PreisherkunftPosTypes)
            Init(PreisherkunftPosTypes.Preis, posType, "Einzelpreis")
        End Sub

        Public Sub InitPosRabatt(posType As PreisherkunftPosTypes)
            ' The percentage is set before Init so that the first RecalcAbzug already uses it.
            Prozentsatz = BelegPosition.Rabatt
            Init(PreisherkunftPosTypes.Rabatt, posType, "Rabatt")
        End Sub

        Public Sub InitPosKondition(posType As PreisherkunftPosTypes, kondition As KonditionAbfItem)
            _Kondition = kondition
            ' The line's conditions are kept so that ChangesToBeleg can hand them to the
            ' conditions manager for a new computation.
            _Konditionen = KonditionenAbfItemAccess.Create(BelegPosition)
            ' The level must be set before Init, because BasisItem skips the discounts of this
            ' row's own level.
            Ebene = kondition.Ebene
            Prozentsatz = kondition.Prozentsatz
            Init(PreisherkunftPosTypes.Kondition, posType, kondition.Bezeichnung)
        End Sub

        Public Sub InitPosErgebnis(posType As PreisherkunftPosTypes)
            Init(PreisherkunftPosTypes.Ergebnis, posType, "Ergebnis")
        End Sub

        Public Sub InitPosEinkaufsPreis(posType As PreisherkunftPosTypes)
            Init(PreisherkunftPosTypes.Einkaufspreis, posType, "Einstandspreis")
        End Sub

        Public Sub InitPosBedarfdeckerEinkauf(posType As PreisherkunftPosTypes)
            Init(PreisherkunftPosTypes.BedarfsdeckerEinkauf, posType, "Einkaufspreis")
        End Sub

        Public Sub InitPosRohertrag(posType As PreisherkunftPosTypes)
            Init(PreisherkunftPosTypes.Rohertrag, posType, "Rohertrag")
        End Sub

        Public Sub InitBelegRabatt(posType As PreisherkunftPosTypes, index As Short)
            _belegRabattIndex = index
            Prozentsatz = Beleg.Rabatt(index)
            Init(PreisherkunftPosTypes.BelegRabatt, posType, "Belegrabatt " & index)
        End Sub

        Public Sub InitBelegStaffelrabatt(posType As PreisherkunftPosTypes, staffelrabatt As BelegStaffelrabatt)
            _BelegStaffelrabatt = staffelrabatt
            Prozentsatz = staffelrabatt.Prozent
            Init(PreisherkunftPosTypes.BelegStaffelrabatt, posType, staffelrabatt.Bezeichnung)
        End Sub

        ''' <summary>The document's goods value (nachRabatt False) or what its discounts leave of it (True).</summary>
        Public Sub InitBelegErgebnis(posType As PreisherkunftPosTypes, nachRabatt As Boolean)
            _nachBelegRabatt = nachRabatt
            Init(PreisherkunftPosTypes.BelegErgebnis, posType, If(nachRabatt, "Belegergebnis", "Warenwert"))
        End Sub

        Public Function GetItemIndex() As Integer
            Return _items.IndexOf(Me)
        End Function

        Public Function GetPreviousItem() As PreisherkunftItemAccess
            Dim i = GetItemIndex()
            ' The first row has no previous row and gets Nothing.
            Return If(i > 0, _items(i - 1), Nothing)
        End Function

        Private Shared Function IstAbzug(art As PreisherkunftPosTypes) As Boolean
            ' The four kinds that take a share of a base and lower the running value.
            Return art = PreisherkunftPosTypes.Rabatt OrElse art = PreisherkunftPosTypes.Kondition OrElse art = PreisherkunftPosTypes.BelegRabatt OrElse art = PreisherkunftPosTypes.BelegStaffelrabatt
        End Function

        Private Shared Function IstKette(art As PreisherkunftPosTypes) As Boolean
            ' Chain rows carry the running value; purchase prices, margin and group heads stand
            ' outside it, so LaufenderWert and BasisItem skip them.
            Return IstAbzug(art) OrElse art = PreisherkunftPosTypes.Preis OrElse art = PreisherkunftPosTypes.Ergebnis OrElse art = PreisherkunftPosTypes.BelegErgebnis
        End Function

        ''' <summary>The rows of the chain before this one, nearest first.</summary>
        Private Function Vorgaenger() As IEnumerable(Of PreisherkunftItemAccess)
            ' Takes the rows before this one and reverses them so the nearest comes first;
            ' Math.Max turns an index of -1 for a row not in the list into an empty result.
            Return _items.Take(Math.Max(GetItemIndex(), 0)).Reverse().Where(Function(i) IstKette(i._art))
        End Function

        ''' <summary>The first chain row before this one that is not a discount of this row's level.</summary>
        Private Function BasisItem() As PreisherkunftItemAccess
            ' Example: Preis 100, level-1 condition 10 %, level-1 condition 5 %, level-2 condition
            ' 20 %. Both level-1 rows skip each other and take their share of the price 100 (10
            ' and 5); the level-2 row stops at the second level-1 row, whose Gesamt is 85, and
            ' takes 17.
            Return Vorgaenger().FirstOrDefault(Function(i) Not (IstAbzug(i._art) AndAlso i.Ebene = Ebene))
        End Function

        ''' <summary>The level of the discounts this row's level stands on; 0 when it stands on a price or result.</summary>
        Public Function LookupPrevEbene() As Short
            Dim basis = BasisItem()
            ' In that example the level-2 row gets 1 and both level-1 rows get 0.
            Return If(basis IsNot Nothing AndAlso IstAbzug(basis._art), basis.Ebene, 0S)
        End Function

        Private Function LaufenderWert() As Decimal
            ' The nearest chain row's Gesamt; 0 when no chain row precedes.
            Dim vorher = Vorgaenger().FirstOrDefault()
            Return If(vorher Is Nothing, 0D, vorher.Gesamt)
        End Function

        Private Function Anteil(teil As Decimal, ganzes As Decimal) As Decimal
            ' A percentage share rounded to 4 places, 17 of 85 giving 20; a zero whole gives 0
            ' instead of a division by zero.
            Return If(ganzes = 0D, 0D, Math.Round(teil / ganzes * 100D, 4))
        End Function

        Private Shared Function Warenwert(beleg As Beleg) As Decimal
            ' Each line's net value is rounded to cents before summing: 3 × 9.99 with 10 %
            ' discount gives 26.973, counted as 26.97.
            Return beleg.Positionen.Sum(Function(p) Math.Round(p.Menge * p.Einzelpreis * (1D - p.Rabatt / 100D), 2))
        End Function

        ''' <summary>The purchase price per unit of the host's purchase prices (any supplier) for the line's article.</summary>
        Private Function EinkaufsPreis() As Decimal
            Dim preis, rabatt As Decimal, einheit As Integer = 1
            ' preis, rabatt and einheit are read back after the call; einheit starts at 1.
            Sagede.OfficeLine.Wawi.Basic.Preise.GetEKEinzelpreis(_mandant, BelegPosition.Artikelnummer, BelegPosition.AuspraegungId, "", BelegPosition.Menge, preis, rabatt, einheit)
            ' Net price per price unit: 50 for 10 units with 4 % discount gives 50 × 0.96 / 10 =
            ' 4.8; an einheit of 0 is taken as 1.
            Return Math.Round(preis * (1D - rabatt / 100D) / If(einheit = 0, 1, einheit), 4)
        End Function

        ''' <summary>Computes this row anew from its source and the rows before it.</summary>
        Public Sub RecalcAbzug()
            ' Abzug is reset first, so price and purchase rows show no deduction; group heads
            ' match no case and keep their previous Betrag and Gesamt.
            _Abzug = 0D
            Select Case _art
                Case PreisherkunftPosTypes.Preis
                    Betrag = BelegPosition.Einzelpreis
                    ' A manual price replaces only Gesamt; Betrag keeps the line's price.
                    Gesamt = If(BetragManuell <> 0D, BetragManuell, Betrag)
                Case PreisherkunftPosTypes.Einkaufspreis, PreisherkunftPosTypes.BedarfsdeckerEinkauf
                    Betrag = If(_art = PreisherkunftPosTypes.Einkaufspreis, BelegPosition.Einstandspreis, EinkaufsPreis())
                    Gesamt = If(BetragManuell <> 0D, BetragManuell, Betrag)
                Case PreisherkunftPosTypes.Rabatt, PreisherkunftPosTypes.Kondition, PreisherkunftPosTypes.BelegRabatt, PreisherkunftPosTypes.BelegStaffelrabatt
                    Dim basis = BasisItem()
                    Betrag = If(basis Is Nothing, 0D, basis.Gesamt)
                    ' A manual amount is the deduction itself; otherwise the effective percentage
                    ' of the base, rounded to 4 places.
                    _Abzug = If(BetragManuell <> 0D, BetragManuell, Math.Round(Betrag * ProzentsatzWirksam / 100D, 4))
                    ' The deduction comes off the running value, not the base, so discounts of one
                    ' level all take their share of the same base but still reduce the value one
                    ' after the other (100, then 90, then 85 above).
                    Gesamt = LaufenderWert() - Abzug
                Case PreisherkunftPosTypes.Ergebnis
                    ' Compares the nearest price row with the running value: 100 lowered to 68
                    ' gives Abzug 32 and Prozentsatz 32.
                    Dim preis = Vorgaenger().FirstOrDefault(Function(i) i._art = PreisherkunftPosTypes.Preis)
                    Betrag = If(preis Is Nothing, 0D, preis.Gesamt)
                    Gesamt = LaufenderWert()
                    _Abzug = Betrag - Gesamt
                    Prozentsatz = Anteil(Abzug, Betrag)
                Case PreisherkunftPosTypes.Rohertrag
                    ' The last purchase row before this one; without one the line's cost price is
                    ' used. Running value 68 against cost 51 gives a margin of 17, Prozentsatz 25.
                    Dim ek = _items.Take(Math.Max(GetItemIndex(), 0)).LastOrDefault(Function(i) i._art = PreisherkunftPosTypes.Einkaufspreis OrElse i._art = PreisherkunftPosTypes.BedarfsdeckerEinkauf)
                    Betrag = LaufenderWert()
                    _Abzug = If(ek Is Nothing, BelegPosition.Einstandspreis, ek.Gesamt)
                    Gesamt = Betrag - Abzug
                    Prozentsatz = Anteil(Gesamt, Betrag)
                Case PreisherkunftPosTypes.BelegErgebnis
                    ' The goods value of the whole document, not just this line; with nachRabatt
                    ' the running value after the document discounts is compared with it.
                    Betrag = Warenwert(Beleg)
                    Gesamt = If(_nachBelegRabatt, LaufenderWert(), Betrag)
                    _Abzug = Betrag - Gesamt
                    Prozentsatz = Anteil(Abzug, Betrag)
            End Select
        End Sub

        ''' <summary>Computes the rows from the index to the end of the collection anew.</summary>
        Public Sub RecalcGesamtWert(startIndex As Integer)
            ' Negative starts are clamped to 0; the rows are computed in list order, so each
            ' already sees the new Gesamt of the rows before it.
            For i = Math.Max(startIndex, 0) To _items.Count - 1
                _items(i).RecalcAbzug()
            Next
        End Sub

        ''' <summary>
        ''' Writes the row's manual amount or percentage back to its source: the line's price, cost price or discount,
        ''' the condition (the line's conditions are computed anew), a document discount or tiered discount.
        ''' </summary>
        Public Sub ChangesToBeleg()
            ' A manual amount becomes a percentage of the row's base: 5 of 85 gives 5.8824.
            ' Without an amount or with a zero base the effective percentage is written.
            Dim prozent = If(BetragManuell <> 0D AndAlso Betrag <> 0D, Anteil(BetragManuell, Betrag), ProzentsatzWirksam)
            Select Case _art
                Case PreisherkunftPosTypes.Preis
                    ' Price and cost price take only a manual amount; without one nothing is
                    ' written.
                    If BetragManuell <> 0D Then
                        BelegPosition.Einzelpreis = BetragManuell
                        BelegPosition.IstEinzelpreisManuell = True
                    End If
                Case PreisherkunftPosTypes.Einkaufspreis
                    If BetragManuell <> 0D Then BelegPosition.Einstandspreis = BetragManuell
                Case PreisherkunftPosTypes.Rabatt
                    ' The line discount is written even without a manual value, then the stored
                    ' percentage goes back unchanged.
                    BelegPosition.Rabatt = prozent
                Case PreisherkunftPosTypes.Kondition
                    Kondition.Prozentsatz = prozent
                    ' After the condition's percentage changes, the manager computes the line's
                    ' conditions level by level anew and sets the line's discount to their share.
                    Call New KonditionenManager(_mandant, Beleg, BelegPosition, Konditionen).Recalc()
                Case PreisherkunftPosTypes.BelegRabatt
                    Beleg.Rabatt(_belegRabattIndex) = prozent
                Case PreisherkunftPosTypes.BelegStaffelrabatt
                    BelegStaffelrabatt.Prozent = prozent
                Case Else
                    ' Rows without a source leave the method here, so their manual values stay in
                    ' place.
                    Return
            End Select
            ' After writing back, the percentage is stored, both manual values cleared and this
            ' row computed anew; later rows are left to RecalcGesamtWert.
            If IstAbzug(_art) Then Prozentsatz = prozent
            BetragManuell = 0D
            ProzentsatzManuell = 0D
            RecalcAbzug()
        End Sub

    End Class

End Namespace
