' Stand-in for the ERP host SDK's production order (Sagede.OfficeLine.Pps.Fertigungsauftrag):
' the order's document handle, its article and quantity, read from and saved to the host table
' KHKPpsFertigungsauftraege.
Namespace Sagede.OfficeLine.Pps.Fertigungsauftrag

    Public Class Fertigungsauftrag

        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            Me.Mandant = mandant
        End Sub

        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
        Public Property BelegHandle As Integer
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungID As Integer
        Public Property Menge As Decimal

        ''' <summary>Reads the order with the document handle; False when there is none.</summary>
        Public Function Load(belegHandle As Integer) As Boolean
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT * FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID = @FaBelID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), belegHandle)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return False
                Me.BelegHandle = belegHandle
                Artikelnummer = r.GetString("Artikelnummer")
                AuspraegungID = r.GetInt32("AuspraegungID")
                Menge = r.GetDecimal("Menge")
            End Using
            Return True
        End Function

        ''' <summary>Writes a new order; it gets its document handle first.</summary>
        Public Function Save() As Boolean
            If BelegHandle = 0 Then BelegHandle = Mandant.GetTan("KHKPpsFertigungsauftraege")
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, AuspraegungID, Menge) VALUES (@Mandant, @FaBelID, @Art, @Ausp, @Menge)")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), BelegHandle)
            cmd.AppendInParameter("Art", GetType(String), Artikelnummer)
            cmd.AppendInParameter("Ausp", GetType(Integer), AuspraegungID)
            cmd.AppendInParameter("Menge", GetType(Decimal), Menge)
            cmd.ExecuteNonQuery()
            Return True
        End Function

    End Class

End Namespace
