Imports Sagede.OfficeLine.Wawi.BelegEngine

Namespace belnetor.Sage100.Wawi.Konditionen.Entities

    ''' <summary>One condition of a document line: a discount (positive percentage) or surcharge (negative) on its level.</summary>
    Public Class KonditionAbfItem
        Public Property Ebene As Short
        Public Property Bezeichnung As String = ""
        Public Property Prozentsatz As Decimal
        ''' <summary>The amount per unit the condition takes off the price (negative for a surcharge), set by Recalc.</summary>
        Public Property Betrag As Decimal
    End Class

    ''' <summary>The conditions of one document line, in level order, and the unit price they leave.</summary>
    Public Class KonditionenAbfItem
        Inherits List(Of KonditionAbfItem)

        Public Sub New(position As BelegPosition)
            BelegPosition = position
        End Sub

        Public ReadOnly Property BelegPosition As BelegPosition
        ''' <summary>The quantity of the line's group the conditions were chosen for.</summary>
        Public Property GruppenMenge As Decimal
        ''' <summary>The unit price after all conditions, set by Recalc.</summary>
        Public Property Ergebnis As Decimal
    End Class

End Namespace
