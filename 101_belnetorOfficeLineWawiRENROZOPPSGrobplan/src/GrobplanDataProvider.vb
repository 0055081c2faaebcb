' Data access of the rough plan: settings, open production orders with their work station and article data,
' order changes and moves, basic production, quantity proposals from free capacity.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.BusinessLogic
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.Grobplan
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.GrobplanGrundproduktion
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.DataAccess

    ''' <summary>
    ''' Reads and writes the rough plan's settings, open orders, basic production and capacity
    ''' proposals. Every query is scoped to the company through the shared command helper.
    ''' </summary>
    Public Class GrobplanDataProvider

        ''' <summary>
        ''' With no settings row, the manager keeps its current values.
        ''' </summary>
        Friend Shared Sub EinstellungenLesen(man As Mandant, m As GrobplanManager)
            Using r = SqlGrobplan.Command(man, "SELECT * FROM abaGrobplanEinstellungen WHERE Mandant = @Mandant").ExecuteReader()
                If Not r.Read() Then Return
                m.AnzahlIntervalleVorschau = r.GetInt16("AnzahlIntervalleVorschau")
                m.AnzahlWerktage = r.GetInt16("AnzahlWerktage")
                m.Mengenart = r.GetInt16("Mengenart")
                m.MengeneinheitDezimalstellen = r.GetInt16("MengeneinheitDezimalstellen")
                m.ArtikelgruppenGrundproduktion = r.GetString("ArtikelgruppenGrundproduktion")
                m.FarblDarstellungFaBegonnen = r.GetInt32("FarbeFaBegonnen")
                m.FarblDarstellungFaBeendet = r.GetInt32("FarbeFaBeendet")
                m.FarblDarstellungFaNichtEingelastet = r.GetInt32("FarbeFaNichtEingelastet")
                m.FarblDarstellungFaNeu = r.GetInt32("FarbeFaNeu")
                m.FarblDarstellungKalenderwocheMemo = r.GetInt32("FarbeKalenderwocheMemo")
                m.FarblDarstellungKalenderwocheSumme = r.GetInt32("FarbeKalenderwocheSumme")
                m.FarblDarstellungArbeitsplatzgruppeSumme = r.GetInt32("FarbeArbeitsplatzgruppeSumme")
            End Using
        End Sub

        ''' <summary>Interval kind of the company (0 weeks when not set).</summary>
        Friend Shared Function IntervallDauer(man As Mandant) As Integer
            ' Returns 0, which is the week value, when there is no settings row or the column is
            ' NULL.
            Dim o = SqlGrobplan.Command(man, "SELECT IntervallDauer FROM abaGrobplanEinstellungen WHERE Mandant = @Mandant").ExecuteScalar()
            Return If(o Is Nothing OrElse IsDBNull(o), 0, CInt(o))
        End Function

        Friend Shared Function AnzahlWerktage(man As Mandant) As Short
            Dim o = SqlGrobplan.Command(man, "SELECT AnzahlWerktage FROM abaGrobplanEinstellungen WHERE Mandant = @Mandant").ExecuteScalar()
            ' Returns 5 working days when there is no setting.
            Return If(o Is Nothing OrElse IsDBNull(o), 5S, CShort(o))
        End Function

        ''' <summary>
        ''' Working days come from the manager, or from the settings when no manager is passed.
        ''' Colours are copied only from a manager.
        ''' </summary>
        Private Shared Function ApLesen(man As Mandant, arbeitsplatz As String, m As GrobplanManager) As GrobplanAp
            Dim ap As New GrobplanAp With {.Arbeitsplatz = arbeitsplatz, .AnzahlWerktage = If(m Is Nothing, AnzahlWerktage(man), m.AnzahlWerktage)}
            If m IsNot Nothing Then
                ap.FarbeUeberlast = m.FarblDarstellungKalenderwocheSumme
                ap.FarbeNormal = m.FarblDarstellungArbeitsplatzgruppeSumme
            End If
            ' An unknown work station number leaves the station with just its number and working
            ' days.
            Using r = SqlGrobplan.Command(man, "SELECT Bezeichnung, KapazitaetTag, Verpackungslinie FROM KHKPpsArbeitsplaetze WHERE Mandant = @Mandant AND Arbeitsplatznummer = @Ap", "Ap", arbeitsplatz).ExecuteReader()
                If r.Read() Then
                    ap.ArbeitsplatzMatchcode = r.GetString("Bezeichnung")
                    ap.KapazitaetTag = r.GetDecimal("KapazitaetTag")
                    ap.Verpackungslinie = r.GetString("Verpackungslinie")
                End If
            End Using
            Return ap
        End Function

        ''' <summary>
        ''' Requires at least one interval, because First and Last need one. Loads every order that
        ''' is not finished (state ≠ 1) and starts before the end of the last interval.
        ''' </summary>
        Friend Shared Sub GrobplanLesen(m As GrobplanManager)
            Dim man = m.Mandant
            Dim erstes = m.IntervallCollection.First()
            Dim ende = m.IntervallCollection.Last().Ende
            Dim zeilen As New List(Of Object())
            ' The work station is the order's own, or else the article's rough-plan station.
            ' Stueckzeit is 0 when the article has no rough-plan row.
            Using r = SqlGrobplan.Command(man, "SELECT f.FaBelID, f.Artikelnummer, f.AuspraegungID, f.Menge, f.Istmenge, f.Status, f.Sollstarttermin, f.Reihenfolge, f.Eingelastet, f.VaterFaBelID, f.StuecklistenMenge, ISNULL(f.Arbeitsplatz, g.Arbeitsplatz) AS Ap, ISNULL(g.Stueckzeit, 0) AS Stueckzeit, a.Bezeichnung1 " &
                                          "FROM KHKPpsFertigungsauftraege f LEFT JOIN abaGrobplanArtikel g ON g.Mandant = f.Mandant AND g.Artikelnummer = f.Artikelnummer AND g.AuspraegungID = f.AuspraegungID LEFT JOIN KHKArtikel a ON a.Mandant = f.Mandant AND a.Artikelnummer = f.Artikelnummer " &
                                          "WHERE f.Mandant = @Mandant AND f.Status <> 1 AND f.Sollstarttermin < @Ende ORDER BY f.Reihenfolge, f.FaBelID", "Ende", ende).ExecuteReader()
                ' Rows are buffered so the reader is closed before ApLesen and MengenUmrechnung
                ' issue their own queries.
                While r.Read()
                    zeilen.Add({r.GetInt32("FaBelID"), r.GetString("Artikelnummer"), r.GetInt32("AuspraegungID"), r.GetDecimal("Menge"), r.GetDecimal("Istmenge"), r.GetInt16("Status"), r.GetDateTime("Sollstarttermin"), r.GetInt32("Reihenfolge"),
                               r.GetInt16("Eingelastet") <> 0, r.GetInt32("VaterFaBelID"), r.GetDecimal("StuecklistenMenge"), r.GetString("Ap"), r.GetDecimal("Stueckzeit"), r.GetString("Bezeichnung1")})
                End While
            End Using
            Dim fas As New Dictionary(Of Integer, GrobplanApArtikelIntervallFa)
            Dim vater As New Dictionary(Of GrobplanApArtikelIntervallFa, Integer)
            For Each z In zeilen
                Dim apNr = CStr(z(11))
                ' Orders without any work station are left out of the plan.
                If apNr = "" Then Continue For
                Dim ap = m.GrobplanApCollection.ItemByKey(apNr)
                ' Each work station is read and added once, the first time one of its orders
                ' appears.
                If ap Is Nothing Then
                    ap = ApLesen(man, apNr, m)
                    m.GrobplanApCollection.Add(ap)
                End If
                Dim art = ap.GrobplanApArtikelCollection.ItemByKey(CStr(z(1)), CInt(z(2)))
                If art Is Nothing Then
                    ' A new article gets one interval entry for every plan interval, so intervals
                    ' without orders still exist for display and totals.
                    art = New GrobplanApArtikel(ap, CStr(z(1)), CInt(z(2)), New MengenUmrechnung(man, CStr(z(1)), CInt(z(2)), m.Mengenart)) With {.ArtikelnummerMatchcode = CStr(z(13)), .Stueckzeit = CDec(z(12)), .MengeneinheitDezimalstellen = m.MengeneinheitDezimalstellen}
                    For Each gpi In m.IntervallCollection
                        art.GrobplanApArtikelIntervallCollection.Add(New GrobplanApArtikelIntervall(art, gpi))
                    Next
                    ap.GrobplanApArtikelCollection.Add(art)
                End If
                Dim start = CDate(z(6))
                ' Orders starting before the first interval, such as overdue ones, are put into
                ' the first interval. The others go to the interval containing their start. Starts
                ' that Finden cannot place are skipped.
                Dim gpiFa = If(start < erstes.Intervall, erstes, m.IntervallCollection.Finden(start))
                If gpiFa Is Nothing Then Continue For
                Dim iv = art.GrobplanApArtikelIntervallCollection.First(Function(i) i.Intervall Is gpiFa)
                Dim fa As New GrobplanApArtikelIntervallFa(iv, CInt(z(0)), CDec(z(3)), CDec(z(4))) With {.Status = CShort(z(5)), .Sollstarttermin = start, .Reihenfolge = CInt(z(7)), .IstEingelastet = CBool(z(8)), .StuecklistenMenge = CDec(z(10))}
                ' The new sequence starts equal to the stored one. FaSpeichern writes the new one
                ' back.
                fa.ReihenfolgeNeu = fa.Reihenfolge
                ' Colour priority: finished, then begun, then released (the "new" colour),
                ' otherwise not released.
                fa.FarbeID = If(fa.IstBeendet, m.FarblDarstellungFaBeendet, If(fa.IstBegonnen, m.FarblDarstellungFaBegonnen, If(fa.IstEingelastet, m.FarblDarstellungFaNeu, m.FarblDarstellungFaNichtEingelastet)))
                ' Reset after the initializers, so a freshly loaded order counts as unchanged.
                fa.Dirty = False
                iv.FaCollection.Add(fa)
                ' Every order is indexed by id, so parents can be resolved once all rows are
                ' placed.
                fas(fa.FaBelId) = fa
                If CInt(z(9)) <> 0 Then vater(fa) = CInt(z(9))
            Next
            ' Links are made in a second pass because a parent may come later in the sort order. A
            ' parent that was not loaded leaves the link empty.
            For Each kv In vater
                Dim v As GrobplanApArtikelIntervallFa = Nothing
                If fas.TryGetValue(kv.Value, v) Then kv.Key.StuecklistenArtikelFa = v
            Next
        End Sub

        Friend Shared Sub FaSpeichern(man As Mandant, fa As GrobplanApArtikelIntervallFa)
            ' Writes the stock-unit quantity and the new sequence. Released is stored as -1,
            ' otherwise as 0.
            SqlGrobplan.Command(man, "UPDATE KHKPpsFertigungsauftraege SET Menge = @Menge, Reihenfolge = @Folge, Eingelastet = @Ein, Status = @Status WHERE Mandant = @Mandant AND FaBelID = @Fa",
                                "Menge", fa.MengeLager, "Folge", fa.ReihenfolgeNeu, "Ein", CShort(If(fa.IstEingelastet, -1, 0)), "Status", fa.Status, "Fa", fa.FaBelId).ExecuteNonQuery()
        End Sub

        Friend Shared Sub FaVerschieben(man As Mandant, faBelId As Integer, start As Date, mitMenge As Boolean, mengeLager As Decimal, einlasten As Boolean)
            ' Menge is changed only when mitMenge is set; otherwise the Menge parameter is passed
            ' but the SQL does not use it.
            SqlGrobplan.Command(man, "UPDATE KHKPpsFertigungsauftraege SET Sollstarttermin = @Start, Eingelastet = @Ein" & If(mitMenge, ", Menge = @Menge", "") & " WHERE Mandant = @Mandant AND FaBelID = @Fa",
                                "Start", start, "Ein", CShort(If(einlasten, -1, 0)), "Menge", mengeLager, "Fa", faBelId).ExecuteNonQuery()
        End Sub

        Friend Shared Sub FaAnlegen(man As Mandant, artikel As String, auspraegungId As Integer, arbeitsplatz As String, start As Date, mengeLager As Decimal, einlasten As Boolean)
            ' GetTan supplies the new order id. Columns not listed keep their table defaults.
            Dim id = man.GetTan("KHKPpsFertigungsauftraege")
            SqlGrobplan.Command(man, "INSERT INTO KHKPpsFertigungsauftraege (Mandant, FaBelID, Artikelnummer, AuspraegungID, Menge, Arbeitsplatz, Sollstarttermin, Eingelastet) VALUES (@Mandant, @Fa, @Art, @Ausp, @Menge, @Ap, @Start, @Ein)",
                                "Fa", id, "Art", artikel, "Ausp", auspraegungId, "Menge", mengeLager, "Ap", arbeitsplatz, "Start", start, "Ein", CShort(If(einlasten, -1, 0))).ExecuteNonQuery()
        End Sub

        Friend Shared Sub GrundproduktionLesen(m As GrobplanManager)
            Dim man = m.Mandant
            ' All basic-production intervals use the planning unit of a converter built without an
            ' article.
            Dim einheit = New MengenUmrechnung().GrobplanMengeneinheit
            Dim col = m.GrobPlanIntervallGrundproduktionCollection
            Dim aps As New List(Of String)
            ' All work stations of the company are listed first, for the station list added at the
            ' end.
            Using r = SqlGrobplan.Command(man, "SELECT Arbeitsplatznummer FROM KHKPpsArbeitsplaetze WHERE Mandant = @Mandant ORDER BY Arbeitsplatznummer").ExecuteReader()
                While r.Read()
                    aps.Add(r.GetString("Arbeitsplatznummer"))
                End While
            End Using
            For Each gpi In m.IntervallCollection
                ' One entry per plan interval, even when no stored row exists, in which case the
                ' values stay at their defaults.
                Dim g As New GrobplanIntervallGrundproduktion(man, gpi, m.AnzahlWerktage, einheit, m.MengeneinheitDezimalstellen)
                Using r = SqlGrobplan.Command(man, "SELECT * FROM abaGrobplanGrundproduktion WHERE Mandant = @Mandant AND Intervall = @Iv", "Iv", gpi.Intervall).ExecuteReader()
                    If r.Read() Then
                        g.BestandIntervallanfang = r.GetDecimal("BestandIntervallanfang")
                        g.Mindestbestand = r.GetDecimal("Mindestbestand")
                        g.ZugangFeinplan = r.GetDecimal("ZugangFeinplan")
                        g.Memo = r.GetString("Memo")
                    End If
                End Using
                Dim zeilen As New List(Of Object())
                ' Station rows are buffered before the station objects are built from them.
                Using r = SqlGrobplan.Command(man, "SELECT * FROM abaGrobplanGrundproduktionAp WHERE Mandant = @Mandant AND Intervall = @Iv ORDER BY Arbeitsplatz", "Iv", gpi.Intervall).ExecuteReader()
                    While r.Read()
                        zeilen.Add({r.GetString("Arbeitsplatz"), r.GetInt16("Industrie") <> 0, r.GetDecimal("Stueckzeit"), r.GetDecimal("Umrechnungsfaktor")})
                    End While
                End Using
                For Each z In zeilen
                    Dim ap As New GrobplanIntervallGrundproduktionAp(CStr(z(0)), g, True) With {.Industrie = CBool(z(1)), .Stueckzeit = CDec(z(2)), .Umrechnungsfaktor = CDec(z(3))}
                    ' The Industrie flag decides which of the two station lists a row joins.
                    ' Saving writes both lists back.
                    If ap.Industrie Then g.GrobplanIntervallGrundproduktionApIndustrieCollection.Add(ap) Else g.GrobplanIntervallGrundproduktionApCollection.Add(ap)
                Next
                ' Reset after loading, so only later edits mark the interval as changed.
                g.Dirty = False
                col.Add(g)
            Next
            For Each ap In aps
                ' Each station is tied to the first interval, and the flag is True only when at
                ' least one interval exists. With no intervals, FirstOrDefault gives Nothing.
                col.Arbeitsplatze.Add(New GrobplanIntervallGrundproduktionAp(ap, col.FirstOrDefault(), col.Count > 0))
            Next
        End Sub

        Friend Shared Sub GrundproduktionSpeichern(man As Mandant, g As GrobplanIntervallGrundproduktion)
            ' Saving replaces the interval's header row and all its station rows: delete, then
            ' insert. A station removed from both lists disappears from the table.
            SqlGrobplan.Command(man, "DELETE FROM abaGrobplanGrundproduktion WHERE Mandant = @Mandant AND Intervall = @Iv", "Iv", g.Intervall.Intervall).ExecuteNonQuery()
            SqlGrobplan.Command(man, "INSERT INTO abaGrobplanGrundproduktion (Mandant, Intervall, BestandIntervallanfang, Mindestbestand, ZugangFeinplan, Memo) VALUES (@Mandant, @Iv, @Bestand, @Min, @Zugang, @Memo)",
                                "Iv", g.Intervall.Intervall, "Bestand", g.BestandIntervallanfang, "Min", g.Mindestbestand, "Zugang", g.ZugangFeinplan, "Memo", g.Memo).ExecuteNonQuery()
            SqlGrobplan.Command(man, "DELETE FROM abaGrobplanGrundproduktionAp WHERE Mandant = @Mandant AND Intervall = @Iv", "Iv", g.Intervall.Intervall).ExecuteNonQuery()
            For Each ap In g.GrobplanIntervallGrundproduktionApCollection.Concat(g.GrobplanIntervallGrundproduktionApIndustrieCollection)
                SqlGrobplan.Command(man, "INSERT INTO abaGrobplanGrundproduktionAp (Mandant, Intervall, Arbeitsplatz, Industrie, Stueckzeit, Umrechnungsfaktor) VALUES (@Mandant, @Iv, @Ap, @Ind, @Zeit, @Faktor)",
                                    "Iv", g.Intervall.Intervall, "Ap", ap.Arbeitsplatz, "Ind", CShort(If(ap.Industrie, -1, 0)), "Zeit", ap.Stueckzeit, "Faktor", ap.Umrechnungsfaktor).ExecuteNonQuery()
            Next
        End Sub

        ''' <summary>The work station with its orders in the interval (capacity and free capacity to read off).</summary>
        Public Shared Function ProduktionsmengeVorschlagFreieKapazitaet(man As Mandant, arbeitsplatz As String, intervall As Date, intervallDauer As Integer) As GrobplanAp
            ' In week mode the manager key is ISO week + 100 × year, so week 5 puts the year in
            ' the upper digits and 05 below. The year is taken from the Thursday of that week
            ' (Monday + 3), so a week starting in late December can belong to the next year. Any
            ' other interval kind uses the date itself.
            Dim m = If(intervallDauer = GrobplanIntervall.KALENDERWOCHEN, New GrobplanManager(man, GrobplanIntervall.ISOWeek(intervall) + 100 * GrobplanIntervall.Montag(intervall).AddDays(3).Year), New GrobplanManager(man, intervall.Date))
            m.InitializeGrobplanCollection()
            ' A work station with no orders in that interval is read fresh, with its capacity data
            ' but no orders.
            Return If(m.GrobplanApCollection.ItemByKey(arbeitsplatz), ApLesen(man, arbeitsplatz, m))
        End Function

        ''' <summary>The quantity of the article the free capacity (minutes) allows on the work station: in base units, or in the planning unit.</summary>
        Public Shared Function ProduktionsmengeVorschlagFreieKapazitaet(man As Mandant, arbeitsplatz As String, artikelnummer As String, auspraegungId As Integer, freiKapazitaet As Decimal, calcMengeToGrobplanME As Boolean) As Decimal
            ' The piece time is specific to article, variant and work station. A missing row or
            ' NULL value gives 0.
            Dim o = SqlGrobplan.Command(man, "SELECT Stueckzeit FROM abaGrobplanArtikel WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp AND Arbeitsplatz = @Ap", "Art", artikelnummer, "Ausp", auspraegungId, "Ap", arbeitsplatz).ExecuteScalar()
            Dim stueckzeit = If(o Is Nothing OrElse IsDBNull(o), 0D, CDec(o))
            ' A zero or negative piece time or free capacity proposes 0.
            If stueckzeit <= 0 OrElse freiKapazitaet <= 0 Then Return 0D
            ' Only whole pieces: 100 free minutes at 7 minutes per piece gives floor(14.28) = 14
            ' in the base unit.
            Dim mengeBasis = Math.Floor(freiKapazitaet / stueckzeit)
            If Not calcMengeToGrobplanME Then Return mengeBasis
            ' The quantity kind defaults to stock when no settings row exists, then converts the
            ' base quantity into the planning unit.
            Dim mengenart = MengenUmrechnung.LAGER
            Using r = SqlGrobplan.Command(man, "SELECT Mengenart FROM abaGrobplanEinstellungen WHERE Mandant = @Mandant").ExecuteReader()
                If r.Read() Then mengenart = r.GetInt16("Mengenart")
            End Using
            Return New MengenUmrechnung(man, artikelnummer, auspraegungId, mengenart).BasismengeToGrobplanMenge(mengeBasis)
        End Function

    End Class

End Namespace
