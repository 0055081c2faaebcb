' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionStuecklisten.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionStuecklisten
        Inherits List(Of MdeBelegPosition)


    End Class

End Namespace
