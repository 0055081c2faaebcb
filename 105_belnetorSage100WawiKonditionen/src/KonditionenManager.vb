Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Konditionen.Entities

Namespace belnetor.Sage100.Wawi.Konditionen

    ''' <summary>
    ''' Computes the conditions of a document line and checks the document's grouping. Lines of one article
    ''' (and variant) form a group: tiered conditions (MengeAb) count the group's whole quantity.
    ''' </summary>
    Public Class KonditionenManager

        Friend Sub New(man As Mandant, beleg As Beleg, position As BelegPosition, konditionen As KonditionenAbfItem)
            Mandant = man
            Me.Beleg = beleg
            BelegPosition = position
            Me.Konditionen = konditionen
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property Beleg As Beleg
        Public ReadOnly Property BelegPosition As BelegPosition
        Public ReadOnly Property Konditionen As KonditionenAbfItem

        ''' <summary>
        ''' Level by level from the line's unit price: the conditions of one level all take their percentage of
        ''' the price the lower levels left. The line's discount becomes the share all conditions take off.
        ''' </summary>
        Public Sub Recalc()
            Dim preis = BelegPosition.Einzelpreis
            Dim wert = preis
            For Each ebene In Konditionen.GroupBy(Function(k) k.Ebene).OrderBy(Function(g) g.Key)
                Dim basis = wert
                For Each k In ebene
                    k.Betrag = Math.Round(basis * k.Prozentsatz / 100D, 4)
                    wert -= k.Betrag
                Next
            Next
            Konditionen.Ergebnis = wert
            BelegPosition.Rabatt = If(preis = 0D, 0D, Math.Round((preis - wert) / preis * 100D, 4))
        End Sub

        ''' <summary>The lines of one group must share their unit, else their quantities cannot be added up.</summary>
        Public Function ValidateGrouping() As Boolean
            Dim gueltig = True
            For Each gruppe In Beleg.Positionen.Where(Function(p) p.Artikelnummer <> "").GroupBy(Function(p) GruppenSchluessel(p))
                If gruppe.Select(Function(p) p.Mengeneinheit.ToUpperInvariant()).Distinct().Count() > 1 Then
                    Beleg.Errors.AppendError(25300, "Die Positionen des Artikels " & gruppe.First().Artikelnummer & " haben verschiedene Mengeneinheiten.")
                    gueltig = False
                End If
            Next
            Return gueltig
        End Function

        Private Shared Function GruppenSchluessel(p As BelegPosition) As String
            Return p.Artikelnummer.ToUpperInvariant() & "|" & p.AuspraegungId
        End Function

        ''' <summary>The quantity of the line's group on its document.</summary>
        Friend Shared Function GruppenMenge(position As BelegPosition) As Decimal
            Return position.Parent.Positionen.Where(Function(p) GruppenSchluessel(p) = GruppenSchluessel(position)).Sum(Function(p) p.Menge)
        End Function

    End Class

End Namespace
