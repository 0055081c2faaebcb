' Books the stock-count driven material feedback: a material issue per proposed production order,
' its stock-history booking, and the new stock count of each article.
Imports belnetor.Shared.FromSage
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.LagerEngine

''' <summary>
''' Execute books each article in turn. For every order with a positive feedback quantity it saves
''' one material issue, writes that issue's stock-history booking, and spreads the issued quantity
''' over the order's matching material lines. After all of the article's orders it writes the
''' article's new stock count. Only the three-argument constructor sets the company.
''' </summary>
Public Class LagerAktualisierenManager

    Private ReadOnly _mandant As Mandant
    ''' <summary>
    ''' Defaults to 0, so unless SetAbbuchungsArt is called with another value, an issue for an
    ''' article that has a bin is booked from that bin.
    ''' </summary>
    Private _abbuchungsart As Short

    Public Sub New()
    End Sub

    ''' <summary>The stock (Lagerkennung) and the date of this count; the last count is read from the stock history.</summary>
    Public Sub New(man As Mandant, lagerkennung As String, aktuelleLeerung As Date)
        _mandant = man
        Me.Lagerkennung = lagerkennung
        Me.AktuelleLeerung = aktuelleLeerung
        ' MAX over dates strictly before the current count gives the date of the previous count of
        ' any article of the company. With no earlier row, the SQL MAX yields NULL.
        Dim o = SqlPps.Command(man, "SELECT MAX(Datum) FROM abaLagerbestaendeHistorie WHERE Mandant = @Mandant AND Datum < @Bis", "Bis", aktuelleLeerung).ExecuteScalar()
        ' Without an earlier count, LetzteLeerung keeps the default Date value.
        If o IsNot Nothing AndAlso Not IsDBNull(o) Then LetzteLeerung = CDate(o)
    End Sub

    Public ReadOnly Property Errors As New ApplicationStateInfo
    Public Property AktuelleLeerung As Date
    Public ReadOnly Property Lagerkennung As String = ""
    Public ReadOnly Property LetzteLeerung As Date

    ''' <summary>0: the issue is booked from the article's bin; otherwise without a bin (the order's default).</summary>
    Public Sub SetAbbuchungsArt(abbuchungsart As Short)
        _abbuchungsart = abbuchungsart
    End Sub

    Public Sub Execute(artikelRueckmeldungen As ArtikelRueckmeldungCol)
        For Each art In artikelRueckmeldungen
            ' Orders with a feedback quantity of zero or less are skipped and produce no issue.
            For Each fa In art.Fertigungsauftraege.Where(Function(f) f.MengeRM > 0)
                ' The quantity is the stock-unit feedback times the conversion factor, giving the
                ' base unit. For example, MengeRM 4 with factor 2.5 books 10.
                Dim ma As New Rueckmeldung(_mandant) With {.RueckmeldungTyp = RueckmeldungType.RUM_Materialentnahme, .FaBelID = fa.FaBelID, .Artikelnummer = art.Artikelnummer, .AuspraegungId = art.AuspraegungID, .Menge = fa.MengeRM * art.UmrechnungsfaktorLME}
                ' The bin line carries the stock-unit quantity and the base quantity: 4 and 10 in
                ' the example. Without a bin, or with another booking mode, no stock position is
                ' added.
                If _abbuchungsart = 0 AndAlso art.PlatzID <> 0 Then ma.LagerPositionen.Add(New LagerPosition With {.PlatzId = art.PlatzID, .Lagerkennung = Lagerkennung, .Menge = fa.MengeRM, .MengeBasis = ma.Menge})
                ' A failed save copies the issue's errors and moves on to the next order. That
                ' order gets no history booking and no line update. The article's count row is
                ' still written further down.
                If Not ma.Save() Then
                    ma.Errors.CopyTo(Errors)
                    Continue For
                End If
                ' Only a saved issue reaches the history table, which the booking collection later
                ' reads back by date.
                SqlPps.LagerbestaendeHistorischBuchungSaveCommand(_mandant, ma).ExecuteNonQuery()
                Dim beleg As New Beleg(_mandant)
                ' If the order cannot be loaded, the saved issue and its booking remain, but no
                ' line is updated.
                If beleg.Load(fa.FaBelID) Then
                    Dim rest = ma.Menge
                    For Each p In beleg.Positionen.Where(Function(x) x.Artikelnummer = art.Artikelnummer AndAlso x.AuspraegungID = art.AuspraegungID)
                        ' Every matching line except the last takes at most its open quantity,
                        ' never below zero. The last line takes whatever remains, even beyond its
                        ' open quantity. For example, rest 10 over lines with 3 and 4 open gives
                        ' 3, then 7. A single matching line takes everything.
                        Dim teil = If(p Is beleg.Positionen.Last(Function(x) x.Artikelnummer = art.Artikelnummer AndAlso x.AuspraegungID = art.AuspraegungID), rest, Math.Min(rest, Math.Max(0D, p.Menge - p.Istmenge)))
                        p.Istmenge += teil
                        rest -= teil
                    Next
                    beleg.Save()
                End If
            Next
            ' The count row is dated with AktuelleLeerung. A later run with a later count date
            ' then finds this date through the MAX query in the constructor.
            SqlPps.Command(_mandant, "INSERT INTO abaLagerbestaendeHistorie (Mandant, Datum, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (@Mandant, @Datum, @Art, @Ausp, @Platz, @Bestand)",
                           "Datum", AktuelleLeerung, "Art", art.Artikelnummer, "Ausp", art.AuspraegungID, "Platz", art.PlatzID, "Bestand", art.BestandNeu).ExecuteNonQuery()
        Next
    End Sub

End Class

''' <summary>A stock-history booking (feedback booked against a stock count).</summary>
Public Class LagerbestaendeHistorieBuchung
    Inherits KeyedItem

    Public Sub New()
    End Sub

    ''' <summary>Reads the booking; Modus 0 counts it as issue (positive), otherwise as receipt (negative).</summary>
    Public Sub New(buchungsId As Integer, modus As Short, parent As ArtikelRueckmeldung)
        ' Reads MengeBasis by booking id. When no row exists, ExecuteScalar returns Nothing and
        ' MengeBasis stays 0.
        Me.BuchungsID = buchungsId
        Me.Parent = parent
        Dim o = SqlPps.Command(parent.Mandant, "SELECT MengeBasis FROM abaLagerbestaendeHistorieBuchungen WHERE Mandant = @Mandant AND BuchungsID = @ID", "ID", buchungsId).ExecuteScalar()
        ' Mode 0 keeps the stored sign (issue); any other mode negates it (receipt).
        If o IsNot Nothing Then MengeBasis = If(modus = 0, 1D, -1D) * CDec(o)
    End Sub

    Public ReadOnly Property BuchungsID As Integer
    Public ReadOnly Property Parent As ArtikelRueckmeldung
    Public ReadOnly Property MengeBasis As Decimal
    Public ReadOnly Property MengeLager As Decimal
        Get
            ' Converts back to the stock unit by dividing by the parent's factor. For example, 10
            ' with factor 2.5 gives 4. Without a parent, or with a factor of 0, the base quantity
            ' is returned, which avoids a division by zero.
            Return If(Parent Is Nothing OrElse Parent.UmrechnungsfaktorLME = 0, MengeBasis, MengeBasis / Parent.UmrechnungsfaktorLME)
        End Get
    End Property
    Public ReadOnly Property Chargen As New ChargenEintragCollection
    Public ReadOnly Property Seriennummern As New SeriennummernEintragCollection
End Class

Public Class LagerbestaendeHistorieBuchungCol
    Inherits KeyedList(Of LagerbestaendeHistorieBuchung)

    ''' <summary>The bookings of the article's material issues since its stock count.</summary>
    Friend Sub Load(parent As ArtikelRueckmeldung)
        ' Clears first, so calling Load again replaces the list instead of adding to it.
        Clear()
        Dim ids As New List(Of Integer)
        ' Ids are collected and the reader is closed before each booking's constructor runs its
        ' own query. Only bookings dated on or after the parent's lower limit are included, in
        ' ascending id order.
        Using r = SqlPps.Command(parent.Mandant, "SELECT BuchungsID FROM abaLagerbestaendeHistorieBuchungen WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp AND Datum >= @Von ORDER BY BuchungsID",
                                 "Art", parent.Artikelnummer, "Ausp", parent.AuspraegungID, "Von", parent.LowerDateLimit).ExecuteReader()
            While r.Read()
                ids.Add(r.GetInt32("BuchungsID"))
            End While
        End Using
        For Each id In ids
            ' Every loaded booking uses mode 0, so all of them count as positive issues.
            Add(New LagerbestaendeHistorieBuchung(id, 0, parent))
        Next
    End Sub

    Public Function GesamtmengeLager() As Decimal
        ' Sum over an empty list is 0.
        Return Me.Sum(Function(b) b.MengeLager)
    End Function

    Public Function GesamtmengeBasis() As Decimal
        Return Me.Sum(Function(b) b.MengeBasis)
    End Function
End Class
