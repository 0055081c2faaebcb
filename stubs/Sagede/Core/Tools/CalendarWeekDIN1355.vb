' Stand-in for the ERP host SDK's calendar week helper (Sagede.Core.Tools.CalendarWeekDIN1355):
' weeks start on Monday, week 1 holds the year's first Thursday.
Imports System.Globalization

Namespace Sagede.Core.Tools

    Public NotInheritable Class CalendarWeekDIN1355

        ''' <summary>The calendar week (1-53) of the date.</summary>
        Public Shared Function FromDate(value As DateTime) As Integer
            ' The week of a date is the week of the Thursday of its Monday-based week.
            Dim thursday = value.Date.AddDays(3 - ((CInt(value.DayOfWeek) + 6) Mod 7))
            Return (thursday.DayOfYear - 1) \ 7 + 1
        End Function

    End Class

End Namespace
