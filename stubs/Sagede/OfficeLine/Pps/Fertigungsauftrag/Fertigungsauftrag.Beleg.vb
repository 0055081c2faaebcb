' Stand-in for the ERP host SDK's production order document (Sagede.OfficeLine.Pps.Fertigungsauftrag.Beleg):
' the order with its reported quantity, state, work station, planned start and material lines (host tables
' KHKPpsFertigungsauftraege, KHKPpsFaPositionen); Load reads them, Save writes a new order or updates a held one.
Namespace Sagede.OfficeLine.Pps.Fertigungsauftrag

    Partial Public Class Fertigungsauftrag
        ''' <summary>Quantity reported finished so far.</summary>
        Public Property Istmenge As Decimal
        ''' <summary>0 open, 1 finished.</summary>
        Public Property Status As Short
        Public Property Lagerkennung As String = ""
        ''' <summary>Work station; Nothing when the order has none.</summary>
        Public Property Arbeitsplatz As String
        Public Property Sollstarttermin As Date?
    End Class

    Public Class Beleg
        Inherits Fertigungsauftrag

        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            MyBase.New(mandant)
        End Sub

        Public ReadOnly Property Positionen As New List(Of BelegPosition)

        Public Shadows Function Load(belegHandle As Integer) As Boolean
            If Not MyBase.Load(belegHandle) Then Return False
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Istmenge, Status, Lagerkennung, Arbeitsplatz, Sollstarttermin FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID = @FaBelID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), belegHandle)
            Using r = cmd.ExecuteReader()
                r.Read()
                Istmenge = r.GetDecimal("Istmenge")
                Status = r.GetInt16("Status")
                Lagerkennung = r.GetString("Lagerkennung")
                Arbeitsplatz = If(r.IsDBNull("Arbeitsplatz"), Nothing, r.GetString("Arbeitsplatz"))
                Sollstarttermin = If(r.IsDBNull("Sollstarttermin"), New Date?, r.GetDateTime("Sollstarttermin"))
            End Using
            Positionen.Clear()
            cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT * FROM KHKPpsFaPositionen WHERE Mandant = @Mandant AND FaBelID = @FaBelID ORDER BY Position")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), belegHandle)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Positionen.Add(New BelegPosition(Me) With {.Position = r.GetInt32("Position"), .Artikelnummer = r.GetString("Artikelnummer"), .AuspraegungID = r.GetInt32("AuspraegungID"), .Menge = r.GetDecimal("Menge"), .Istmenge = r.GetDecimal("Istmenge"), .PlatzID = r.GetInt32("PlatzID")})
                End While
            End Using
            Return True
        End Function

        ''' <summary>Inserts a new order (BelegHandle 0) or updates the held one; the material lines are written anew.</summary>
        Public Shadows Function Save() As Boolean
            Dim con = Mandant.MainDevice.GenericConnection
            If BelegHandle = 0 Then MyBase.Save()
            Dim cmd = con.CreateSqlStringCommand("UPDATE KHKPpsFertigungsauftraege SET Menge = @Menge, Istmenge = @Ist, Status = @Status, Lagerkennung = @Lager, Arbeitsplatz = @Ap, Sollstarttermin = @Start WHERE Mandant = @Mandant AND FaBelID = @FaBelID")
            cmd.AppendInParameter("Menge", GetType(Decimal), Menge)
            cmd.AppendInParameter("Ist", GetType(Decimal), Istmenge)
            cmd.AppendInParameter("Status", GetType(Short), Status)
            cmd.AppendInParameter("Lager", GetType(String), Lagerkennung)
            cmd.AppendInParameter("Ap", GetType(String), Arbeitsplatz)
            cmd.AppendInParameter("Start", GetType(Date), Sollstarttermin)
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), BelegHandle)
            cmd.ExecuteNonQuery()
            cmd = con.CreateSqlStringCommand("DELETE FROM KHKPpsFaPositionen WHERE Mandant = @Mandant AND FaBelID = @FaBelID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), BelegHandle)
            cmd.ExecuteNonQuery()
            For Each p In Positionen
                cmd = con.CreateSqlStringCommand("INSERT INTO KHKPpsFaPositionen (Mandant, FaBelID, Position, Artikelnummer, AuspraegungID, Menge, Istmenge, PlatzID) VALUES (@Mandant, @FaBelID, @Pos, @Art, @Ausp, @Menge, @Ist, @Platz)")
                cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                cmd.AppendInParameter("FaBelID", GetType(Integer), BelegHandle)
                cmd.AppendInParameter("Pos", GetType(Integer), p.Position)
                cmd.AppendInParameter("Art", GetType(String), p.Artikelnummer)
                cmd.AppendInParameter("Ausp", GetType(Integer), p.AuspraegungID)
                cmd.AppendInParameter("Menge", GetType(Decimal), p.Menge)
                cmd.AppendInParameter("Ist", GetType(Decimal), p.Istmenge)
                cmd.AppendInParameter("Platz", GetType(Integer), p.PlatzID)
                cmd.ExecuteNonQuery()
            Next
            Return True
        End Function
    End Class

    ''' <summary>A material line of the production order.</summary>
    Public Class BelegPosition
        Public Sub New(parent As Beleg)
            Me.Parent = parent
        End Sub
        Public ReadOnly Property Parent As Beleg
        Public Property Position As Integer
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungID As Integer
        Public Property Menge As Decimal
        Public Property Istmenge As Decimal
        Public Property PlatzID As Integer
    End Class

End Namespace
