' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePosReferenzen.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePosReferenzen
        Inherits List(Of MdePositionReferenz)


    End Class

End Namespace
