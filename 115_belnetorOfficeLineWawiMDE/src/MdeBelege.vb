' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelege.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelege
        Inherits List(Of MdeBeleg)


    End Class

End Namespace
