' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegArtHelper.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegArtHelper

        Public Property LagerbuchungWirkung As Integer

    End Class

End Namespace
