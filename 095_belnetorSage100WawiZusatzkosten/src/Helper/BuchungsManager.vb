Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Rewe
Imports Sagede.OfficeLine.Rewe.Buchungsautomat
Imports Sagede.OfficeLine.Shared
Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Helper

    ''' <summary>The posting entered in the posting entry that releases accruals: its accounts, amount, date and memo.</summary>
    Public Class ZusatzkostenBuchungsErfassung

        Public Property Tan As Integer
        Public Property KontoSoll As Konto
        Public Property KontoHaben As Konto
        Public Property BuchungsbetragEw As Decimal
        Public Property Buchungsdatum As Date
        Public Property Buchungsmemo As String = ""

        Public Sub Initialize(tan As Integer, kontoSoll As Konto, kontoHaben As Konto, buchungsbetragEw As Decimal, buchungsdatum As Date, buchungsmemo As String)
            Me.Tan = tan
            Me.KontoSoll = kontoSoll
            Me.KontoHaben = kontoHaben
            Me.BuchungsbetragEw = buchungsbetragEw
            Me.Buchungsdatum = buchungsdatum
            Me.Buchungsmemo = buchungsmemo
        End Sub

        Public Sub Dispose()
        End Sub

    End Class

    ''' <summary>
    ''' Releases a creditor's cost accruals in the posting entry: reads the open accruals, creates release
    ''' bookings (each with the posting accrual account to the posting's account), checks them against the
    ''' posting and stores them with the entry.
    ''' </summary>
    Public Class BuchungsManager

        Private _mandant As Mandant
        Private _erfassungsId As Integer
        Private ReadOnly _rueckstellungenOp As New ZusatzkostenRueckstellungenCollection
        Private ReadOnly _buchungen As New ZusatzkostenRueckstellungsBuchungenCollection

        Public Property Errors As New ApplicationStateInfo
        Public ReadOnly Property Buchung As Buchung
        Public ReadOnly Property ZkBuchungsErfassung As ZusatzkostenBuchungsErfassung
        ''' <summary>The accrual postings (cost account to accrual account) of the accruals read.</summary>
        Public ReadOnly Property Rueckstellungen As New Buchungen
        ''' <summary>The release postings (accrual account to the posting's account) of the release bookings.</summary>
        Public ReadOnly Property Aufloesungen As New Buchungen

        Public Sub Initialize(man As Mandant, buchung As Buchung, zkBuchungsErfassung As ZusatzkostenBuchungsErfassung)
            _mandant = man
            _Buchung = buchung
            _ZkBuchungsErfassung = zkBuchungsErfassung
        End Sub

        ''' <summary>The accruals of the posting's creditor (or the given one), open ones only unless auchAusgebuchte.</summary>
        Public Sub ReadKreditorRueckstellungen(auchAusgebuchte As Boolean, Optional kreditor As String = Nothing)
            _rueckstellungenOp.Clear()
            Rueckstellungen.Clear()
            For Each r In ZusatzkostenRueckstellungenData.KreditorZusatzkostenRueckstellungen(_mandant, If(kreditor, Buchung.Konto), auchAusgebuchte)
                _rueckstellungenOp.Add(r)
                Rueckstellungen.Add(NeueBuchung(r.Sachkonto, r.Gegenkonto, r.BetragOffen, r.Datum, "Rückstellung " & r.Kostenart))
            Next
        End Sub

        Private Function NeueBuchung(konto As String, gegenkonto As String, betrag As Decimal, datum As Date, text As String) As BuchungsItem
            Dim item As New BuchungsItem
            item.Initialize(New Buchung(_mandant) With {.Konto = konto, .Gegenkonto = gegenkonto, .BetragEw = betrag, .Buchungsdatum = datum, .Buchungstext = text})
            Return item
        End Function

        ''' <summary>A release booking of the amount for the accrual, with its release posting.</summary>
        Public Function CreateAufloesungsBuchung(rueckstellungId As Integer, betragEw As Decimal, buchungsdatum As Date) As ZusatzkostenRueckstellungsBuchungenItem
            Dim r = If(_rueckstellungenOp.FirstOrDefault(Function(x) x.Id = rueckstellungId), ZusatzkostenRueckstellungenData.Get(Of ZusatzkostenRueckstellungenItem)(_mandant, rueckstellungId, True))
            If r Is Nothing Then
                Errors.AppendError(25130, "Rückstellung " & rueckstellungId & " nicht gefunden")
                Return Nothing
            End If
            Dim item As New ZusatzkostenRueckstellungsBuchungenItem With {.Mandant = _mandant.Id, .RueckstellungId = r.Id, .ErfassungsId = _erfassungsId, .BetragEw = betragEw, .Buchungsdatum = buchungsdatum}
            _buchungen.Add(item)
            Aufloesungen.Add(NeueBuchung(r.Gegenkonto, If(Buchung Is Nothing, "", Buchung.Konto), betragEw, buchungsdatum, "Auflösung Rückstellung " & r.Kostenart))
            Return item
        End Function

        ''' <summary>Releases the amount of the accrual; opAusbuchen closes the accrual with it, whatever stays open.</summary>
        Public Sub CreateAufloesungsBuchungen(rueckstellungsOpId As Integer, betragEw As Decimal, buchungsdatum As Date, opAusbuchen As Boolean)
            Dim item = CreateAufloesungsBuchung(rueckstellungsOpId, betragEw, buchungsdatum)
            If item IsNot Nothing Then item.Ausbuchen = opAusbuchen
        End Sub

        Public Function ToZusatzkostenRueckstellungenCollection() As ZusatzkostenRueckstellungenCollection
            Return _rueckstellungenOp
        End Function

        Public Function ToZusatzkostenRueckstellungsBuchungenCollection() As ZusatzkostenRueckstellungsBuchungenCollection
            Return _buchungen
        End Function

        ''' <summary>
        ''' The release bookings must add up to the posting's amount and none may release more than stays open
        ''' of its accrual (counting the other entries' bookings).
        ''' </summary>
        Public Function ValidateAufloesungsbuchungenToBuchungserfassung() As Boolean
            Dim ok = True
            If ZkBuchungsErfassung IsNot Nothing AndAlso _buchungen.Sum(Function(b) b.BetragEw) <> ZkBuchungsErfassung.BuchungsbetragEw Then
                Errors.AppendError(25131, "Die Auflösungen (" & _buchungen.Sum(Function(b) b.BetragEw).ToString("0.00") & ") ergeben nicht den Buchungsbetrag (" & ZkBuchungsErfassung.BuchungsbetragEw.ToString("0.00") & ").")
                ok = False
            End If
            For Each gruppe In _buchungen.GroupBy(Function(b) b.RueckstellungId)
                Dim r = ZusatzkostenRueckstellungenData.Get(Of ZusatzkostenRueckstellungenItem)(_mandant, gruppe.Key, False)
                If r Is Nothing Then Continue For
                Dim andere = ZusatzkostenRueckstellungenData.ReadBuchungen(_mandant, "RueckstellungId = @p1", r.Id).Where(Function(b) Not gruppe.Any(Function(g) g.Id = b.Id)).Sum(Function(b) b.BetragEw)
                If gruppe.Sum(Function(b) b.BetragEw) > r.Betrag - andere Then
                    Errors.AppendError(25132, "Die Auflösung der Rückstellung " & r.Kostenart & " (" & r.Kreditor & ") übersteigt den offenen Betrag " & (r.Betrag - andere).ToString("0.00") & ".")
                    ok = False
                End If
            Next
            Return ok
        End Function

        ''' <summary>The release bookings stored with the posting entry (all of the entry when erfassungsId is 0), with their release postings.</summary>
        Public Sub ReadAufloesungsbuchungenFromBuchungserfassung(erfassungTan As Integer, erfassungsId As Integer)
            _buchungen.Clear()
            Aufloesungen.Clear()
            For Each b In ZusatzkostenRueckstellungenData.ReadBuchungen(_mandant, "ErfassungTan = @p1" & If(erfassungsId = 0, "", " AND ErfassungsId = @p2"), erfassungTan, erfassungsId)
                Dim r = ZusatzkostenRueckstellungenData.Get(Of ZusatzkostenRueckstellungenItem)(_mandant, b.RueckstellungId, False)
                _buchungen.Add(b)
                Aufloesungen.Add(NeueBuchung(If(r Is Nothing, "", r.Gegenkonto), If(Buchung Is Nothing, "", Buchung.Konto), b.BetragEw, b.Buchungsdatum, "Auflösung Rückstellung " & If(r Is Nothing, "", r.Kostenart)))
            Next
        End Sub

        ''' <summary>Stores the release bookings with the posting entry and updates the open amounts of their accruals.</summary>
        Public Sub SaveAufloesungsbuchungenToBuchungserfassung(erfassungTan As Integer)
            Dim betroffen = ZusatzkostenRueckstellungenData.ReadBuchungen(_mandant, "ErfassungTan = @p1 AND ErfassungsId = @p2", erfassungTan, _erfassungsId).Select(Function(b) b.RueckstellungId).
                Concat(_buchungen.Select(Function(b) b.RueckstellungId)).Distinct().ToList()
            ZusatzkostenRueckstellungenData.SaveBuchungen(_mandant, erfassungTan, _erfassungsId, _buchungen)
            For Each id In betroffen
                Dim r = ZusatzkostenRueckstellungenData.Get(Of ZusatzkostenRueckstellungenItem)(_mandant, id, False)
                If r IsNot Nothing Then ZusatzkostenRueckstellungenData.Save(_mandant, r, True)
            Next
        End Sub

        Public Sub CreateBuchungsErfassungsId()
            _erfassungsId = _mandant.GetTan("abaZkBuchungsErfassungsId")
        End Sub

        Public Function GetBuchungsErfassungsId() As Integer
            Return _erfassungsId
        End Function

        Public Sub RemoveRueckstellungsBuchungsItem(item As ZusatzkostenRueckstellungsBuchungenItem)
            _buchungen.Remove(item)
        End Sub

        Public Sub RemoveRueckstellungsOpItem(item As ZusatzkostenRueckstellungenItem)
            _rueckstellungenOp.Remove(item)
        End Sub

        Public Sub Dispose()
            _buchungen.Clear()
            _rueckstellungenOp.Clear()
            Rueckstellungen.Clear()
            Aufloesungen.Clear()
        End Sub

    End Class

End Namespace
