' Stand-in for the ERP host SDK's document line (Sagede.OfficeLine.Wawi.BelegEngine.BelegPosition): the
' line's weight, held like its other values.
Namespace Sagede.OfficeLine.Wawi.BelegEngine

    Partial Public Class BelegPosition

        ''' <summary>The weight of the line's whole quantity in kg.</summary>
        Public Property Gewicht As Decimal

    End Class

End Namespace
