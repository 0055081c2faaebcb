Namespace belnetor.Sage100.Wawi.Chargenkosten.Entities

    ''' <summary>The cost figures of a batch or feedback; a value not determined stays Nothing.</summary>
    Public Class KostenBaseItem
        Public Property AnzahlStundenArbeitsplatz As Decimal?
        Public Property AnzahlStundenStillstand As Decimal?
        ''' <summary>Cost per unit.</summary>
        Public Property Preis As Decimal?
        Public Property PreisEk As Decimal?
        Public Property PreisLager As Decimal?
        Public Property PreisVk As Decimal?
        Public Property KostenArbeitsplatz As Decimal?
        Public Property KostenArbeitsplatzLohn As Decimal?
        Public Property KostenStillstand As Decimal?
        Public Property KostenStillstandLohn As Decimal?
        Public Property KostenFremdfertigung As Decimal?
        Public Property KostenWerkzeug As Decimal?
        Public Property KostenVerschnitt As Decimal?
        Public Property KostenKosten As Decimal?
        Public Property KostenMaterial As Decimal?
        Public Property Zusatzkosten As Decimal?
        Public Property KostenGesamt As Decimal?
        Public Property IstKostenManuell As Boolean?
        ''' <summary>Manual cost per unit; replaces Preis while IstKostenManuell.</summary>
        Public Property KostenManuell As Decimal?
        ''' <summary>Manual cost per unit less the computed one.</summary>
        Public Property KostenDifferenz As Decimal?

        ''' <summary>The cost per unit that counts: the manual one when set, else Preis.</summary>
        Public Function Einzelkosten() As Decimal
            Return If(IstKostenManuell.GetValueOrDefault, KostenManuell.GetValueOrDefault, Preis.GetValueOrDefault)
        End Function
    End Class

End Namespace
