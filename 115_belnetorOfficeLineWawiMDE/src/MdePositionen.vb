' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionen.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionen
        Inherits List(Of MdeBelegPosition)


    End Class

End Namespace
