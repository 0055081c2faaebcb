' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegResult.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegResult

        Public Property Key As String
        Public Property Type As MdeEnum.MdeResultTyp

    End Class

End Namespace
