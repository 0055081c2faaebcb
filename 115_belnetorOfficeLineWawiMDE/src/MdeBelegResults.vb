' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegResults.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegResults
        Inherits List(Of MdeBelegResult)


    End Class

End Namespace
