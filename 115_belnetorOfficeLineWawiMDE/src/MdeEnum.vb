' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeEnum.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeEnum

        Public Const MDE_KONTOART_IDENT_KREDITOR_MDE As String = "K"
        Public Const MDE_KONTOART_IDENT_DEBITOR_MDE As String = "D"

        Public Shared Function MDE_KONTOART_IDENT_KREDITOR_OL(man As Sagede.OfficeLine.Engine.Mandant) As Object
            Throw New NotImplementedException()
        End Function
        Public Shared Function MDE_KONTOART_IDENT_DEBITOR_OL(man As Sagede.OfficeLine.Engine.Mandant) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
