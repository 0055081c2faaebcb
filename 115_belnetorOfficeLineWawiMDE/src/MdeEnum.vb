' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeEnum.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeEnum

        Public Const MDE_KONTOART_IDENT_KREDITOR_MDE As String = "K"
        Public Const MDE_KONTOART_IDENT_DEBITOR_MDE As String = "D"

        ''' <summary>The identifier the company's supplier accounts begin with (the host's setting).</summary>
        Public Shared Function MDE_KONTOART_IDENT_KREDITOR_OL(man As Sagede.OfficeLine.Engine.Mandant) As Object
            Return man.PropertyManager.PropertiesAllUsers.KontoartIdentKreditor
        End Function
        ''' <summary>The identifier the company's customer accounts begin with (the host's setting).</summary>
        Public Shared Function MDE_KONTOART_IDENT_DEBITOR_OL(man As Sagede.OfficeLine.Engine.Mandant) As Object
            Return man.PropertyManager.PropertiesAllUsers.KontoartIdentDebitor
        End Function

    End Class

End Namespace
