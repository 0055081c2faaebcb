' Stand-in for the ERP host SDK's production order (Sagede.OfficeLine.Pps.Fertigungsauftrag):
' the order's document handle and its article, read from the host table KHKPpsFertigungsauftraege.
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

    End Class

End Namespace
