' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: stock of pallet lines per bin and what a
' source took (abaPalettenReferenzen), behaviour settings (abaPalettenVerhalten), article values of
' a pallet line (host table KHKArtikel), load carrier master data (abaLadungstraeger).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine
Imports belnetor.OfficeLine.Integration
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' A private constructor leaves only the shared members usable.
    ''' </summary>
    Public NotInheritable Class PalPosReferenceDataProvider

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Stock of the article on active pallets in stock, one reference per pallet line and batch;
        ''' only on the bin, with the batches and in the release state when given.
        ''' </summary>
        Public Shared Function GetBestand(mandant As Mandant, artikelnummer As String, auspraegungId As Integer, platzId As Integer, mengeBasis As Decimal, chargen As ChargenEintragCollection, serienNrn As SeriennummernEintragCollection, sortOrder As Integer, freigabeStatus As Integer, vorhalt As Integer) As PalettePosReferenceCollection
            ' Only active, undeleted pallets that are in stock are read. The LEFT JOIN yields one
            ' row per batch of a line, and one row for a line without batches. The bin and
            ' release-state conditions appear in the SQL only when their values are non-zero. All
            ' four values are still handed to Cmd.
            Dim col As New PalettePosReferenceCollection()
            Dim sql = "SELECT p.Versandeinheit, p.Belegjahr, p.LagerplatzID, p.Herstellungsdatum, s.StID, s.Artikelnummer, s.AuspraegungID, s.MengeBasis, c.Charge, c.Menge AS ChargenMenge " &
                      "FROM abaPaletten p INNER JOIN abaPalettenPos s ON s.Mandant = p.Mandant AND s.Versandeinheit = p.Versandeinheit AND s.Belegjahr = p.Belegjahr " &
                      "LEFT JOIN abaPalettenPosChargen c ON c.Mandant = s.Mandant AND c.Versandeinheit = s.Versandeinheit AND c.Belegjahr = s.Belegjahr AND c.StID = s.StID " &
                      "WHERE p.Mandant = @Mandant AND p.Aktiv <> 0 AND p.IstGeloescht = 0 AND p.IstInBestand <> 0 AND s.Artikelnummer = @p0 AND s.AuspraegungID = @p1" &
                      If(platzId <> 0, " AND p.LagerplatzID = @p2", "") & If(freigabeStatus <> 0, " AND p.FreigabeStatus = @p3", "")
            Using r = Cmd(mandant, sql, artikelnummer, auspraegungId, platzId, CShort(freigabeStatus)).ExecuteReader()
                While r.Read()
                    Dim charge = r.GetString("Charge")
                    ' Filters by batch in code after reading. When chargen is Nothing or empty,
                    ' every row is kept; otherwise rows whose batch is not in the list are
                    ' skipped.
                    If chargen IsNot Nothing AndAlso chargen.Count > 0 AndAlso Not chargen.Any(Function(c) c.Charge = charge) Then Continue While
                    Dim ref As New PalettePosReference(Nve(r("Versandeinheit")), r.GetInt16("Belegjahr"), r.GetInt32("StID"), r.GetString("Artikelnummer"), r.GetInt32("AuspraegungID"), charge)
                    ref.PlatzId = r.GetInt32("LagerplatzID")
                    ref.HerstellungsDatum = r.GetDateTime("Herstellungsdatum")
                    ' A row without a batch takes the line's whole quantity, and a batch row takes
                    ' that batch's quantity. For example, a line of 100 with batches A 60 and B 40
                    ' gives two references, of 60 and 40.
                    ref.MengeBasisBestand = If(charge = "", r.GetDecimal("MengeBasis"), r.GetDecimal("ChargenMenge"))
                    col.Add(ref)
                End While
            End Using
            ' Sorting happens once, after all rows have been read, using the collection's own sort
            ' order.
            col.Sort(sortOrder)
            Return col
        End Function

        ''' <summary>
        ''' Reads what one source recorded. The two ReferenzTyp values come from the first and last
        ''' element of typen, so a one-element array fills both with the same type. A posId of 0
        ''' drops the position filter. The reserved quantity is set equal to the stored quantity,
        ''' and the collection counts as manual if any row is.
        ''' </summary>
        Private Shared Function Lesen(mandant As Mandant, typen As TrackingEventType(), id As Integer, posId As Integer, erfassungsart As Short) As PalettePosReferenceCollection
            Dim col As New PalettePosReferenceCollection()
            Dim sql = "SELECT * FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp IN (@p3, @p4) AND ReferenzID = @p0 AND Erfassungsart = @p1" & If(posId <> 0, " AND ReferenzPosID = @p2", "")
            Using r = Cmd(mandant, sql, id, erfassungsart, posId, CShort(typen.First()), CShort(typen.Last())).ExecuteReader()
                While r.Read()
                    Dim ref As New PalettePosReference(r.GetString("Versandeinheit"), r.GetInt16("Belegjahr"), r.GetInt32("StID"), "", 0, r.GetString("Charge"))
                    ref.PlatzId = r.GetInt32("PlatzID")
                    ref.MengeBasisBestand = r.GetDecimal("MengeBasis")
                    ref.MengeBasisReserviert = ref.MengeBasisBestand
                    col.IstManuell = col.IstManuell OrElse r.GetInt16("IstManuell") <> 0
                    col.Add(ref)
                End While
            End Using
            Return col
        End Function

        ''' <summary>
        ''' The two event kinds that count as documents. The document read, delete and update all
        ''' match both of them.
        ''' </summary>
        Private Shared ReadOnly BelegTypen As TrackingEventType() = {TrackingEventType.Senderbeleg, TrackingEventType.Inventur}

        Public Shared Function GetPalPosReferencen(mandant As Mandant, belegPosition As BelegPosition) As PalettePosReferenceCollection
            ' The document handle becomes ReferenzID and the position handle becomes
            ' ReferenzPosID, so only this line's rows are read.
            Return Lesen(mandant, BelegTypen, belegPosition.Parent.Handle, belegPosition.Handle, CShort(belegPosition.Erfassungsart))
        End Function

        Public Shared Function GetPalPosReferencen(mandant As Mandant, buchung As LagerplatzBuchung) As PalettePosReferenceCollection
            ' Reads match only rows stored with Erfassungsart 0. Insert must therefore be given 0
            ' for bookings and feedback so their rows are found again.
            Return Lesen(mandant, {TrackingEventType.Lagerbuchung}, buchung.Handle, 0, 0)
        End Function

        Public Shared Function GetPalPosReferencen(mandant As Mandant, rueckmeldung As Rueckmeldung) As PalettePosReferenceCollection
            Return Lesen(mandant, {TrackingEventType.GeplanteRueckmeldung}, rueckmeldung.Handle, 0, 0)
        End Function

        Public Shared Sub ResetPalPosReferencen(mandant As Mandant, belegPosition As BelegPosition)
            ' Deletes only this position's rows, for both document event kinds, keyed like the
            ' read for the same position.
            Ausfuehren(mandant, "DELETE FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp IN (@p3, @p4) AND ReferenzID = @p0 AND ReferenzPosID = @p1 AND Erfassungsart = @p2", belegPosition.Parent.Handle, belegPosition.Handle, CShort(belegPosition.Erfassungsart), CShort(BelegTypen(0)), CShort(BelegTypen(1)))
        End Sub

        Public Shared Sub ResetPalPosReferencen(mandant As Mandant, buchung As LagerplatzBuchung)
            ' Deletes every row of the booking, with no filter on position or Erfassungsart.
            Ausfuehren(mandant, "DELETE FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp = @p0 AND ReferenzID = @p1", CShort(TrackingEventType.Lagerbuchung), buchung.Handle)
        End Sub

        Public Shared Sub ResetPalPosReferencen(mandant As Mandant, rueckmeldung As Rueckmeldung)
            Ausfuehren(mandant, "DELETE FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp = @p0 AND ReferenzID = @p1", CShort(TrackingEventType.GeplanteRueckmeldung), rueckmeldung.Handle)
        End Sub

        ''' <summary>Marks the line's references as set by hand (or not), so automatic distribution leaves them.</summary>
        Public Shared Sub RenewPalPosReferencen(mandant As Mandant, belegPosition As BelegPosition, setIstManuell As Boolean)
            ' Changes only the manual flag. Quantities, pallets and bins of the line's rows stay
            ' as they are.
            Ausfuehren(mandant, "UPDATE abaPalettenReferenzen SET IstManuell = @p3 WHERE Mandant = @Mandant AND ReferenzTyp IN (@p4, @p5) AND ReferenzID = @p0 AND ReferenzPosID = @p1 AND Erfassungsart = @p2", belegPosition.Parent.Handle, belegPosition.Handle, CShort(belegPosition.Erfassungsart), Flag(setIstManuell), CShort(BelegTypen(0)), CShort(BelegTypen(1)))
        End Sub

        ''' <summary>Records what the source took from a pallet line.</summary>
        Public Shared Sub Insert(mandant As Mandant, typ As TrackingEventType, id As Integer, posId As Integer, erfassungsart As Short, pos As PalettePosition, charge As String, mengeBasis As Decimal, platzId As Integer)
            ' New rows always start as not manual. A Nothing batch is stored as "", which is how
            ' rows without a batch are read back. The bin comes from platzId, not from the pallet
            ' line.
            Ausfuehren(mandant, "INSERT INTO abaPalettenReferenzen (Mandant, ReferenzTyp, ReferenzID, ReferenzPosID, Erfassungsart, Versandeinheit, Belegjahr, StID, Charge, MengeBasis, PlatzID, IstManuell) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, 0)",
                       CShort(typ), id, posId, erfassungsart, pos.Versandeinheit, pos.Belegjahr, pos.StID, If(charge, ""), mengeBasis, platzId)
        End Sub

    End Class

    ''' <summary>
    ''' A private constructor leaves only the shared members usable.
    ''' </summary>
    Public NotInheritable Class BehaviourConfigurationDataProvider

        Private Sub New()
        End Sub

        Public Shared Function Exists(mandant As Mandant, eventType As TrackingEventType, kennzeichen As String) As Boolean
            ' The count is compared as text with "0", so any stored row gives True. A Nothing key
            ' is searched as "", matching Create.
            Return Wert(mandant, "SELECT COUNT(*) FROM abaPalettenVerhalten WHERE Mandant = @Mandant AND EventType = @p0 AND Kennzeichen = @p1", CShort(eventType), If(kennzeichen, "")).ToString() <> "0"
        End Function

        ''' <summary>The behaviour stored for the event kind and key; all off when none is stored.</summary>
        Public Shared Function Create(mandant As Mandant, eventType As TrackingEventType, kennzeichen As String, verursacher As Object, detail As String) As BehaviorConfiguration
            ' When no row exists, every setting keeps its initial value, so the result is the "all
            ' off" configuration. Only the first row read is used.
            Dim c As New BehaviorConfiguration() With {.EventType = eventType, .Kennzeichen = If(kennzeichen, "")}
            Using r = Cmd(mandant, "SELECT * FROM abaPalettenVerhalten WHERE Mandant = @Mandant AND EventType = @p0 AND Kennzeichen = @p1", CShort(eventType), c.Kennzeichen).ExecuteReader()
                If r.Read() Then
                    c.LagerWirkung = r.GetInt16("LagerWirkung")
                    c.PalettePruefBestand = r.GetInt16("PruefBestand")
                    c.GesperrtePalettenZulaessig = r.GetInt16("GesperrteZulaessig") <> 0
                    c.NichtVorhandenePalettenZulaessig = r.GetInt16("NichtVorhandeneZulaessig") <> 0
                    c.PaletteNegativeMengeZulassig = r.GetInt16("NegativeMengeZulaessig") <> 0
                    c.IstMengePalettenAenderbar = r.GetInt16("MengeAenderbar") <> 0
                    c.IstPalettenLagerplatzAktualisieren = r.GetInt16("LagerplatzAktualisieren") <> 0
                    c.IstVerteiltePalettenZusammenfassen = r.GetInt16("VerteilteZusammenfassen") <> 0
                    c.OnlineKommisionierungModus = r.GetInt16("OnlineKommissionierung")
                    c.Split = r.GetInt16("Split") <> 0
                End If
            End Using
            Return c
        End Function

        ''' <summary>Stores the behaviour for its event kind and key.</summary>
        Public Shared Sub Save(mandant As Mandant, c As BehaviorConfiguration)
            ' Saving replaces the stored row: the delete removes any earlier row for the event
            ' kind and key, then a single row is inserted. Unlike Create, the key is not defaulted
            ' here, so c.Kennzeichen must already be set.
            Ausfuehren(mandant, "DELETE FROM abaPalettenVerhalten WHERE Mandant = @Mandant AND EventType = @p0 AND Kennzeichen = @p1", CShort(c.EventType), c.Kennzeichen)
            Ausfuehren(mandant, "INSERT INTO abaPalettenVerhalten (Mandant, EventType, Kennzeichen, LagerWirkung, PruefBestand, GesperrteZulaessig, NichtVorhandeneZulaessig, NegativeMengeZulaessig, MengeAenderbar, LagerplatzAktualisieren, VerteilteZusammenfassen, OnlineKommissionierung, Split) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)",
                       CShort(c.EventType), c.Kennzeichen, CShort(c.LagerWirkung), CShort(c.PalettePruefBestand), Flag(c.GesperrtePalettenZulaessig), Flag(c.NichtVorhandenePalettenZulaessig), Flag(c.PaletteNegativeMengeZulassig),
                       Flag(c.IstMengePalettenAenderbar), Flag(c.IstPalettenLagerplatzAktualisieren), Flag(c.IstVerteiltePalettenZusammenfassen), CShort(c.OnlineKommisionierungModus), Flag(c.Split))
        End Sub

    End Class

    Public NotInheritable Class PalettePositionDataProvider

        Private Sub New()
        End Sub

        ''' <summary>Sets the article of a pallet line from the article master (KHKArtikel); False when it does not exist.</summary>
        Public Shared Function SetArtikel(mandant As Mandant, pos As PalettePosition, artikelnummer As String, auspraegungId As Integer, mengeEKUmrechnung As Decimal, mengeEKEinheit As String, mengeEKNKS As Short, artikel As Object) As Boolean
            ' The article is found by number only; auspraegungId is stored without being checked.
            ' On a miss, error 4002 goes to the line's Errors and nothing on the line changes.
            Using r = Cmd(mandant, "SELECT Bezeichnung1, Lagermengeneinheit FROM KHKArtikel WHERE Mandant = @Mandant AND Artikelnummer = @p0", artikelnummer).ExecuteReader()
                If Not r.Read() Then
                    pos.Errors.AppendError(4002, "Artikel " & artikelnummer & " nicht vorhanden")
                    Return False
                End If
                pos.Artikelnummer = artikelnummer
                pos.AuspraegungID = auspraegungId
                pos.Bezeichnung1 = r.GetString("Bezeichnung1")
                pos.MengeBasisEinheit = r.GetString("Lagermengeneinheit")
                ' The stock, sales and line units are all set to the article's stock unit.
                pos.MengeLagerEinheit = pos.MengeBasisEinheit
                pos.MengeVKEinheit = pos.MengeBasisEinheit
                pos.Mengeneinheit = pos.MengeBasisEinheit
            End Using
            ' A conversion factor of 0 leaves the line's current factor unchanged. An empty
            ' purchase unit falls back to the stock unit, while the decimal places are always
            ' overwritten.
            If mengeEKUmrechnung <> 0D Then pos.MengeEKUmrechnung = mengeEKUmrechnung
            pos.MengeEKEinheit = If(String.IsNullOrEmpty(mengeEKEinheit), pos.MengeBasisEinheit, mengeEKEinheit)
            pos.MengeEKNKS = mengeEKNKS
            Return True
        End Function

    End Class

    Public NotInheritable Class LadungstraegerDataProvider

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Carriers and layer separators share one table and differ only by Typ, so both public
        ''' loaders call this. A missing row throws InvalidOperationException before any field of lt
        ''' is changed.
        ''' </summary>
        Friend Shared Sub Laden(mandant As Mandant, lt As Ladungstraeger, kennzeichen As String, typ As PalettenEnum.Ladungstraegertyp)
            Using r = Cmd(mandant, "SELECT * FROM abaLadungstraeger WHERE Mandant = @Mandant AND Kennzeichen = @p0 AND Typ = @p1", kennzeichen, CShort(typ)).ExecuteReader()
                If Not r.Read() Then Throw New InvalidOperationException("Ladungsträger " & kennzeichen & " nicht vorhanden")
                lt.Kennzeichen = kennzeichen
                lt.Typ = typ
                lt.Bezeichnung = r.GetString("Bezeichnung")
                lt.Matchcode = r.GetString("Matchcode")
                lt.Laenge = r.GetDecimal("Laenge")
                lt.Breite = r.GetDecimal("Breite")
                lt.Hoehe = r.GetDecimal("Hoehe")
                lt.Gewicht = r.GetDecimal("Gewicht")
                lt.Artikelnummer = r.GetString("Artikelnummer")
            End Using
        End Sub

        ''' <summary>Fills the carrier from its master data; throws when there is none.</summary>
        Public Shared Sub LoadLadungstraeger(mandant As Mandant, lt As Ladungstraeger, kennzeichen As String)
            Laden(mandant, lt, kennzeichen, PalettenEnum.Ladungstraegertyp.Ladungstraeger)
        End Sub

    End Class

    Public NotInheritable Class LagentrennerDataProvider

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Loads the master data with type Lagentrenner, so a carrier with the same mark is not
        ''' found.
        ''' </summary>
        Public Shared Sub LoadLagentrenner(mandant As Mandant, lt As Ladungstraeger, kennzeichen As String)
            LadungstraegerDataProvider.Laden(mandant, lt, kennzeichen, PalettenEnum.Ladungstraegertyp.Lagentrenner)
        End Sub

    End Class

End Namespace
