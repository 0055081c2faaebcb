' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePosRefPaletten.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePosRefPaletten
        Inherits List(Of MdePositionRefPal)


    End Class

End Namespace
