Imports Sagede.OfficeLine.Engine

Namespace belnetor.Sage100.Wawi.Chargenkosten.Configuration

    ''' <summary>The company's costing settings (abaChargenKostenKonfig).</summary>
    Public Class KostenConfig

        Public Sub New(man As Mandant)
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT MitLohnkosten, Nachkommastellen FROM abaChargenKostenKonfig WHERE Mandant = @Mandant")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            Using r = cmd.ExecuteReader()
                If r.Read() Then
                    MitLohnkosten = r.GetBoolean("MitLohnkosten")
                    Nachkommastellen = r.GetInt16("Nachkommastellen")
                End If
            End Using
        End Sub

        ''' <summary>Whether the labour costs of the work stations count into a production order's costs.</summary>
        Public Property MitLohnkosten As Boolean = True
        ''' <summary>Decimals of the costs per unit.</summary>
        Public Property Nachkommastellen As Integer = 4

    End Class

End Namespace
