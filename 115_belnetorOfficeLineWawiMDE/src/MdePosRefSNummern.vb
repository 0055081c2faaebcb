' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePosRefSNummern.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePosRefSNummern
        Inherits List(Of MdePositionRefSn)


    End Class

End Namespace
