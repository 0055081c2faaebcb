' Planning intervals of the rough plan: a calendar week (from its Monday) or one working day.
Imports System.Globalization

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan

    ''' <summary>
    ''' An interval is kept only as its normalized start and its kind; the end, week number,
    ''' containment and labels are all derived from these two values.
    ''' </summary>
    Public Class GrobplanIntervall

        ''' <summary>
        ''' Ende, Werktage and the constructor treat any IntervallDauer other than KALENDERWOCHEN as
        ''' a single day.
        ''' </summary>
        Public Const KALENDERWOCHEN As Integer = 0
        Public Const ARBEITSTAGE As Integer = 1

        ''' <summary>
        ''' Leaves Intervall at the default Date and IntervallDauer at 0, which is KALENDERWOCHEN.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>The interval holding the date: its week's Monday for weeks, the day itself for days.</summary>
        Public Sub New(intervall As Date, intervallDauer As Integer)
            Me.IntervallDauer = intervallDauer
            ' Weeks are moved to their Monday and days lose their time of day, so lookups by start
            ' date and Enthaelt line up; e.g. Thursday 2024-01-04 15:30 as a week gives Monday
            ' 2024-01-01.
            Me.Intervall = If(intervallDauer = KALENDERWOCHEN, Montag(intervall), intervall.Date)
        End Sub

        Public ReadOnly Property Intervall As Date
        Public ReadOnly Property IntervallDauer As Integer

        ''' <summary>The first day after the interval.</summary>
        Public ReadOnly Property Ende As Date
            Get
                ' The end is exclusive: the week from Monday 2024-01-01 ends at 2024-01-08 00:00,
                ' and a day ends at the next midnight.
                Return Intervall.AddDays(If(IntervallDauer = KALENDERWOCHEN, 7, 1))
            End Get
        End Property

        Public ReadOnly Property Kalenderwoche As Integer
            Get
                Return ISOWeek(Intervall)
            End Get
        End Property

        Public Function Enthaelt(datum As Date) As Boolean
            ' The range is half-open and datum keeps its time, so Sunday 23:59 lies inside the
            ' week but the next interval's start does not.
            Return datum >= Intervall AndAlso datum < Ende
        End Function

        ''' <summary>Working days of the interval (a week has the company's number of working days).</summary>
        Public Function Werktage(anzahlWerktage As Short) As Integer
            Return If(IntervallDauer = KALENDERWOCHEN, anzahlWerktage, 1)
        End Function

        Public Shared Function Montag(datum As Date) As Date
            ' DayOfWeek counts Sunday as 0, so (d + 6) Mod 7 gives the days since Monday: Sunday
            ' 6, Monday 0, Wednesday 2.
            Return datum.Date.AddDays(-((CInt(datum.DayOfWeek) + 6) Mod 7))
        End Function

        Public Shared Function ISOWeek(datum As Date) As Integer
            ' A week belongs to the year of its Thursday; e.g. Friday 2021-01-01 has Monday
            ' 2020-12-28 and Thursday 2020-12-31, which is day 366, so (365 \ 7) + 1 gives week
            ' 53.
            Dim donnerstag = Montag(datum).AddDays(3)
            Return (donnerstag.DayOfYear - 1) \ 7 + 1
        End Function

        ''' <summary>The Monday of the ISO week (yyyyww, or ww of this year).</summary>
        Public Shared Function KalenderwocheStart(kalenderwoche As Integer) As Date
            ' Values above 100 are read as yyyyww, so 202405 gives 2024, week 5; smaller values
            ' are weeks of the current year.
            Dim jahr = If(kalenderwoche > 100, kalenderwoche \ 100, Date.Today.Year)
            Dim woche = If(kalenderwoche > 100, kalenderwoche Mod 100, kalenderwoche)
            ' 4 January always lies in week 1, so its Monday starts week 1; e.g. in 2021 that is
            ' 2021-01-04, and week 5 starts 2021-02-01.
            Return Montag(New Date(jahr, 1, 4)).AddDays(7 * (woche - 1))
        End Function

        Public Function IntervallToString(useInvariantCulture As Boolean) As String
            ' The year shown is that of the week's Thursday, matching Kalenderwoche, so Monday
            ' 2024-12-30 shows KW 01/2025.
            If IntervallDauer = KALENDERWOCHEN Then Return "KW " & Kalenderwoche.ToString("00") & "/" & Montag(Intervall).AddDays(3).Year
            ' Both formats use the invariant culture; the flag only chooses between ISO order and
            ' day.month.year.
            Return Intervall.ToString(If(useInvariantCulture, "yyyy-MM-dd", "dd.MM.yyyy"), CultureInfo.InvariantCulture)
        End Function

        Public Overloads Function ToString(useInvariantCulture As Boolean) As String
            If IntervallDauer = ARBEITSTAGE Then Return IntervallToString(useInvariantCulture)
            ' A week appends its Monday, e.g. KW 01/2024 (01.01.2024).
            Return IntervallToString(useInvariantCulture) & " (" & Intervall.ToString(If(useInvariantCulture, "yyyy-MM-dd", "dd.MM.yyyy"), CultureInfo.InvariantCulture) & ")"
        End Function

        Public Overrides Function ToString() As String
            Return ToString(False)
        End Function

    End Class

    ''' <summary>
    ''' Item, Contains and Remove need the exact start of an interval, while Finden accepts any date
    ''' inside it; a Wednesday finds nothing through Item but finds its week through Finden.
    ''' </summary>
    Public Class GrobplanIntervallCollection
        Inherits List(Of GrobplanIntervall)

        Default Public Overloads ReadOnly Property Item(intervall As Date) As GrobplanIntervall
            Get
                ' Gives Nothing when no interval starts on that day; the time of day is ignored.
                Return Me.FirstOrDefault(Function(i) i.Intervall = intervall.Date)
            End Get
        End Property

        Public Overloads Function Contains(intervall As Date) As Boolean
            Return Me.Any(Function(i) i.Intervall = intervall.Date)
        End Function

        Public Overloads Sub Remove(intervall As Date)
            ' Removes every interval with that start, duplicates included.
            RemoveAll(Function(i) i.Intervall = intervall.Date)
        End Sub

        ''' <summary>The interval holding the date; Nothing outside the plan.</summary>
        Public Function Finden(datum As Date) As GrobplanIntervall
            ' When entries overlap, the first one in list order wins.
            Return Me.FirstOrDefault(Function(i) i.Enthaelt(datum))
        End Function

        Public Function IntervallToString(useInvariantCulture As Boolean, separator As String) As String
            Return String.Join(separator, Me.Select(Function(i) i.IntervallToString(useInvariantCulture)))
        End Function

        Public Overloads Function ToString(useInvariantCulture As Boolean, separator As String) As String
            Return String.Join(separator, Me.Select(Function(i) i.ToString(useInvariantCulture)))
        End Function

    End Class

End Namespace
