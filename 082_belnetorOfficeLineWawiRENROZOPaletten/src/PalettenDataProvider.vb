' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: reads and writes pallets (abaPaletten,
' abaPalettenPos, abaPalettenPosChargen) and finds them by what moved them (abaPalettenReferenzen).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine
Imports belnetor.OfficeLine.Integration
Imports Conv = Sagede.Core.Tools.ConversionHelper

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' Only shared members; the private constructor keeps it from being created.
    ''' </summary>
    Public NotInheritable Class PalettenDataProvider

        Private Sub New()
        End Sub

        ''' <summary>Writes the pallet with its lines and batches (replacing what was stored).</summary>
        Public Shared Sub Save(palette As Palette)
            Dim man = palette.Mandant
            ' The stored pallet, lines and batches are deleted by key and then inserted again.
            ' Lines removed in memory therefore disappear from the tables too.
            Ausfuehren(man, "DELETE FROM abaPaletten WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1; DELETE FROM abaPalettenPos WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1; DELETE FROM abaPalettenPosChargen WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1", palette.Versandeinheit, palette.Belegjahr)
            ' Weights are recomputed before the insert, so the stored weights always match the
            ' lines and the carrier.
            palette.RecalcGewichte()
            Dim vater = palette.VaterPalette
            ' A parent object wins over the stored VaterVersandeinheit and VaterBelegJahr. Without
            ' either, a NULL parent is written.
            Ausfuehren(man, "INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID, GUID, Aktiv, IstGeloescht, VaterVersandeinheit, VaterBelegjahr, LagerplatzID, IstInBestand, FreigabeStatus, Herstellungsdatum, Kunde, KundeName1, Lieferant, LieferantName1, Bestellnummer, Transporteinheit, Ladungstraeger, LadungstraegerAnzahl, Nettogewicht, Bruttogewicht, Taragewicht, PalettenEtikettenJob, ProdAuftragNr, RFID) " &
                       "VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25)",
                       palette.Versandeinheit, palette.Belegjahr, palette.PalId, palette.GUID, Flag(palette.Aktiv), Flag(palette.IstGeloescht),
                       If(vater IsNot Nothing, vater.Versandeinheit, If(palette.VaterVersandeinheit = "", Nothing, palette.VaterVersandeinheit)), If(vater Is Nothing, palette.VaterBelegJahr, vater.Belegjahr),
                       palette.LagerplatzID, Flag(palette.IstInBestand), palette.FreigabeStatus, palette.Herstellungsdatum, palette.Kunde, palette.KundeName1,
                       palette.Lieferant, palette.LieferantName1, palette.Bestellnummer, palette.Transporteinheit,
                       If(palette.Ladungstraeger Is Nothing, "", palette.Ladungstraeger.Kennzeichen), If(palette.Ladungstraeger Is Nothing, 0, palette.Ladungstraeger.Anzahl),
                       palette.Nettogewicht, palette.Bruttogewicht, palette.Taragewicht, palette.PalettenEtikettenJob, palette.ProdAuftragNummer, palette.RFID)
            For Each pos As PalettePosition In palette.Positionen
                ' Only these columns are stored for a line. Values not listed, such as conversion
                ' factors, come back from Load with the constructor's defaults.
                Ausfuehren(man, "INSERT INTO abaPalettenPos (Mandant, Versandeinheit, Belegjahr, StID, Artikelnummer, AuspraegungID, Bezeichnung1, Menge, Mengeart, Mengeneinheit, MengeBasis, MengeBasisEinheit, PalID) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11)",
                           palette.Versandeinheit, palette.Belegjahr, pos.StID, pos.Artikelnummer, pos.AuspraegungID, pos.Bezeichnung1, pos.Menge, pos.Mengeart, pos.Mengeneinheit, pos.MengeBasis, pos.MengeBasisEinheit, palette.PalId)
                For Each c In pos.Chargen
                    Ausfuehren(man, "INSERT INTO abaPalettenPosChargen (Mandant, Versandeinheit, Belegjahr, StID, Charge, Menge) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4)",
                               palette.Versandeinheit, palette.Belegjahr, pos.StID, c.Charge, c.Menge)
                Next
            Next
            ' Marks the object as matching the stored rows.
            palette.IstGespeichert = True
        End Sub

        ''' <summary>The stored pallet with its lines and batches; Nothing when there is none.</summary>
        Public Shared Function Load(mandant As Mandant, versandeinheit As String, belegjahr As Short) As Palette
            Dim pal As Palette = Nothing
            Dim kz As String, anzahl As Integer
            Using r = Cmd(mandant, "SELECT * FROM abaPaletten WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1", versandeinheit, belegjahr).ExecuteReader()
                ' No abaPaletten row means no pallet, and lines or batches are not read then.
                If Not r.Read() Then Return Nothing
                pal = New Palette(mandant, Nve(r("Versandeinheit")), r.GetInt16("Belegjahr"))
                pal.PalId = r.GetInt32("PalID")
                pal.GUID = r.GetString("GUID")
                pal.Aktiv = r.GetInt16("Aktiv") <> 0
                pal.IstGeloescht = r.GetInt16("IstGeloescht") <> 0
                pal.VaterVersandeinheit = Nve(r("VaterVersandeinheit"))
                pal.VaterBelegJahr = r.GetInt16("VaterBelegjahr")
                pal.LagerplatzID = r.GetInt32("LagerplatzID")
                pal.IstInBestand = r.GetInt16("IstInBestand") <> 0
                pal.FreigabeStatus = r.GetInt16("FreigabeStatus")
                pal.Herstellungsdatum = r.GetDateTime("Herstellungsdatum")
                pal.Kunde = r.GetString("Kunde")
                pal.KundeName1 = r.GetString("KundeName1")
                pal.Lieferant = r.GetString("Lieferant")
                pal.LieferantName1 = r.GetString("LieferantName1")
                pal.Bestellnummer = r.GetString("Bestellnummer")
                pal.Transporteinheit = r.GetString("Transporteinheit")
                pal.Nettogewicht = r.GetDecimal("Nettogewicht")
                pal.Bruttogewicht = r.GetDecimal("Bruttogewicht")
                pal.Taragewicht = r.GetDecimal("Taragewicht")
                pal.PalettenEtikettenJob = r.GetInt32("PalettenEtikettenJob")
                pal.ProdAuftragNummer = r.GetInt32("ProdAuftragNr")
                pal.RFID = r.GetString("RFID")
                kz = r.GetString("Ladungstraeger")
                anzahl = r.GetInt32("LadungstraegerAnzahl")
            End Using
            ' The carrier is loaded only when a code was stored, and the stored count is applied
            ' after the load.
            If kz <> "" Then
                LadungstraegerDataProvider.LoadLadungstraeger(mandant, New Ladungstraeger(mandant, PalettenEnum.Ladungstraegertyp.Ladungstraeger, pal), kz)
                pal.Ladungstraeger.Anzahl = anzahl
            End If
            ' ORDER BY StID keeps the lines in number order, so AddPosition continues after the
            ' highest StID.
            Using r = Cmd(mandant, "SELECT * FROM abaPalettenPos WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1 ORDER BY StID", versandeinheit, belegjahr).ExecuteReader()
                While r.Read()
                    Dim pos As New PalettePosition(mandant, pal.Errors)
                    pos.ParentPalette = pal
                    pos.StID = r.GetInt32("StID")
                    pos.Artikelnummer = r.GetString("Artikelnummer")
                    pos.AuspraegungID = r.GetInt32("AuspraegungID")
                    pos.Bezeichnung1 = r.GetString("Bezeichnung1")
                    pos.Menge = r.GetDecimal("Menge")
                    pos.Mengeart = r.GetInt16("Mengeart")
                    pos.Mengeneinheit = r.GetString("Mengeneinheit")
                    pos.MengeBasis = r.GetDecimal("MengeBasis")
                    pos.MengeBasisEinheit = r.GetString("MengeBasisEinheit")
                    pal.Positionen.Add(pos)
                End While
            End Using
            Using r = Cmd(mandant, "SELECT * FROM abaPalettenPosChargen WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1", versandeinheit, belegjahr).ExecuteReader()
                While r.Read()
                    ' Batch rows are matched to lines by their StID as a string key. Rows whose
                    ' line is not found are skipped.
                    Dim pos = TryCast(pal.Positionen(CStr(r.GetInt32("StID"))), PalettePosition)
                    If pos IsNot Nothing Then pos.Chargen.Add(New ChargenEintrag() With {.Charge = r.GetString("Charge"), .Menge = r.GetDecimal("Menge")})
                End While
            End Using
            ' Marks the object as matching the stored rows.
            pal.IstGespeichert = True
            Return pal
        End Function

        ''' <summary>The pallets a source moved (abaPalettenReferenzen), each once.</summary>
        Friend Shared Function LoadReferenziert(mandant As Mandant, referenzTyp As TrackingEventType(), referenzId As Integer, referenzPosId As Integer, erfassungsart As Short) As PalettenCollection
            Dim col As New PalettenCollection(mandant, Nothing, Nothing)
            ' The first and the last entry of referenzTyp fill the two IN slots, so a one-entry
            ' array uses the same type twice. A referenzPosId of 0 leaves the position filter out.
            Dim sql = "SELECT DISTINCT Versandeinheit, Belegjahr FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp IN (@p3, @p4) AND ReferenzID = @p0 AND Erfassungsart = @p1" &
                      If(referenzPosId <> 0, " AND ReferenzPosID = @p2", "") & " ORDER BY Versandeinheit"
            ' The keys are read completely first, so the reader is closed before Load runs its own
            ' queries.
            Dim keys As New List(Of Tuple(Of String, Short))
            Using r = Cmd(mandant, sql, referenzId, erfassungsart, referenzPosId, CShort(referenzTyp.First()), CShort(referenzTyp.Last())).ExecuteReader()
                While r.Read()
                    keys.Add(Tuple.Create(r.GetString("Versandeinheit"), r.GetInt16("Belegjahr")))
                End While
            End Using
            For Each k In keys
                Dim p = Load(mandant, k.Item1, k.Item2)
                ' Pairs whose pallet row no longer exists are left out.
                If p IsNot Nothing Then col.Add(p)
            Next
            Return col
        End Function

        ''' <summary>
        ''' Document references cover both sender documents and inventories.
        ''' </summary>
        Private Shared ReadOnly BelegTypen As TrackingEventType() = {TrackingEventType.Senderbeleg, TrackingEventType.Inventur}

        Public Shared Function GetPaletten(mandant As Mandant, beleg As Beleg, fullStructure As Boolean) As PalettenCollection
            Dim col = LoadReferenziert(mandant, BelegTypen, beleg.Handle, 0, CShort(beleg.Erfassungsart))
            ' Without fullStructure the pallets keep their header values, but their lines are
            ' cleared after loading.
            If Not fullStructure Then
                For Each p In col.Paletten
                    p.Positionen.Clear()
                Next
            End If
            Return col
        End Function

        Public Shared Function GetPaletten(mandant As Mandant, belegPosition As BelegPosition) As PalettenCollection
            ' The document's handle is the ReferenzID and the position's handle narrows it to
            ' ReferenzPosID.
            Return LoadReferenziert(mandant, BelegTypen, belegPosition.Parent.Handle, belegPosition.Handle, CShort(belegPosition.Erfassungsart))
        End Function

        Public Shared Function GetPaletten(mandant As Mandant, buchung As LagerplatzBuchung) As PalettenCollection
            ' Stock bookings and feedback are looked up with capture type 0.
            Return LoadReferenziert(mandant, {TrackingEventType.Lagerbuchung}, buchung.Handle, 0, 0)
        End Function

        Public Shared Function GetPaletten(mandant As Mandant, rueckmeldung As Rueckmeldung) As PalettenCollection
            Return LoadReferenziert(mandant, {TrackingEventType.GeplanteRueckmeldung}, rueckmeldung.Handle, 0, 0)
        End Function

        ''' <summary>Sets the customer account of the pallet; False when the account does not exist.</summary>
        Public Shared Function SetKunde(mandant As Mandant, palette As Palette, kto As String) As Boolean
            ' The second query tells a missing account apart from an account without an address.
            ' Only a missing account returns False with error 4001.
            Dim adresse = Wert(mandant, "SELECT Adresse FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @p0", kto)
            If adresse Is Nothing AndAlso Wert(mandant, "SELECT COUNT(*) FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @p0", kto).ToString() = "0" Then
                palette.Errors.AppendError(4001, "Konto " & kto & " nicht vorhanden")
                Return False
            End If
            ' The account is set only after the check passes, so a failed call leaves the pallet
            ' unchanged.
            palette.Kunde = kto
            palette.KundeAdressNummer = Conv.ToInt32(adresse)
            Return True
        End Function

        Public Shared Function SetLieferant(mandant As Mandant, palette As Palette, kto As String) As Boolean
            Dim adresse = Wert(mandant, "SELECT Adresse FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @p0", kto)
            If adresse Is Nothing AndAlso Wert(mandant, "SELECT COUNT(*) FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @p0", kto).ToString() = "0" Then
                palette.Errors.AppendError(4001, "Konto " & kto & " nicht vorhanden")
                Return False
            End If
            palette.Lieferant = kto
            palette.LieferantAdressNummer = Conv.ToInt32(adresse)
            Return True
        End Function

        ''' <summary>Fills the feedback's stock positions from the pallets on stock for its article.</summary>
        Public Shared Function FillLagerPositionenMitBestand(mandant As Mandant, rueckmeldung As Rueckmeldung) As Boolean
            ' Passes bin 0, so stock on every bin counts, and passes no pallet manager.
            Return FillLagerPositionenMitBestand(mandant, rueckmeldung.Artikelnummer, rueckmeldung.AuspraegungId, 0, rueckmeldung.FaBelID, rueckmeldung.Menge, rueckmeldung.LagerPositionen, Nothing, rueckmeldung)
        End Function

        ''' <summary>
        ''' Fills stock positions (bin, quantity, batch) for the base quantity from the pallets on stock
        ''' (FIFO, only on the bin when given). False when the stock does not cover the quantity.
        ''' </summary>
        Public Shared Function FillLagerPositionenMitBestand(mandant As Mandant, artikelnummer As String, auspraegungId As Integer, platzId As Integer, faBelId As Integer, mengeBasis As Decimal, lagerplaetze As LagerPositionCollection, palettenManager As PalettenManager, rueckmeldung As Rueckmeldung) As Boolean
            ' Stock references come sorted FIFO, so the oldest pallets are reserved first.
            Dim refs = PalPosReferenceDataProvider.GetBestand(mandant, artikelnummer, auspraegungId, platzId, mengeBasis, Nothing, Nothing, abaEnumPal.PalettenPosRefSortEnum.FIFO, 0, 0)
            refs.Reserve(mengeBasis)
            ' Earlier positions in the target list are dropped, so the list holds only what this
            ' call reserves.
            lagerplaetze.Clear()
            For Each r In refs.OfType(Of PalettePosReference)().Where(Function(x) x.MengeBasisReserviert > 0D)
                Dim lp = r.ReservedLagerPos
                ' Reservations on the same bin are merged into one position. Example: 4 and 2
                ' reserved on bin 5 give one position of 6 with both batches.
                Dim vorhanden = lagerplaetze.FirstOrDefault(Function(x) x.PlatzId = lp.PlatzId)
                If vorhanden Is Nothing Then
                    lagerplaetze.Add(lp)
                Else
                    vorhanden.MengeBasis += lp.MengeBasis : vorhanden.Menge += lp.Menge
                    ChargenEintragCollectionExtensions.Merge(vorhanden.Chargen, lp.Chargen)
                End If
            Next
            ' Each pallet with a reservation is loaded once. Pallets are matched by ToString, that
            ' is Versandeinheit/Belegjahr.
            If palettenManager IsNot Nothing Then palettenManager.PalettenQuell.AddRange(refs.OfType(Of PalettePosReference)().Where(Function(x) x.MengeBasisReserviert > 0D).Select(Function(x) Load(mandant, x.Versandeinheit, x.BelegJahr)).Where(Function(p) p IsNot Nothing).GroupBy(Function(p) p.ToString()).Select(Function(g) g.First()))
            ' True only when the reserved total equals the requested base quantity exactly.
            Return refs.MengeBasisReserved() = mengeBasis
        End Function

    End Class

End Namespace
