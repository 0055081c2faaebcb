Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.Basic
Imports belnetor.Sage100.Wawi.Chargenkosten.Configuration
Imports belnetor.Sage100.Wawi.Chargenkosten.DataAccess
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities

Namespace belnetor.Sage100.Wawi.Chargenkosten.Logic

    ''' <summary>
    ''' Costs production orders from their feedback: the material taken at the cost of its batches (a produced batch
    ''' at the costs of its own order, a purchased one at its stored cost or the host's purchase price) plus the hours
    ''' reported at the work stations' rates (labour too when the settings say so). The cost per unit of the order's
    ''' finished quantity becomes the cost of the batch it produced.
    ''' </summary>
    Public Class AuftragKostenManager

        Private ReadOnly _mandant As Mandant
        Private ReadOnly _config As KostenConfig
        Private ReadOnly _message As Message

        Public Sub New(man As Mandant, config As KostenConfig, message As Message)
            _mandant = man
            _config = config
            _message = message
        End Sub

        ''' <summary>The orders to cost, by order id (FaBelID).</summary>
        Public ReadOnly Property AuftraegeKosten As New Dictionary(Of Integer, RmKosten)
        ''' <summary>Orders whose finished batch has no stock left are left out of the calculation.</summary>
        Public Property CalcChargenMitBestandOnly As Boolean

        Public Sub InitAuftrag(faBelId As Integer)
            AuftraegeKosten(faBelId) = New RmKosten With {.BelId = faBelId, .RueckmeldungTyp = nRueckmeldungsTyp.Fertigmeldung}
        End Sub

        ''' <summary>Costs every order given to InitAuftrag; not silent, the host's meter shows the progress.</summary>
        Public Sub CalculateAuftrage(silent As Boolean)
            Dim zeigen = Not silent AndAlso _message IsNot Nothing
            If zeigen Then _message.DoMeterInit("Fertigungsaufträge kalkulieren", AuftraegeKosten.Count)
            For Each id In AuftraegeKosten.Keys.ToList()
                Dim k = AuftraegeKosten(id)
                Calculate(k, New HashSet(Of Integer))
                If CalcChargenMitBestandOnly AndAlso ChargenKostenData.ReadBestand(_mandant, k.Artikelnummer, k.AuspraegungId, k.Charge) = 0D Then AuftraegeKosten.Remove(id)
                If zeigen Then _message.DoMeterUpdate()
            Next
            If zeigen Then _message.DoMeterRemove()
        End Sub

        ''' <summary>Stores the costs of the calculated orders and of the orders below them as the costs of their batches.</summary>
        Public Sub SaveCalculations(silent As Boolean)
            Dim con = _mandant.MainDevice.GenericConnection
            con.BeginTransaction()
            Try
                For Each k In AuftraegeKosten.Values
                    Save(k)
                Next
                con.CommitTransaction()
            Catch
                con.RollbackTransaction()
                Throw
            End Try
        End Sub

        Private Sub Save(k As RmKosten)
            For Each s In k.SubAuftrage.Values
                Save(s)
            Next
            If k.Charge <> "" Then ChargenKostenData.SaveKosten(_mandant, k)
        End Sub

        ''' <summary>
        ''' The costs of a batch: stored ones, else those of the order that produced it, else the host's purchase price
        ''' of the article (any supplier).
        ''' </summary>
        Public Function GetChargeKosten(artikel As String, auspraegungId As Integer, charge As String) As RmKosten
            Return GetChargeKosten(artikel, auspraegungId, charge, New HashSet(Of Integer))
        End Function

        Private Function GetChargeKosten(artikel As String, auspraegungId As Integer, charge As String, aufWeg As HashSet(Of Integer)) As RmKosten
            Dim k = If(charge = "", Nothing, ChargenKostenData.ReadKosten(_mandant, artikel, auspraegungId, charge))
            If k IsNot Nothing Then Return k
            Dim faBelId = If(charge = "", 0, ChargenKostenData.GetFaBelId(_mandant, artikel, auspraegungId, charge))
            If faBelId <> 0 AndAlso Not aufWeg.Contains(faBelId) Then
                k = New RmKosten With {.BelId = faBelId, .RueckmeldungTyp = nRueckmeldungsTyp.Fertigmeldung}
                Calculate(k, aufWeg)
                Return k
            End If
            Dim preis, rabatt As Decimal, einheit As Integer = 1
            Preise.GetEKEinzelpreis(_mandant, artikel, auspraegungId, "", 1D, preis, rabatt, einheit)
            Dim ek = Math.Round(preis * (1D - rabatt / 100D) / If(einheit = 0, 1, einheit), _config.Nachkommastellen)
            Return New RmKosten With {.Artikelnummer = artikel, .AuspraegungId = auspraegungId, .Charge = charge, .Preis = ek, .PreisEk = ek}
        End Function

        Private Sub Calculate(k As RmKosten, aufWeg As HashSet(Of Integer))
            aufWeg.Add(k.BelId)
            Dim fa As New Sagede.OfficeLine.Pps.Fertigungsauftrag.Fertigungsauftrag(_mandant)
            If fa.Load(k.BelId) Then
                k.Artikelnummer = fa.Artikelnummer
                k.AuspraegungId = fa.AuspraegungID
            End If
            Dim material, ap, lohn, stunden, menge As Decimal
            Dim start = Date.MaxValue
            k.SubAuftrage.Clear()
            For Each rm In ChargenKostenData.ReadRueckmeldungen(_mandant, k.BelId)
                If rm.MinDatumStart <> Date.MinValue AndAlso rm.MinDatumStart < start Then start = rm.MinDatumStart
                stunden += rm.AnzahlStunden
                ap += rm.KostenArbeitsplatz.GetValueOrDefault
                lohn += rm.KostenArbeitsplatzLohn.GetValueOrDefault
                Select Case rm.RueckmeldungTyp
                    Case nRueckmeldungsTyp.Fertigmeldung
                        menge += rm.Menge
                        If rm.Charge <> "" Then k.Charge = rm.Charge
                    Case nRueckmeldungsTyp.Materialentnahme
                        Dim ch = GetChargeKosten(rm.Artikelnummer, rm.AuspraegungId, rm.Charge, aufWeg)
                        material += Math.Round(rm.Menge * ch.Einzelkosten(), 2)
                        If ch.RueckmeldungTyp = nRueckmeldungsTyp.Fertigmeldung AndAlso ch.BelId <> 0 Then k.SubAuftrage(ch.BelId) = ch
                End Select
            Next
            If Not _config.MitLohnkosten Then lohn = 0D
            k.Menge = menge
            k.AnzahlStunden = stunden
            k.AnzahlStundenArbeitsplatz = stunden
            k.MinDatumStart = If(start = Date.MaxValue, Date.MinValue, start)
            k.KostenMaterial = material
            k.KostenArbeitsplatz = Math.Round(ap, 2)
            k.KostenArbeitsplatzLohn = Math.Round(lohn, 2)
            k.KostenGesamt = k.KostenMaterial + k.KostenArbeitsplatz + k.KostenArbeitsplatzLohn
            k.Preis = If(menge = 0D, 0D, Math.Round(k.KostenGesamt.Value / menge, _config.Nachkommastellen))
            k.IstApkostenBetriebGes = k.KostenArbeitsplatz.Value
            k.IstLokostenBetriebGes = k.KostenArbeitsplatzLohn.Value
            k.IstGesamtpreis = k.KostenGesamt.Value
            Dim gespeichert = If(k.Charge = "", Nothing, ChargenKostenData.ReadKosten(_mandant, k.Artikelnummer, k.AuspraegungId, k.Charge))
            If gespeichert IsNot Nothing AndAlso gespeichert.IstKostenManuell.GetValueOrDefault Then
                k.IstKostenManuell = True
                k.KostenManuell = gespeichert.KostenManuell
                k.KostenDifferenz = k.KostenManuell.GetValueOrDefault - k.Preis.Value
            End If
            aufWeg.Remove(k.BelId)
        End Sub

    End Class

End Namespace
