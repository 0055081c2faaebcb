' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePosRefChargen.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePosRefChargen
        Inherits List(Of MdePositionRefCh)


    End Class

End Namespace
