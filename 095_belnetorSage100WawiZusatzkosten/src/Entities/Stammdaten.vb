Namespace belnetor.Sage100.Wawi.Zusatzkosten.Entities

    ''' <summary>A cost type (abaZkArten), keyed by its code Kostenart.</summary>
    Public Class ZusatzkostenArtItem
        Inherits StammdatenItem

        ''' <summary>
        ''' Kostenart is the code that identifies a cost type: SetKostenart on a cost loads the type
        ''' by this code, and ZusatzkostenItem.Kostenart reads it back from here.
        ''' </summary>
        Public Property Kostenart As String = ""
        Public Property Bezeichnung As String = ""
        Public Property Memo As String = ""
        Public Property Aktiv As Boolean = True
        Public Property MitRueckstellung As Boolean
        Public Property Preisfindung As Preisfindung
        Public Property Zuordnungsart As Zuordnungsart
        Public Property Umlageverfahren As Umlageverfahren
        Public Property Prioritaet As Short
        Public Property MindestgewichtVE As Decimal
        Public Property ZusatzkostenBereichId As Integer
        Public Property Sachkonto As String = ""
        Public Property Gegenkonto As String = ""
        Public Property Artikelnummer As String = ""
        Public Property Rechnungskostenart As String = ""

        ''' <summary>
        ''' Read-only Short view of the inherited Mandant value.
        ''' </summary>
        Public ReadOnly Property MandantId As Short
            Get
                Return Mandant
            End Get
        End Property

        ''' <summary>
        ''' MemberwiseClone gives a shallow copy, so the strings and value fields are independent
        ''' afterwards, but any reference-typed field would still be shared. ZusatzkostenItem.Clone
        ''' calls this so that a copied cost does not share its cost type object with the original.
        ''' </summary>
        Public Function Clone() As ZusatzkostenArtItem
            Return DirectCast(MemberwiseClone(), ZusatzkostenArtItem)
        End Function

    End Class

    ''' <summary>A cost area (abaZkBereiche).</summary>
    Public Class ZusatzkostenBereichItem
        Inherits StammdatenItem
        Public Property Bereich As String = ""
        Public Property Bezeichnung As String = ""
        Public Property Memo As String = ""
        Public Property Aktiv As Boolean = True
    End Class

    ''' <summary>A document kind assigned to a cost area (abaZkBerBelegarten).</summary>
    Public Class ZusatzkostenBereicheBelegartenItem
        Inherits StammdatenItem
        ''' <summary>
        ''' Links the document kind to its cost area by the area's id, in the same way as
        ''' ZusatzkostenArtItem.ZusatzkostenBereichId.
        ''' </summary>
        Public Property ZusatzkostenBereichId As Integer
        Public Property Belegkennzeichen As String = ""
    End Class

    ''' <summary>A delivery term assigned to a cost area (abaZkBerLieferbedingungen).</summary>
    Public Class ZusatzkostenBereicheLieferbedingungenItem
        Inherits StammdatenItem
        Public Property ZusatzkostenBereichId As Integer
        Public Property Lieferbedingung As String = ""
    End Class

    ''' <summary>A shipping type assigned to a cost area (abaZkBerVersandarten).</summary>
    Public Class ZusatzkostenBereicheVersandartenItem
        Inherits StammdatenItem
        Public Property ZusatzkostenBereichId As Integer
        Public Property Versandart As String = ""
    End Class

    ''' <summary>A cost account (abaZkKonten).</summary>
    Public Class ZusatzkostenKontoItem
        Inherits StammdatenItem
        Public Property Kto As String = ""
        Public Property KtoGruppe As String = ""
        Public Property Memo As String = ""
        Public Property Aktiv As Boolean = True
    End Class

    ''' <summary>An article's default cost of a cost account (abaZkKontenArtikel).</summary>
    Public Class ZusatzkostenKontoArtikelItem
        Inherits StammdatenItem
        Implements IKeyedItem

        Public Property ZusatzkostenKontoId As Integer
        Public Property Artikelnummer As String = ""
        Public Property Kostenart As String = ""
        Public Property Kreditor As String = ""
        Public Property Betrag As Decimal
        Public Property Prozentsatz As Decimal
        Public Property Sachkonto As String = ""
        Public Property Gegenkonto As String = ""
        Public Property Memo As String = ""
        Public Property Aktiv As Boolean = True

        ''' <summary>
        ''' The key leaves out ZusatzkostenKontoId, so entries of different accounts with the same
        ''' article and cost type get the same key, for example "4711|FRACHT".
        ''' </summary>
        Public ReadOnly Property CollectionKey As String Implements IKeyedItem.CollectionKey
            Get
                Return Artikelnummer & "|" & Kostenart
            End Get
        End Property

        ''' <summary>
        ''' Sets the inherited id first and then the owning account id, so that both ids of the
        ''' entry change in one call.
        ''' </summary>
        Public Overloads Sub SetId(newId As Integer, newZusatzkostenKontoId As Integer)
            SetId(newId)
            ZusatzkostenKontoId = newZusatzkostenKontoId
        End Sub

    End Class

    ''' <summary>A freight zone of a creditor (abaZkKredZonen).</summary>
    Public Class ZusatzkostenKreditorZonenItem
        Inherits StammdatenItem
        Public Property Kreditor As String = ""
        Public Property Zone As String = ""
        Public Property Bezeichnung As String = ""
        Public Property Memo As String = ""
    End Class

    ''' <summary>A postcode range of a freight zone (abaZkKredZonenPlz).</summary>
    Public Class ZusatzkostenKreditorZonenPlzItem
        Inherits StammdatenItem
        ''' <summary>
        ''' Id of the freight zone that this postcode range belongs to.
        ''' </summary>
        Public Property ZonenId As Integer
        Public Property Land As String = ""
        Public Property PlzVon As String = ""
        Public Property PlzBis As String = ""
        Public Property Memo As String = ""
    End Class

    ''' <summary>A price list of a freight zone (abaZkKredZonenPreislisten).</summary>
    Public Class ZusatzkostenKreditorZonenPreislistenItem
        Inherits StammdatenItem
        ''' <summary>
        ''' Id of the freight zone that this price list belongs to.
        ''' </summary>
        Public Property ZonenId As Integer
        Public Property Bezeichnung As String = ""
        Public Property Gruppe As String = ""
        ''' <summary>
        ''' Defaults to the day the object is created when it is not set.
        ''' </summary>
        Public Property GueltigVon As Date = Date.Today
        Public Property Preiseinheit As Short
        Public Property Memo As String = ""

        ''' <summary>The quantity the prices are given for: 10 to the power of Preiseinheit.</summary>
        Public ReadOnly Property Preisquotient As Integer
            Get
                ' 10 ^ Preiseinheit is a Double that CInt rounds: Preiseinheit 0 gives 1 and 2
                ' gives 100. Values of 10 or more exceed the Integer range and throw an
                ' OverflowException.
                Return CInt(10 ^ Preiseinheit)
            End Get
        End Property
    End Class

    ''' <summary>A price tier of a price list (abaZkKredZonenPreislistenPos): price of a cost type from a quantity on.</summary>
    Public Class ZusatzkostenKreditorZonenPreislistenPosItem
        Inherits StammdatenItem
        ''' <summary>
        ''' Id of the price list that holds this tier.
        ''' </summary>
        Public Property PreislistenId As Integer
        Public Property Kostenart As String = ""
        ''' <summary>
        ''' The tier's price applies from this quantity on.
        ''' </summary>
        Public Property AbMenge As Decimal
        Public Property Einzelpreis As Decimal
    End Class

End Namespace
