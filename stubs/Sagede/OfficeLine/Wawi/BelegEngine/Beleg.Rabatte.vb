' Stand-in for the ERP host SDK's document engine (Sagede.OfficeLine.Wawi.BelegEngine.Beleg and
' BelegPosition): the document's two discounts, the line's discount and its cost price. Values are held only.
Namespace Sagede.OfficeLine.Wawi.BelegEngine

    Partial Public Class Beleg

        Private ReadOnly _rabatte(2) As Decimal

        ''' <summary>Document discount 1 or 2 in percent.</summary>
        Public Property Rabatt(index As Short) As Decimal
            Get
                Return _rabatte(index)
            End Get
            Set(value As Decimal)
                _rabatte(index) = value
            End Set
        End Property

    End Class

    Partial Public Class BelegPosition

        ''' <summary>The line's discount in percent.</summary>
        Public Property Rabatt As Decimal
        ''' <summary>The line's cost price per unit.</summary>
        Public Property Einstandspreis As Decimal

    End Class

End Namespace
