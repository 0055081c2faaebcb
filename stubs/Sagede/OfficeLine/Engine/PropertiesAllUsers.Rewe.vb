' Stand-in for the ERP host SDK's company-wide option of the accounting interface
' (Sagede.OfficeLine.Engine.PropertiesAllUsers.SchnittstelleRechnungswesenRechnungsuebergabe).
Namespace Sagede.OfficeLine.Engine

    Partial Public Class PropertiesAllUsers

        ''' <summary>How invoices go to accounting; 0 = not at all. Option 250100001 of HostProperties.</summary>
        Public ReadOnly Property SchnittstelleRechnungswesenRechnungsuebergabe As Short
            Get
                Return GetInt16(250100001)
            End Get
        End Property

    End Class

End Namespace
