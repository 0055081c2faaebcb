' Stand-in for the ERP host SDK's bin booking (Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung):
' the stock job and reference it belongs to, and saving it: one row per stock position in the host
' table KHKLagerplatzbuchungen, the quantity added to the bin's stock in KHKLagerplatzbestaende.
Namespace Sagede.OfficeLine.Wawi.LagerEngine

    Partial Public Class LagerplatzBuchung

        Public Property JobId As Integer
        Public Property Referenz As String = ""

        Public Function Save() As Boolean
            Dim con = Mandant.MainDevice.GenericConnection
            If Handle = 0 Then Handle = Mandant.GetTan("KHKLagerplatzbuchungen")
            For Each p In LagerPositionen
                Dim platz = If(p.PlatzHandle <> 0, p.PlatzHandle, p.PlatzId)
                Dim ins = con.CreateSqlStringCommand("INSERT INTO KHKLagerplatzbuchungen (Mandant, BuchungID, JobID, Bewegungsart, Artikelnummer, AuspraegungID, PlatzID, Menge, Buchungsdatum, Referenz) VALUES (@Mandant, @ID, @Job, @Art, @Artikel, @Ausp, @Platz, @Menge, @Datum, @Ref)")
                ins.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                ins.AppendInParameter("ID", GetType(Integer), Handle)
                ins.AppendInParameter("Job", GetType(Integer), JobId)
                ins.AppendInParameter("Art", GetType(String), Bewegungsart)
                ins.AppendInParameter("Artikel", GetType(String), Artikelnummer)
                ins.AppendInParameter("Ausp", GetType(Integer), AuspraegungId)
                ins.AppendInParameter("Platz", GetType(Integer), platz)
                ins.AppendInParameter("Menge", GetType(Decimal), p.MengeBasis)
                ins.AppendInParameter("Datum", GetType(Date), Buchungsdatum)
                ins.AppendInParameter("Ref", GetType(String), Referenz)
                ins.ExecuteNonQuery()
                Dim upd = con.CreateSqlStringCommand("UPDATE KHKLagerplatzbestaende SET Bestand = Bestand + @Menge WHERE Mandant = @Mandant AND Artikelnummer = @Artikel AND AuspraegungID = @Ausp AND PlatzID = @Platz")
                upd.AppendInParameter("Menge", GetType(Decimal), p.MengeBasis)
                upd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                upd.AppendInParameter("Artikel", GetType(String), Artikelnummer)
                upd.AppendInParameter("Ausp", GetType(Integer), AuspraegungId)
                upd.AppendInParameter("Platz", GetType(Integer), platz)
                If upd.ExecuteNonQuery() = 0 Then
                    Dim neu = con.CreateSqlStringCommand("INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (@Mandant, @Artikel, @Ausp, @Platz, @Menge)")
                    neu.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                    neu.AppendInParameter("Artikel", GetType(String), Artikelnummer)
                    neu.AppendInParameter("Ausp", GetType(Integer), AuspraegungId)
                    neu.AppendInParameter("Platz", GetType(Integer), platz)
                    neu.AppendInParameter("Menge", GetType(Decimal), p.MengeBasis)
                    neu.ExecuteNonQuery()
                End If
            Next
            Return True
        End Function

    End Class

End Namespace
