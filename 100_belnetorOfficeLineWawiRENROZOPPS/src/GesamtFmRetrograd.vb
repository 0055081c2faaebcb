' Complete finish report with retrograde material issue: the open quantity of a production order is
' reported finished (host finish report through the integration library's GesamtFm), its open material
' is issued afterwards (one material issue per line), and the order can be finished.
Imports belnetor.Sage100.Integration.Pps
Imports belnetor.Shared.FromSage
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine
Imports Sagede.OfficeLine.Shared

Public Class GesamtFmRetrograd

    Private ReadOnly _mandant As Mandant

    Public Sub New()
    End Sub

    Public Sub New(man As Mandant)
        _mandant = man
    End Sub

    Public ReadOnly Property Errors As New ApplicationStateInfo

    ''' <summary>All open orders in the id range, each finished.</summary>
    Public Sub ProcessGesamtFertigMeldung(faBelIdFrom As Integer, faBelIdTo As Integer)
        For Each id In SqlPps.OffeneFaBelIds(_mandant, faBelIdFrom, faBelIdTo)
            ProcessGesamtFertigMeldung(id, False, True)
        Next
    End Sub

    Public Sub ProcessGesamtFertigMeldung(faBelId As Integer, mitUnterbaugruppen As Boolean, faBeenden As Boolean)
        Dim anzahlFehler = Errors.Count
        ValidateGesamtMA(faBelId, mitUnterbaugruppen)
        If Errors.Count > anzahlFehler Then Return
        Dim manager As New FaBelegManager()
        Dim fa = manager.GetFaBeleg(_mandant, faBelId)
        Dim offen = fa.Menge - fa.Istmenge
        Dim fm = manager.PrepareGesamtRueckmeldung(_mandant, faBelId, offen, mitUnterbaugruppen, faBeenden)
        fm.Execute()
        For Each p In fa.Positionen.Where(Function(x) x.Menge > x.Istmenge)
            Dim ma As New Rueckmeldung(_mandant) With {.RueckmeldungTyp = RueckmeldungType.RUM_Materialentnahme, .FaBelID = faBelId, .Artikelnummer = p.Artikelnummer, .AuspraegungId = p.AuspraegungID, .Menge = p.Menge - p.Istmenge}
            If Not ma.Save() Then
                ma.Errors.CopyTo(Errors)
                Return
            End If
            SqlPps.LagerbestaendeHistorischBuchungSaveCommand(_mandant, ma).ExecuteNonQuery()
            p.Istmenge = p.Menge
        Next
        fa.Istmenge = fa.Menge
        If faBeenden Then fa.Status = 1
        fa.Save()
        SqlPps.SetGesamtFmKennzeichen(_mandant, faBelId, True)
    End Sub

    ''' <summary>
    ''' Checks that the order is open with a quantity left and that the stock covers its open material
    ''' (at the line's bin, or in total when the line has none); each shortage is one error.
    ''' </summary>
    Public Sub ValidateGesamtMA(faBelId As Integer, mitUnterbaugruppen As Boolean)
        Dim fa As New Beleg(_mandant)
        If Not fa.Load(faBelId) Then
            Errors.AppendError(1, "Fertigungsauftrag " & faBelId & " nicht vorhanden")
            Return
        End If
        If fa.Status <> 0 OrElse fa.Menge <= fa.Istmenge Then
            Errors.AppendError(2, "Fertigungsauftrag " & faBelId & " hat keine offene Menge")
            Return
        End If
        For Each p In fa.Positionen.Where(Function(x) x.Menge > x.Istmenge)
            Dim bestand = SqlPps.Bestand(_mandant, p.Artikelnummer, p.AuspraegungID, p.PlatzID)
            If bestand < p.Menge - p.Istmenge Then
                Errors.AppendError(3, "Fertigungsauftrag " & faBelId & ", Material " & p.Artikelnummer & ": Bestand " & bestand & " reicht nicht für " & (p.Menge - p.Istmenge))
            End If
        Next
    End Sub

End Class
