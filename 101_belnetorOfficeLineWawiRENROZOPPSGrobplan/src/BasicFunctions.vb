' Basic functions of the rough plan: the company's interval kind and valid interval starts.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan

    Public Class BasicFunctions

        ''' <summary>
        ''' Passes through the company setting, which is 0 when no settings row exists.
        ''' </summary>
        Public Shared Function GetIntervallDauer(man As Mandant) As Integer
            Return DataAccess.GrobplanDataProvider.IntervallDauer(man)
        End Function

        ''' <summary>A week interval must start on a Monday, a day interval must be a working day.</summary>
        Public Shared Function ValidateIntervall(man As Mandant, intervall As Date) As Boolean
            ' In week mode only a Monday is a valid interval start. Any other interval kind falls
            ' through to the working-day check, using the company's day count (5 when not set).
            If GetIntervallDauer(man) = GrobplanIntervall.KALENDERWOCHEN Then Return intervall.DayOfWeek = DayOfWeek.Monday
            Return IstArbeitstag(intervall, DataAccess.GrobplanDataProvider.AnzahlWerktage(man))
        End Function

        ''' <summary>The first working days of the week (Monday on) are working days.</summary>
        Public Shared Function IstArbeitstag(tag As Date, anzahlWerktage As Short) As Boolean
            ' DayOfWeek counts Sunday as 0. Adding 6 mod 7 moves Monday to 0 and Sunday to 6:
            ' Sunday gives (0+6) mod 7 = 6. With 5 working days, Monday to Friday (0–4) pass,
            ' while Saturday (5) and Sunday (6) fail.
            Return (CInt(tag.DayOfWeek) + 6) Mod 7 < anzahlWerktage
        End Function

    End Class

    ''' <summary>
    ''' Writes the plan (mode 0: orders per work station, article and interval) or the basic production
    ''' (mode 1) as a semicolon separated file that Excel opens.
    ''' </summary>
    Public Class ExportManager

        ''' <summary>
        ''' Any mode value other than MODUS_GRUNDPRODUKTION exports the plan.
        ''' </summary>
        Public Const MODUS_GROBPLAN As Integer = 0
        Public Const MODUS_GRUNDPRODUKTION As Integer = 1

        Public Sub New()
        End Sub

        Public Sub New(man As Mandant, fileName As String, excelExportModus As Integer)
            Mandant = man
            Me.FileName = fileName
            Me.ExcelExportModus = excelExportModus
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property FileName As String = ""
        Public ReadOnly Property ExcelExportModus As Integer
        Public ReadOnly Property Errors As New Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property GrobplanApCollection As GrobplanApCollection
        Public Property GrundproduktionCollection As Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionCollection

        ''' <summary>
        ''' Formats with German culture, so decimals get a comma (1234.5 becomes "1234,5"). A value
        ''' containing a semicolon, quote or line feed is wrapped in quotes with inner quotes
        ''' doubled, so it stays one field. Nothing becomes an empty field.
        ''' </summary>
        Private Shared Function Feld(o As Object) As String
            Dim s = Convert.ToString(o, Globalization.CultureInfo.GetCultureInfo("de-DE"))
            Return If(s.IndexOfAny({";"c, """"c, ControlChars.Lf}) >= 0, """" & s.Replace("""", """""") & """", s)
        End Function

        Public Sub ExportToExcel()
            Dim zeilen As New List(Of String)
            ' When the collection for the chosen mode is missing, error 1 is recorded and no file
            ' is written.
            If ExcelExportModus = MODUS_GRUNDPRODUKTION Then
                If GrundproduktionCollection Is Nothing Then
                    Errors.AppendError(1, "Keine Grundproduktion zum Export")
                    Return
                End If
                zeilen.Add("Intervall;Bestand Intervallanfang;Mindestbestand;Zugang Feinplan;Grundproduktionsmenge;Empfohlen;Kapazitaet;Memo")
                For Each g In GrundproduktionCollection
                    ' One row per interval, in the order of the collection.
                    zeilen.Add(String.Join(";", {g.Intervall.IntervallToString(False), g.BestandIntervallanfang, g.Mindestbestand, g.ZugangFeinplan, g.Grundproduktionsmenge, g.GrundproduktionsmengeEmpfohlen, g.Produktionskapazitaet, g.Memo}.Select(AddressOf Feld)))
                Next
            Else
                If GrobplanApCollection Is Nothing Then
                    Errors.AppendError(1, "Kein Grobplan zum Export")
                    Return
                End If
                zeilen.Add("Arbeitsplatz;Artikel;Bezeichnung;Intervall;FA;Fertigungsmenge;Istmenge;Restmenge;Paletten;Mengeneinheit")
                ' One row per order. A work station, article or interval without orders produces
                ' no row.
                For Each ap In GrobplanApCollection
                    For Each art In ap.GrobplanApArtikelCollection
                        For Each iv In art.GrobplanApArtikelIntervallCollection
                            For Each fa In iv.FaCollection
                                zeilen.Add(String.Join(";", {ap.Arbeitsplatz, art.Artikelnummer, art.ArtikelnummerMatchcode, iv.Intervall.IntervallToString(False), fa.FaBelId, fa.Fertigungsmenge, fa.IstMenge, fa.Restmenge, fa.AnzahlPaletten, art.Mengeneinheit}.Select(AddressOf Feld)))
                            Next
                        Next
                    Next
                Next
            End If
            Try
                ' Replaces any existing file. Encoding.UTF8 writes a byte order mark, which lets
                ' Excel recognise umlauts.
                IO.File.WriteAllLines(FileName, zeilen, Text.Encoding.UTF8)
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Errors.AppendError(2, "Export nach " & FileName & ": " & ex.Message)
            End Try
        End Sub

    End Class

End Namespace
