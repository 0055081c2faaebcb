Imports System.Globalization
Imports System.Threading
Imports belnetor.OfficeLine.Wawi.WiederBelege
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' Next issue dates and period texts of a recurring template, and the licence check that guards
''' creating documents and setting up a new interval.
''' </summary>
Public Class WiederBelegeTests
    Implements IClassFixture(Of WiederBelegeDatabase)

    Private ReadOnly _db As WiederBelegeDatabase
    ''' <summary>
    ''' One abaWiederBelege instance serves all tests of a class instance, next to the shared
    ''' fixture database.
    ''' </summary>
    Private ReadOnly _wb As New abaWiederBelege

    Public Sub New(db As WiederBelegeDatabase)
        _db = db
    End Sub

    Private Function NextDate(last As Date, intervall As abaEnum.INTERVALL_INDEX, d1 As Integer, d2 As Integer, d3 As Integer, ende As Date, errors As ApplicationStateInfo) As Date
        ' Template 99, a sales order, no new interval and the two fixed dates stay the same for
        ' every case, so only the last date, interval, details and end date vary.
        Return _wb.GetPrintDate(_db.Mandant, Erfassungsart.VerkaufAuftrag, False, last, intervall, 99, d1, d2, d3, #1/1/2027#, #12/31/2028#, ende, Nothing, errors)
    End Function

    ''' <summary>
    ''' Cases: a month after the 31st lands on the 28th of a non-leap February; week steps add 7
    ''' days per d1; 5 days from the 30th crosses into the next month; TAG_JEDEN_MONAT takes day d2
    ''' of the next month whether the last day lay before or after it; TAG_NACH_MONAT with d3 = 2
    ''' skips two months to day 15; the quarter case goes from a May date to day 15 of the first
    ''' month of the next quarter.
    ''' </summary>
    <Theory>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_MONAT, "2027-01-15", 1, 0, 0, "2027-02-15")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_MONAT, "2027-01-31", 1, 0, 0, "2027-02-28")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_MONAT, "2027-01-15", 3, 0, 0, "2027-04-15")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_WOCHE, "2027-01-06", 1, 0, 0, "2027-01-13")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_WOCHE, "2027-01-06", 2, 0, 0, "2027-01-20")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG, "2027-01-30", 5, 0, 0, "2027-02-04")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_JAHR, "2027-03-01", 1, 0, 0, "2028-03-01")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDEN_MONAT, "2027-01-20", 0, 5, 0, "2027-02-05")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDEN_MONAT, "2027-01-05", 0, 5, 0, "2027-02-05")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_NACH_MONAT, "2027-04-10", 0, 15, 2, "2027-06-15")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_IN_MONAT_IM_QUARTAL, "2027-05-10", 0, 15, 1, "2027-07-15")>
    Public Sub NextIssueDateFollowsTheInterval(intervall As abaEnum.INTERVALL_INDEX, last As String, d1 As Integer, d2 As Integer, d3 As Integer, expected As String)
        Dim errors As New ApplicationStateInfo
        ' Parsing with the invariant culture keeps the ISO strings valid under any thread culture,
        ' and no error may be recorded for a valid interval.
        Assert.Equal(Date.Parse(expected, CultureInfo.InvariantCulture), NextDate(Date.Parse(last, CultureInfo.InvariantCulture), intervall, d1, d2, d3, #12/31/2028#, errors))
        Assert.Equal(0, errors.Count)
    End Sub

    ' Weekday numbers count from the culture's first day of the week: Monday = 1 in de-DE.
    <Theory>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDE_WOCHE, "2027-01-06", 0, 5, 0, "2027-01-08")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDE_WOCHE, "2027-01-08", 0, 5, 0, "2027-01-15")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_IN_WOCHE_IM_MONAT, "2027-01-06", 0, 3, 1, "2027-02-03")>
    Public Sub NextIssueDateOnAWeekday(intervall As abaEnum.INTERVALL_INDEX, last As String, d1 As Integer, d2 As Integer, d3 As Integer, expected As String)
        Dim culture = Thread.CurrentThread.CurrentCulture
        ' With Monday as 1, weekday 5 is Friday: from Wednesday the 6th the next issue is Friday
        ' the 8th, and from that Friday the one a week later; weekday 3 with d3 = 1 gives the
        ' first Wednesday of the next month, the 3rd.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            NextIssueDateFollowsTheInterval(intervall, last, d1, d2, d3, expected)
        Finally
            ' Restored in Finally so a failed assertion does not leave de-DE on the thread for
            ' other tests.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub EndDateCapsTheNextIssueDate()
        ' A next date past the end gives the last date back; one on the end date is kept.
        Assert.Equal(#11/30/2027#, NextDate(#11/30/2027#, abaEnum.INTERVALL_INDEX.INT_IND_MONAT, 1, 0, 0, #12/15/2027#, New ApplicationStateInfo))
        ' Two weeks after 1 December is exactly the 15 December end, so it is kept; the line
        ' above, a month after 30 November, would pass that end, so 30 November comes back.
        Assert.Equal(#12/15/2027#, NextDate(#12/1/2027#, abaEnum.INTERVALL_INDEX.INT_IND_WOCHE, 2, 0, 0, #12/15/2027#, New ApplicationStateInfo))
    End Sub

    <Fact>
    Public Sub FirstIssueDateIsTheLaterOfContractStartAndTemplateDate()
        ' This row stays in the shared database, and template 7 is used again by the licence test
        ' below.
        _db.Execute("WiederBelege", "INSERT INTO abaVkBelegeDatum (Mandant, BelegID, BelegArt, BelegDatum, IntervallIndex, Detail1) VALUES (1, 7, 'VFR', '2027-02-10', 2, 1)")
        ' Nothing as last date asks for the first issue: the row's 10 February beats a 1 January
        ' contract start, while in the next line a 1 March start beats the row.
        Assert.Equal(#2/10/2027#, _wb.GetPrintDate(_db.Mandant, Erfassungsart.VerkaufAuftrag, False, Nothing, abaEnum.INTERVALL_INDEX.INT_IND_MONAT, 7, 1, 0, 0, #1/1/2027#, #12/31/2027#, #12/31/2027#, Nothing, Nothing))
        Assert.Equal(#3/1/2027#, _wb.GetPrintDate(_db.Mandant, Erfassungsart.VerkaufAuftrag, False, Nothing, abaEnum.INTERVALL_INDEX.INT_IND_MONAT, 7, 1, 0, 0, #3/1/2027#, #12/31/2027#, #12/31/2027#, Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub NextIssueDateOfATemplateRow()
        _db.Execute("WiederBelege", "INSERT INTO abaEkBelegeDatum (Mandant, BelegID, BelegArt, BelegDatum, IntervallIndex, Detail1, Vertragsbeginn, EndeDatum, naechstesBelegdatum) VALUES (1, 8, 'EBE', '2027-01-04', 1, 1, '2027-01-01', '2027-12-31', '2027-01-04')")
        Dim errors As New ApplicationStateInfo
        ' The short overload takes interval and dates from the EK row with BelegID 8; applied to
        ' its next date of 4 January they are expected to give 11 January, seven days on.
        Dim result = _wb.GetPrintDate(_db.Mandant, Erfassungsart.EinkaufBestellung, 8, Nothing, errors)
        ' Comparing the summary with "" puts any error text into the failure message.
        Assert.Equal("", errors.GetDescriptionSummary)
        Assert.Equal(#1/11/2027#, result)
    End Sub

    ''' <summary>
    ''' ANFANG covers d1 days from the last date (7 days: 10th to 16th), VERGANGEN the d1 days
    ''' before it and ZUKUNFT the d1 days after it, and a single day prints as one date; the week
    ''' after the one holding 28 December 2026 is KW 1, and a year ending at March runs from the
    ''' April before.
    ''' </summary>
    <Theory>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG, abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG, "2027-01-10", 7, 0, "10.01.2027 bis 16.01.2027")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG, abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN, "2027-01-10", 3, 0, "07.01.2027 bis 09.01.2027")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG, abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT, "2027-01-10", 3, 0, "11.01.2027 bis 13.01.2027")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG, abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL, "2027-01-10", 1, 0, "10.01.2027")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_WOCHE, abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL, "2026-12-14", 1, 0, "KW 51")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_WOCHE, abaEnum.ZEIT_BEGIN.ZT_BEG_ENDE, "2026-12-14", 2, 0, "KW 50 bis KW 51")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_WOCHE, abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT, "2026-12-28", 1, 0, "KW 1")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_MONAT, abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG, "2027-01-15", 3, 0, "Januar 2027 bis März 2027")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_JAHR, abaEnum.ZEIT_BEGIN.ZT_BEG_ENDE, "2027-03-10", 1, 0, "April 2026 bis März 2027")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_JAHR, abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG, "2027-03-10", 1, 0, "März 2027 bis Februar 2028")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_NACH_MONAT, abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN, "2027-04-10", 0, 3, "Januar 2027 bis März 2027")>
    <InlineData(abaEnum.INTERVALL_INDEX.INT_IND_TAG_NACH_MONAT, abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT, "2027-04-10", 0, 3, "Mai 2027 bis Juli 2027")>
    Public Sub PeriodText(intervall As abaEnum.INTERVALL_INDEX, zeit As abaEnum.ZEIT_BEGIN, last As String, d1 As Integer, d3 As Integer, expected As String)
        Dim culture = Thread.CurrentThread.CurrentCulture
        ' Month names and the date format come from the thread culture, so it is fixed to de-DE
        ' for the call.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            ' d2 is always 0 here; for TAG_NACH_MONAT d3 = 3 gives the three whole months before
            ' or after the month of the last date.
            Assert.Equal(expected, _wb.GetBelegPostext(_db.Mandant, Date.Parse(last, CultureInfo.InvariantCulture), intervall, zeit, d1, 0, d3))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CreateBelegIsRefusedByTheLicenceCheck()
        Dim errors As New ApplicationStateInfo
        ' Apart from the licence nothing stops the creation; the False return, the error text and
        ' the empty KHKVKBelege together show the refusal and that no document was created.
        Assert.False(_wb.CreateBeleg(_db.Mandant, Erfassungsart.VerkaufAuftrag, 7, "VFR", #2/10/2027#, 2027, "Februar 2027", 0, Nothing, errors))
        Assert.Contains("Für die Anwendung 'wiederkehrende Belege'", errors.GetDescriptionSummary)
        Assert.Contains("keine gültige Lizenz", errors.GetDescriptionSummary)
        Assert.Equal(0, CInt(_db.Scalar("SELECT COUNT(*) FROM KHKVKBelege")))
    End Sub

    <Fact>
    Public Sub NewIntervalIsRefusedByTheLicenceCheck()
        Dim errors As New ApplicationStateInfo
        ' True as third argument asks for a new interval; once refused, the result is
        ' Date.MinValue instead of a computed date.
        Dim result = _wb.GetPrintDate(_db.Mandant, Erfassungsart.VerkaufAuftrag, True, #1/15/2027#, abaEnum.INTERVALL_INDEX.INT_IND_MONAT, 99, 1, 0, 0, #1/1/2027#, #12/31/2027#, #12/31/2027#, Nothing, errors)
        Assert.Equal(Date.MinValue, result)
        Assert.Contains("keine gültige Lizenz", errors.GetDescriptionSummary)
    End Sub

End Class
