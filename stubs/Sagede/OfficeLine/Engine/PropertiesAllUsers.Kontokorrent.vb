' Stand-in for the ERP host SDK's company-wide options of the customer and supplier accounts
' (Sagede.OfficeLine.Engine.PropertiesAllUsers): the identifier each account number of a kind begins with.
Namespace Sagede.OfficeLine.Engine

    Partial Public Class PropertiesAllUsers

        ''' <summary>Identifier of customer accounts: option 250000011 of HostProperties, "D" when not set.</summary>
        Public ReadOnly Property KontoartIdentDebitor As String
            Get
                Return If(_manager.GetValue(250000011), "D").ToString()
            End Get
        End Property

        ''' <summary>Identifier of supplier accounts: option 250000012 of HostProperties, "K" when not set.</summary>
        Public ReadOnly Property KontoartIdentKreditor As String
            Get
                Return If(_manager.GetValue(250000012), "K").ToString()
            End Get
        End Property

    End Class

End Namespace
