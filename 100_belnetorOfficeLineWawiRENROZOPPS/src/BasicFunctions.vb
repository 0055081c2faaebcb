' Basic functions of the production extensions.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine

Public Class BasicFunctions

    ''' <summary>All material lines of the order take their material from the bin.</summary>
    Public Shared Sub SetLagerplatzEntnahme(man As Mandant, fa As Beleg, lagerplatzId As Integer)
        For Each p In fa.Positionen
            p.PlatzID = lagerplatzId
        Next
        fa.Save()
    End Sub

    ''' <summary>Keeps today's stock of every article and bin as a stock count.</summary>
    Public Shared Sub SaveLagerbestaendeHistorisch(man As Mandant)
        SqlPps.Command(man, "INSERT INTO abaLagerbestaendeHistorie (Mandant, Datum, Artikelnummer, AuspraegungID, PlatzID, Bestand) SELECT Mandant, @Datum, Artikelnummer, AuspraegungID, PlatzID, Bestand FROM KHKLagerplatzbestaende WHERE Mandant = @Mandant",
                       "Datum", Date.Now).ExecuteNonQuery()
    End Sub

    ''' <summary>The article feedback of the feedback's article: the given one when it is for that article, else a new one.</summary>
    Public Shared Function GetArtikelRueckmeldung(rm As Rueckmeldung, artRm As ArtikelRueckmeldung) As ArtikelRueckmeldung
        If artRm IsNot Nothing AndAlso artRm.Artikelnummer = rm.Artikelnummer AndAlso artRm.AuspraegungID = rm.AuspraegungId Then Return artRm
        Dim neu As New ArtikelRueckmeldung()
        neu.Initialize(rm.Mandant, rm.Artikelnummer, rm.AuspraegungId, 0)
        Return neu
    End Function

    Public Shared Sub ResetGesamtFmKennzeichen(man As Mandant, faBelId As Integer)
        SqlPps.SetGesamtFmKennzeichen(man, faBelId, False)
    End Sub

    ''' <summary>
    ''' Turns the production proposals of the MRP batch (article and due-date range; optionally only articles
    ''' with a routing) into production orders and takes them off the batch.
    ''' </summary>
    Public Shared Sub UebernahmeIFAuftraegeInFaBelege(man As Mandant, artikelVon As String, artikelBis As String, lieferdatumVon As Date, lieferdatumBis As Date, nurArtikelMitRessListe As Boolean)
        Dim sql = "SELECT d.DispoStapelPosId, d.Artikelnummer, d.AuspraegungID, d.MengeBasis FROM KHKPpsDispoStapel d WHERE d.Mandant = @Mandant AND d.Artikelnummer >= @Von AND d.Artikelnummer <= @Bis AND d.Bedarfstermin >= @DatVon AND d.Bedarfstermin <= @DatBis"
        If nurArtikelMitRessListe Then sql &= " AND EXISTS (SELECT 1 FROM KHKPpsRessourcenkopf r WHERE r.Mandant = d.Mandant AND r.Artikelnummer = d.Artikelnummer AND r.AuspraegungID = d.AuspraegungID)"
        Dim vorschlaege As New List(Of Object())
        Using r = SqlPps.Command(man, sql, "Von", artikelVon, "Bis", artikelBis, "DatVon", lieferdatumVon, "DatBis", lieferdatumBis).ExecuteReader()
            While r.Read()
                vorschlaege.Add({r.GetInt32("DispoStapelPosId"), r.GetString("Artikelnummer"), r.GetInt32("AuspraegungID"), r.GetDecimal("MengeBasis")})
            End While
        End Using
        For Each v In vorschlaege
            Dim fa As New Beleg(man) With {.Artikelnummer = CStr(v(1)), .AuspraegungID = CInt(v(2)), .Menge = CDec(v(3))}
            fa.Save()
            SqlPps.Command(man, "DELETE FROM KHKPpsDispoStapel WHERE Mandant = @Mandant AND DispoStapelPosId = @ID", "ID", v(0)).ExecuteNonQuery()
        Next
    End Sub

End Class
