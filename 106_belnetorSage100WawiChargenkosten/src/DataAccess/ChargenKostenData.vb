Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities
Imports belnetor.Sage100.Wawi.Chargenkosten.Helper

Namespace belnetor.Sage100.Wawi.Chargenkosten.DataAccess

    ''' <summary>Batch costs (abaChargenKosten) and the host's feedback, batches, production orders and purchase lines.</summary>
    Public Class ChargenKostenData

        Private Shared Function Command(man As Mandant, sql As String) As IGenericCommand
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            Return cmd
        End Function

        ''' <summary>
        ''' Adds the batch key of article, variant and batch on top of the company parameter.
        ''' </summary>
        Private Shared Function BatchCommand(man As Mandant, sql As String, artikel As String, auspraegungId As Integer, charge As String) As IGenericCommand
            Dim cmd = Command(man, sql)
            cmd.AppendInParameter("Artikelnummer", GetType(String), artikel)
            cmd.AppendInParameter("AuspraegungID", GetType(Integer), auspraegungId)
            cmd.AppendInParameter("Charge", GetType(String), charge)
            Return cmd
        End Function

        ''' <summary>The production order whose finished report names the batch; 0 for a batch not produced.</summary>
        Public Shared Function GetFaBelId(man As Mandant, artikel As String, auspraegungId As Integer, charge As String) As Integer
            ' Of the finished reports for the batch, the highest feedback id wins, so a batch
            ' reported by several production orders is tied to the latest one.
            Dim cmd = BatchCommand(man, "SELECT TOP 1 FaBelID FROM KHKPpsRueckmeldungen WHERE Mandant = @Mandant AND RueckmeldungTyp = @Typ" &
                                   " AND Artikelnummer = @Artikelnummer AND AuspraegungID = @AuspraegungID AND Charge = @Charge ORDER BY RueckmeldungID DESC", artikel, auspraegungId, charge)
            ' The report kind is appended after BatchCommand built the key parameters.
            cmd.AppendInParameter("Typ", GetType(Short), CShort(nRueckmeldungsTyp.Fertigmeldung))
            ' IsChargeProduced reads a result of 0 as no production order.
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(cmd.ExecuteScalar())
        End Function

        Public Shared Function IsChargeProduced(man As Mandant, artikel As String, auspraegungId As Integer, charge As String) As Boolean
            Return GetFaBelId(man, artikel, auspraegungId, charge) <> 0
        End Function

        Public Shared Function ReadBestand(man As Mandant, artikel As String, auspraegungId As Integer, charge As String) As Decimal
            ' The host's batch table names its article column Artikel; the batch's stock is read
            ' from there.
            Return Sagede.Core.Tools.ConversionHelper.ToDecimal(BatchCommand(man, "SELECT Bestand FROM KHKChargen WHERE Mandant = @Mandant AND Artikel = @Artikelnummer" &
                                                                             " AND AuspraegungID = @AuspraegungID AND Charge = @Charge", artikel, auspraegungId, charge).ExecuteScalar())
        End Function

        ''' <summary>
        ''' Nullable, so a missing cost stays apart from a stored 0.
        ''' </summary>
        Private Shared Function Wert(r As IGenericReader, name As String) As Decimal?
            If r.IsDBNull(name) Then Return Nothing
            Return r.GetDecimal(name)
        End Function

        ''' <summary>The stored costs of the batch; Nothing when none are stored.</summary>
        Public Shared Function ReadKosten(man As Mandant, artikel As String, auspraegungId As Integer, charge As String) As RmKosten
            Using r = BatchCommand(man, "SELECT * FROM abaChargenKosten WHERE Mandant = @Mandant AND Artikelnummer = @Artikelnummer" &
                                   " AND AuspraegungID = @AuspraegungID AND Charge = @Charge", artikel, auspraegungId, charge).ExecuteReader()
                ' Only the first matching row is read; Nothing when the batch has no stored costs.
                If Not r.Read() Then Return Nothing
                Dim k As New RmKosten With {.Artikelnummer = artikel, .AuspraegungId = auspraegungId, .Charge = charge,
                    .RueckmeldungTyp = CType(r.GetInt16("RueckmeldungTyp"), nRueckmeldungsTyp), .BelId = r.GetInt32("BelID"), .Lieferant = r.GetString("Lieferant"),
                    .MinDatumStart = r.GetDateTime("Datum"), .Menge = r.GetDecimal("Menge"), .AnzahlStunden = r.GetDecimal("AnzahlStunden"),
                    .Preis = Wert(r, "Preis"), .PreisEk = Wert(r, "PreisEk"), .KostenMaterial = Wert(r, "KostenMaterial"),
                    .KostenArbeitsplatz = Wert(r, "KostenArbeitsplatz"), .KostenArbeitsplatzLohn = Wert(r, "KostenArbeitsplatzLohn"),
                    .KostenGesamt = Wert(r, "KostenGesamt"), .IstKostenManuell = r.GetBoolean("IstKostenManuell"), .KostenManuell = Wert(r, "KostenManuell")}
                ' The actual-value fields take the stored costs with a missing value as 0.
                k.IstApkostenBetriebGes = k.KostenArbeitsplatz.GetValueOrDefault
                k.IstLokostenBetriebGes = k.KostenArbeitsplatzLohn.GetValueOrDefault
                k.IstGesamtpreis = k.KostenGesamt.GetValueOrDefault
                ' Only manual costs get a difference: manual 12.50 against a price of 11.80 gives
                ' 0.70.
                If k.IstKostenManuell Then k.KostenDifferenz = k.KostenManuell.GetValueOrDefault - k.Preis.GetValueOrDefault
                Return k
            End Using
        End Function

        ''' <summary>Writes the batch's costs (article, variant and batch of the item), replacing the stored ones.</summary>
        Public Shared Sub SaveKosten(man As Mandant, k As RmKosten)
            ' The stored row of the batch key is deleted before the insert, so saving the same
            ' batch twice leaves one row.
            BatchCommand(man, "DELETE FROM abaChargenKosten WHERE Mandant = @Mandant AND Artikelnummer = @Artikelnummer AND AuspraegungID = @AuspraegungID AND Charge = @Charge",
                         k.Artikelnummer, k.AuspraegungId, k.Charge).ExecuteNonQuery()
            Dim cmd = BatchCommand(man, "INSERT INTO abaChargenKosten (Mandant, Artikelnummer, AuspraegungID, Charge, RueckmeldungTyp, BelID, Lieferant, Datum, Menge, AnzahlStunden," &
                                   " Preis, PreisEk, KostenMaterial, KostenArbeitsplatz, KostenArbeitsplatzLohn, KostenGesamt, IstKostenManuell, KostenManuell) VALUES (@Mandant, @Artikelnummer," &
                                   " @AuspraegungID, @Charge, @Typ, @BelID, @Lieferant, @Datum, @Menge, @Stunden, @Preis, @PreisEk, @Material, @Ap, @Lohn, @Gesamt, @Manuell, @KostenManuell)",
                                   k.Artikelnummer, k.AuspraegungId, k.Charge)
            cmd.AppendInParameter("Typ", GetType(Short), CShort(k.RueckmeldungTyp))
            cmd.AppendInParameter("BelID", GetType(Integer), k.BelId)
            cmd.AppendInParameter("Lieferant", GetType(String), k.Lieferant)
            ' Date.MinValue means no date and is stored as null.
            cmd.AppendInParameter("Datum", GetType(Date), If(k.MinDatumStart = Date.MinValue, Nothing, CType(k.MinDatumStart, Object)))
            cmd.AppendInParameter("Menge", GetType(Decimal), k.Menge)
            cmd.AppendInParameter("Stunden", GetType(Decimal), k.AnzahlStunden)
            cmd.AppendInParameter("Preis", GetType(Decimal), k.Preis)
            cmd.AppendInParameter("PreisEk", GetType(Decimal), k.PreisEk)
            cmd.AppendInParameter("Material", GetType(Decimal), k.KostenMaterial)
            cmd.AppendInParameter("Ap", GetType(Decimal), k.KostenArbeitsplatz)
            cmd.AppendInParameter("Lohn", GetType(Decimal), k.KostenArbeitsplatzLohn)
            cmd.AppendInParameter("Gesamt", GetType(Decimal), k.KostenGesamt)
            ' The manual flag is stored as a Short, -1 for True and 0 for False or unset.
            cmd.AppendInParameter("Manuell", GetType(Short), If(k.IstKostenManuell.GetValueOrDefault, -1S, 0S))
            cmd.AppendInParameter("KostenManuell", GetType(Decimal), k.KostenManuell)
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' The feedback of a production order, one item per row: kind, article, batch, quantity, date, hours and the
        ''' costs of the hours at the work station's rates.
        ''' </summary>
        Public Shared Function ReadRueckmeldungen(man As Mandant, faBelId As Integer) As List(Of RmKosten)
            ' The left join keeps feedback without a known work station; ISNULL then gives rates
            ' of 0, so its costs become 0.
            Dim cmd = Command(man, "SELECT r.RueckmeldungTyp, r.Artikelnummer, r.AuspraegungID, r.Charge, r.Menge, r.Stunden, r.Datum," &
                              " ISNULL(a.Kostensatz, 0) AS Kostensatz, ISNULL(a.Lohnkostensatz, 0) AS Lohnkostensatz FROM KHKPpsRueckmeldungen r" &
                              " LEFT JOIN KHKPpsArbeitsplaetze a ON a.Mandant = r.Mandant AND a.Arbeitsplatznummer = r.Arbeitsplatz" &
                              " WHERE r.Mandant = @Mandant AND r.FaBelID = @FaBelID ORDER BY r.RueckmeldungID")
            cmd.AppendInParameter("FaBelID", GetType(Integer), faBelId)
            Dim liste As New List(Of RmKosten)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' Costs are hours times the station's rates: 2.5 hours at a rate of 40 give
                    ' 100.
                    Dim stunden = r.GetDecimal("Stunden")
                    liste.Add(New RmKosten With {.BelId = faBelId, .RueckmeldungTyp = CType(r.GetInt16("RueckmeldungTyp"), nRueckmeldungsTyp),
                        .Artikelnummer = r.GetString("Artikelnummer"), .AuspraegungId = r.GetInt32("AuspraegungID"), .Charge = r.GetString("Charge"),
                        .Menge = r.GetDecimal("Menge"), .AnzahlStunden = stunden, .MinDatumStart = r.GetDateTime("Datum"),
                        .KostenArbeitsplatz = stunden * r.GetDecimal("Kostensatz"), .KostenArbeitsplatzLohn = stunden * r.GetDecimal("Lohnkostensatz")})
                End While
            End Using
            Return liste
        End Function

        ''' <summary>The production orders within the options' limits; finished ones only unless unfinished are asked for.</summary>
        Public Shared Function ReadFertigungsauftraege(man As Mandant, options As RecalcOptions) As List(Of Integer)
            ' @Alle = 1 lifts the status filter; each limit given as null switches its own bound
            ' off, so empty options select every finished order.
            Dim cmd = Command(man, "SELECT FaBelID FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND (@Alle = 1 OR Status = 1)" &
                              " AND (@FaVon IS NULL OR FaBelID >= @FaVon) AND (@FaBis IS NULL OR FaBelID <= @FaBis)" &
                              " AND (@EndeVon IS NULL OR Beendetdatum >= @EndeVon) AND (@EndeBis IS NULL OR Beendetdatum <= @EndeBis) ORDER BY FaBelID")
            cmd.AppendInParameter("Alle", GetType(Integer), If(options.NichtBeendeteFertigungsauftraege, 1, 0))
            cmd.AppendInParameter("FaVon", GetType(Integer), options.FertigungsauftragVon)
            cmd.AppendInParameter("FaBis", GetType(Integer), options.FertigungsauftragBis)
            cmd.AppendInParameter("EndeVon", GetType(Date), options.BeendetDatumVon)
            cmd.AppendInParameter("EndeBis", GetType(Date), options.BeendetDatumBis)
            Dim ids As New List(Of Integer)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ids.Add(r.GetInt32("FaBelID"))
                End While
            End Using
            Return ids
        End Function

        ''' <summary>The purchase lines with a batch within the options' document limits, as purchased batch costs.</summary>
        Public Shared Function ReadEinkaufChargen(man As Mandant, options As RecalcOptions) As List(Of RmKosten)
            Dim cmd = Command(man, "SELECT b.BelID, b.A0Empfaenger, b.Belegdatum, p.Artikelnummer, p.AuspraegungID, p.Charge, p.Menge, p.Einzelpreis" &
                              " FROM KHKEKBelege b JOIN KHKEKBelegePositionen p ON p.Mandant = b.Mandant AND p.BelID = b.BelID" &
                              " WHERE b.Mandant = @Mandant AND p.Charge <> '' AND (@Kz IS NULL OR b.Belegkennzeichen = @Kz)" &
                              " AND (@DatumVon IS NULL OR b.Belegdatum >= @DatumVon) AND (@DatumBis IS NULL OR b.Belegdatum <= @DatumBis)" &
                              " AND (@NrVon IS NULL OR b.Belegnummer >= @NrVon) AND (@NrBis IS NULL OR b.Belegnummer <= @NrBis)" &
                              " AND (@JahrVon IS NULL OR b.Belegjahr >= @JahrVon) AND (@JahrBis IS NULL OR b.Belegjahr <= @JahrBis) ORDER BY b.Belegdatum, b.BelID")
            ' An empty or missing document mark is passed as null and so does not filter.
            cmd.AppendInParameter("Kz", GetType(String), If(String.IsNullOrEmpty(options.BelegartKennzeichen), Nothing, options.BelegartKennzeichen))
            cmd.AppendInParameter("DatumVon", GetType(Date), options.BelegdatumVon)
            cmd.AppendInParameter("DatumBis", GetType(Date), options.BelegdatumBis)
            cmd.AppendInParameter("NrVon", GetType(Integer), options.BelegnummerVon)
            cmd.AppendInParameter("NrBis", GetType(Integer), options.BelegnummerBis)
            cmd.AppendInParameter("JahrVon", GetType(Short), options.BelegjahrVon)
            cmd.AppendInParameter("JahrBis", GetType(Short), options.BelegjahrBis)
            Dim liste As New List(Of RmKosten)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' Purchased batches have no feedback kind, and the purchase unit price goes
                    ' into both Preis and PreisEk.
                    liste.Add(New RmKosten With {.RueckmeldungTyp = nRueckmeldungsTyp.Keine, .BelId = r.GetInt32("BelID"), .Lieferant = r.GetString("A0Empfaenger"),
                        .MinDatumStart = r.GetDateTime("Belegdatum"), .Artikelnummer = r.GetString("Artikelnummer"), .AuspraegungId = r.GetInt32("AuspraegungID"),
                        .Charge = r.GetString("Charge"), .Menge = r.GetDecimal("Menge"), .Preis = r.GetDecimal("Einzelpreis"), .PreisEk = r.GetDecimal("Einzelpreis")})
                End While
            End Using
            Return liste
        End Function

    End Class

End Namespace
