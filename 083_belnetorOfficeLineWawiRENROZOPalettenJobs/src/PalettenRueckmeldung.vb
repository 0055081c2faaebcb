' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: production feedback per pallet. The
' finished quantity of a production order is split over pallets (abaPalettenRueckmeldungen); each
' processed item becomes the host's feedback (finished, type 6) and books its pallet into stock.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine
Imports belnetor.OfficeLine.Integration
Imports Conv = Sagede.Core.Tools.ConversionHelper

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

    Partial Public Class PalettenRueckmeldung

        ''' <summary>
        ''' Passed as RueckmeldungTyp to the host's Rueckmeldung in Verarbeiten, so every item is
        ''' reported as a finished-goods feedback.
        ''' </summary>
        Public Const RueckmeldungTypFertigmeldung As Short = 6

        ''' <summary>
        ''' The conversion factor starts at 1, so base and stock quantities are equal until
        ''' NeuesItem derives a factor from the collection's quantities.
        ''' </summary>
        Public Sub New(mandant As Mandant, faBelId As Integer, parentFaBelId As Integer, faBelPosId As Integer, etikettenJobId As Integer)
            Me.Mandant = mandant
            Me.lFaBelId = faBelId
            Me.lParentFaBelId = parentFaBelId
            Me.lFaBelPosId = faBelPosId
            Me.EtikettenJobId = etikettenJobId
            cUmrechnungsFaktorLME = 1D
            nDezimalstellenBasis = 3 : nDezimalstellenLager = 3
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public Property lParentFaBelId As Integer
        Public Property sVersandeinheit As String = ""
        Public Property nBelegJahr As Short
        Public Property lStID As Integer
        Public Property sArtikelnummer As String = ""
        Public Property sBezeichnung1 As String = ""
        Public Property sBezeichnung2 As String = ""
        Public Property cMengeBasis As Decimal
        Public Property cMengeLager As Decimal
        Public Property cLagerbestand As Decimal
        ''' <summary>
        ''' Base units per stock unit, so a stock quantity is MengeBasis divided by this factor. For
        ''' example, 240 base over 20 stock gives 12, and a pallet of 60 base is then 5 stock units.
        ''' </summary>
        Public Property cUmrechnungsFaktorLME As Decimal
        Public Property nDezimalstellenBasis As Short
        Public Property nDezimalstellenLager As Short
        ''' <summary>
        ''' Host feedback handle, where 0 means not yet processed. RefreshReservierung, Verarbeiten
        ''' and Verarbeiten2 all rely on the value 0 to find unprocessed items.
        ''' </summary>
        Public Property lRueckmeldungID As Integer
        Public Property LagerplatzID As Integer
        Public Property PosType As Integer
        ''' <summary>
        ''' Filled from the pallet position's batches in InitRueckmeldungenForPalette; bSave does
        ''' not write it.
        ''' </summary>
        Public Property chargen As New ChargenEintragCollection
        Public Property SerienNr As New SeriennummernEintragCollection

        ''' <summary>
        ''' Looks up the article in KHKArtikel. When no row is found it returns False and leaves
        ''' every field, including HatVarianten, unchanged.
        ''' </summary>
        Public Function bSetArtikel(artikelnummer As String, auspraegungId As Integer) As Boolean
            Using r = Cmd(Mandant, "SELECT Bezeichnung1, Lagermengeneinheit FROM KHKArtikel WHERE Mandant = @Mandant AND Artikelnummer = @p0", artikelnummer).ExecuteReader()
                If Not r.Read() Then Return False
                sArtikelnummer = artikelnummer
                Me.AuspraegungId = auspraegungId
                sBezeichnung1 = r.GetString("Bezeichnung1")
                sLagermengeneinheit = r.GetString("Lagermengeneinheit")
            End Using
            HatVarianten = auspraegungId <> 0
            Return True
        End Function

        ''' <summary>Writes the item (a new one gets its id first).</summary>
        Public Function bSave() As Boolean
            ' An item with id 0 first draws a new id for abaPalettenRueckmeldungen from
            ' Mandant.GetTan, so later saves reuse that id.
            If lPalettenRueckmeldungID = 0 Then lPalettenRueckmeldungID = Mandant.GetTan("abaPalettenRueckmeldungen")
            ' The delete followed by an insert makes saving repeatable: a second bSave replaces
            ' the row instead of adding a duplicate.
            Ausfuehren(Mandant, "DELETE FROM abaPalettenRueckmeldungen WHERE Mandant = @Mandant AND PalettenRueckmeldungID = @p0", lPalettenRueckmeldungID)
            Ausfuehren(Mandant, "INSERT INTO abaPalettenRueckmeldungen (Mandant, PalettenRueckmeldungID, FaBelID, ParentFaBelID, FaBelPosID, EtikettenJobID, Versandeinheit, Belegjahr, StID, Artikelnummer, AuspraegungID, MengeBasis, MengeLager, PlatzID, RueckmeldungID) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13)",
                       lPalettenRueckmeldungID, lFaBelId, lParentFaBelId, lFaBelPosId, EtikettenJobId, sVersandeinheit, nBelegJahr, lStID, sArtikelnummer, AuspraegungId, cMengeBasis, cMengeLager, LagerplatzID, lRueckmeldungID)
            CollectionKey = CStr(lPalettenRueckmeldungID)
            Return True
        End Function

        Public Sub Delete()
            ' Removes only the stored row; the item in memory keeps its id, so a later bSave would
            ' write the row again under that same id.
            Ausfuehren(Mandant, "DELETE FROM abaPalettenRueckmeldungen WHERE Mandant = @Mandant AND PalettenRueckmeldungID = @p0", lPalettenRueckmeldungID)
        End Sub

        ''' <summary>What other unprocessed items (of this and other orders) already hold of the pallet.</summary>
        Public Sub RefreshReservierung()
            ' Counts unprocessed items of the same order on this pallet, excluding this item by
            ' its id. The second query counts unprocessed items of every other order on the
            ' pallet. When no row matches, SUM yields NULL.
            cReserviertUrsprung = Conv.ToDecimal(Wert(Mandant, "SELECT SUM(MengeBasis) FROM abaPalettenRueckmeldungen WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1 AND RueckmeldungID = 0 AND FaBelID = @p2 AND PalettenRueckmeldungID <> @p3", sVersandeinheit, nBelegJahr, lFaBelId, lPalettenRueckmeldungID))
            cReserviertAndereProdAuftraege = Conv.ToDecimal(Wert(Mandant, "SELECT SUM(MengeBasis) FROM abaPalettenRueckmeldungen WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1 AND RueckmeldungID = 0 AND FaBelID <> @p2", sVersandeinheit, nBelegJahr, lFaBelId))
            ' For example, with cLagerbestand 100, 30 held by the same order and 20 by other
            ' orders, reserved is 50 and available is 50.
            cReserviert = cReserviertUrsprung + cReserviertAndereProdAuftraege
            cVerfuegbar = cLagerbestand - cReserviert
        End Sub

        ''' <summary>Creates the host's feedback for this pallet and books the pallet into stock on its bin.</summary>
        Friend Function Verarbeiten(errors As ApplicationStateInfo) As Boolean
            ' An item that already has a host feedback returns True without creating a second one,
            ' so running processing again does no double booking.
            If lRueckmeldungID <> 0 Then Return True
            Dim rm As New Rueckmeldung(Mandant) With {.RueckmeldungTyp = RueckmeldungTypFertigmeldung, .FaBelID = lFaBelId, .Artikelnummer = sArtikelnummer, .AuspraegungId = AuspraegungId, .Menge = cMengeBasis}
            ' On failure the host's errors are copied out and nothing else changes: the pallet is
            ' untouched and the item stays unsaved with RueckmeldungID 0.
            If Not rm.Save() Then
                rm.Errors.CopyTo(errors)
                Return False
            End If
            ' The handle is stored before the final bSave, which writes it so the row drops out of
            ' the RueckmeldungID = 0 queries.
            lRueckmeldungID = rm.Handle
            ' When the pallet cannot be loaded, the stock booking and the tracking reference are
            ' skipped, but the item is still saved as processed.
            Dim pal = PalettenDataProvider.Load(Mandant, sVersandeinheit, nBelegJahr)
            If pal IsNot Nothing Then
                pal.IstInBestand = True
                ' The pallet's own bin is kept when the item has none, and whichever bin results
                ' is the one passed to the tracking reference.
                If LagerplatzID <> 0 Then pal.LagerplatzID = LagerplatzID
                pal.IstVerarbeitet2Fertigmeldung = True
                PalettenDataProvider.Save(pal)
                ' Matches the position by StID. When the item has no StID (as with items from
                ' Split or InitDefault), it also takes the first line with the same article
                ' number.
                Dim pos = pal.Positionen.OfType(Of PalettePosition)().FirstOrDefault(Function(p) p.StID = lStID OrElse (lStID = 0 AndAlso p.Artikelnummer = sArtikelnummer))
                ' Links the matched position to the new host feedback handle, with the base
                ' quantity and the pallet's bin.
                If pos IsNot Nothing Then PalPosReferenceDataProvider.Insert(Mandant, TrackingEventType.GeplanteRueckmeldung, rm.Handle, 0, 0, pos, "", cMengeBasis, pal.LagerplatzID)
            End If
            ' The result of Verarbeiten is the result of bSave, which returns True in every path
            ' shown.
            Return bSave()
        End Function

    End Class

    ''' <summary>
    ''' A list of items for one production order. InitDefault, InitRueckmeldungenForPalette, Split
    ''' and Verarbeiten2 each clear the list first, so the last one called defines its contents.
    ''' </summary>
    Public Class PalettenRueckmeldungen
        Inherits List(Of PalettenRueckmeldung)

        Public Sub New()
        End Sub

        Public Sub New(mandant As Mandant, faBelId As Integer, mengeLager As Decimal, mengeBasis As Decimal, mitUnterbaugruppen As Boolean, etikettenJobId As Integer)
            Me.Mandant = mandant
            Me.FaBelId = faBelId
            Me.MengeLager = mengeLager
            Me.MengeBasis = mengeBasis
            Me.MitUnterbaugruppen = mitUnterbaugruppen
            Me.EtikettenJobId = etikettenJobId
            ' Defaults to the current calendar year. Split keys and InitRueckmeldungenForPalette
            ' can override it for each item.
            nBelegJahr = CShort(Date.Today.Year)
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property FaBelId As Integer
        Public ReadOnly Property MengeLager As Decimal
        Public ReadOnly Property MengeBasis As Decimal
        Public ReadOnly Property MitUnterbaugruppen As Boolean
        Public Property EtikettenJobId As Integer
        Public Property nBelegJahr As Short
        Public Property sVersandeinheit As String = ""
        Public Property gbModeEinzelPalete As Boolean
        Public ReadOnly Property Errors As New ApplicationStateInfo

        ''' <summary>The production order's article (from KHKPpsFertigungsauftraege).</summary>
        Private Function NeuesItem() As PalettenRueckmeldung
            ' Items built here have no parent order or order position (both 0) and take the
            ' collection's current job id.
            Dim item As New PalettenRueckmeldung(Mandant, FaBelId, 0, 0, EtikettenJobId)
            Dim art = Wert(Mandant, "SELECT Artikelnummer FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID = @p0", FaBelId)
            Dim ausp = Conv.ToInt32(Wert(Mandant, "SELECT AuspraegungID FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID = @p0", FaBelId))
            ' The result of bSetArtikel is ignored, so an order whose article is unknown yields an
            ' item without an article number.
            If art IsNot Nothing Then item.bSetArtikel(CStr(art), ausp)
            item.nBelegJahr = nBelegJahr
            ' The factor is derived only when both quantities are nonzero; otherwise it stays at
            ' 1. For example, MengeBasis 240 and MengeLager 20 give 12.
            If MengeBasis <> 0D AndAlso MengeLager <> 0D Then item.cUmrechnungsFaktorLME = MengeBasis / MengeLager
            Return item
        End Function

        Public Function oAddPalettenRueckmeldung() As PalettenRueckmeldung
            Dim item = NeuesItem()
            Add(item)
            Return item
        End Function

        ''' <summary>One item for the whole quantity (on the pallet sVersandeinheit when set).</summary>
        Public Sub InitDefault()
            Clear()
            ' The single item is created through oAddPalettenRueckmeldung, so it already carries
            ' the order's article and factor before the quantities are set.
            Dim item = oAddPalettenRueckmeldung()
            item.sVersandeinheit = sVersandeinheit
            item.cMengeBasis = MengeBasis
            item.cMengeLager = MengeLager
        End Sub

        ''' <summary>One item per line of the stored pallet.</summary>
        Public Sub InitRueckmeldungenForPalette(versandeinheit As String, belegJahr As Short)
            ' Execute1 builds the collection with quantities 0, so the factor stays 1 and each
            ' item's stock quantity equals its base quantity.
            Clear()
            sVersandeinheit = versandeinheit
            nBelegJahr = belegJahr
            Dim pal = PalettenDataProvider.Load(Mandant, versandeinheit, belegJahr)
            If pal Is Nothing Then
                ' The list stays empty after this error, so Execute1 saves and processes nothing.
                Errors.AppendError(7201, "Palette " & versandeinheit & " nicht vorhanden")
                Return
            End If
            For Each pos In pal.Positionen.OfType(Of PalettePosition)()
                Dim item = oAddPalettenRueckmeldung()
                item.bSetArtikel(pos.Artikelnummer, pos.AuspraegungID)
                item.sVersandeinheit = versandeinheit
                item.nBelegJahr = belegJahr
                item.lStID = pos.StID
                item.cMengeBasis = pos.MengeBasis
                ' A zero factor is treated as 1 to avoid dividing by zero; the result is rounded
                ' to six decimals.
                item.cMengeLager = Math.Round(pos.MengeBasis / If(item.cUmrechnungsFaktorLME = 0D, 1D, item.cUmrechnungsFaktorLME), 6)
                item.LagerplatzID = pal.LagerplatzID
                item.chargen.AddRange(pos.Chargen)
            Next
        End Sub

        ''' <summary>
        ''' Updates the collection's job id and every existing item's, so items added later through
        ''' NeuesItem also get the new id.
        ''' </summary>
        Public Sub SetRueckmeldungenEtikettenJobId(etikettenJobId As Integer)
            Me.EtikettenJobId = etikettenJobId
            For Each r As PalettenRueckmeldung In Me
                r.EtikettenJobId = etikettenJobId
            Next
        End Sub

        ''' <summary>
        ''' Splits the quantity over the pallets of the keys: anzahl full pallets of mengeProPalette,
        ''' plus one part pallet with the rest when given (a key each, in order).
        ''' </summary>
        Public Sub Split(anzahl As Short, mengeProPaletteBasis As Decimal, anbruchRestMengeBasis As Decimal, keys As PalettenKeys, belegJahr As Short)
            Clear()
            ' Each full pallet needs one key, and a positive rest needs one more. For example,
            ' anzahl 3 with rest 40 needs 4 keys; with rest 0 it needs 3.
            Dim noetig = anzahl + If(anbruchRestMengeBasis > 0D, 1, 0)
            ' With too few keys, error 7202 is recorded and the list stays empty, because it was
            ' cleared just before.
            If keys Is Nothing OrElse keys.Count < noetig Then
                Errors.AppendError(7202, "Zu wenige Paletten für die Aufteilung: " & noetig & " benötigt")
                Return
            End If
            ' Keys are used in list order; keys beyond the number needed are ignored.
            For i = 0 To noetig - 1
                Dim item = oAddPalettenRueckmeldung()
                item.sVersandeinheit = keys(i).Versandeinheit
                item.nBelegJahr = If(keys(i).BelegJahr <> 0, keys(i).BelegJahr, belegJahr)
                ' The first anzahl items are full pallets and the last holds the rest. For
                ' example, 3 pallets of 100 plus 40 with factor 12 gives base 100, 100, 100 and
                ' 40, and stock 8.333333, 8.333333, 8.333333 and 3.333333.
                item.cMengeBasis = If(i < anzahl, mengeProPaletteBasis, anbruchRestMengeBasis)
                item.cMengeLager = Math.Round(item.cMengeBasis / If(item.cUmrechnungsFaktorLME = 0D, 1D, item.cUmrechnungsFaktorLME), 6)
            Next
        End Sub

        ''' <summary>
        ''' Stops at the first item that fails; items saved before it stay stored.
        ''' </summary>
        Public Function bSave() As Boolean
            For Each r As PalettenRueckmeldung In Me
                If Not r.bSave() Then Return False
            Next
            Return True
        End Function

        ''' <summary>Processes every item (see PalettenRueckmeldung); stops at the first that fails.</summary>
        Public Function processRueckmeldungen(errors As ApplicationStateInfo) As Boolean
            For Each r As PalettenRueckmeldung In Me
                ' Without an errors target, the collection's own Errors is used. Items processed
                ' before a failure keep their host feedback and saved row.
                If Not r.Verarbeiten(If(errors, Me.Errors)) Then Return False
            Next
            Return True
        End Function

        ''' <summary>Processes the stored, unprocessed items of the production order.</summary>
        Public Sub Verarbeiten2(faBelId As Integer)
            ' All ids are read first and each row is then loaded with its own reader, so no two
            ' readers are open at once. The order of ids keeps processing in the order the items
            ' were created.
            Clear()
            Dim ids As New List(Of Integer)
            Using r = Cmd(Mandant, "SELECT PalettenRueckmeldungID FROM abaPalettenRueckmeldungen WHERE Mandant = @Mandant AND FaBelID = @p0 AND RueckmeldungID = 0 ORDER BY PalettenRueckmeldungID", faBelId).ExecuteReader()
                While r.Read()
                    ids.Add(r.GetInt32("PalettenRueckmeldungID"))
                End While
            End Using
            For Each id In ids
                Dim item As PalettenRueckmeldung = Nothing
                Using r = Cmd(Mandant, "SELECT * FROM abaPalettenRueckmeldungen WHERE Mandant = @Mandant AND PalettenRueckmeldungID = @p0", id).ExecuteReader()
                    r.Read()
                    ' The order, parent, position and job ids come from the stored row, not from
                    ' the faBelId argument or the collection.
                    item = New PalettenRueckmeldung(Mandant, r.GetInt32("FaBelID"), r.GetInt32("ParentFaBelID"), r.GetInt32("FaBelPosID"), r.GetInt32("EtikettenJobID"))
                    item.lPalettenRueckmeldungID = id
                    item.sVersandeinheit = r.GetString("Versandeinheit")
                    item.nBelegJahr = r.GetInt16("Belegjahr")
                    item.lStID = r.GetInt32("StID")
                    item.sArtikelnummer = r.GetString("Artikelnummer")
                    item.AuspraegungId = r.GetInt32("AuspraegungID")
                    item.cMengeBasis = r.GetDecimal("MengeBasis")
                    item.cMengeLager = r.GetDecimal("MengeLager")
                    item.LagerplatzID = r.GetInt32("PlatzID")
                End Using
                Add(item)
            Next
            ' The Boolean result is dropped; failures are visible only through the collection's
            ' Errors.
            processRueckmeldungen(Errors)
        End Sub

    End Class

    ''' <summary>Processes the per-pallet feedback of production orders, reporting progress.</summary>
    Public Class VerarbeitenManager

        ''' <summary>
        ''' Handlers can set Abort on the event arguments to stop before any item is saved or
        ''' processed.
        ''' </summary>
        Public Event Progress(sender As Object, e As ProgressEventArgs)

        Public Sub New(mandant As Mandant, protokoll As Boolean, silentMode As Boolean)
            Me.Mandant = mandant
            Me.Protokoll = protokoll
            Me.SilentMode = silentMode
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property Protokoll As Boolean
        Public Property SilentMode As Boolean
        Public ReadOnly Property Errors As New ApplicationStateInfo

        ''' <summary>Feedback for one pallet of the order, as scanned or entered at the label station.</summary>
        Public Sub Execute1(faBelId As Integer, varianteProduktion As String, jobId As Integer, versandeinheit As String, belegJahr As Short, lagerBewegungsart As String, istManuellGescannt As Boolean)
            ' Items are saved before they are processed. If processing stops partway, the
            ' remaining rows keep RueckmeldungID 0 and Execute2 can pick them up later.
            Dim col As New PalettenRueckmeldungen(Mandant, faBelId, 0D, 0D, False, jobId)
            col.InitRueckmeldungenForPalette(versandeinheit, belegJahr)
            ' Errors are copied before the abort check, so a missing pallet is reported even when
            ' nothing is processed.
            col.Errors.CopyTo(Errors)
            Dim e As New ProgressEventArgs(1S, 1S, 0, 1, versandeinheit)
            RaiseEvent Progress(Me, e)
            If e.Abort OrElse col.Count = 0 Then Return
            If col.bSave() Then col.processRueckmeldungen(Errors)
        End Sub

        ''' <summary>All stored, unprocessed per-pallet feedback of the order.</summary>
        Public Sub Execute2(faId As Integer, varianteProduktion As String)
            ' Job id 0 is harmless here, because Verarbeiten2 takes each item's job id from its
            ' stored row.
            Dim col As New PalettenRueckmeldungen(Mandant, faId, 0D, 0D, False, 0)
            Dim e As New ProgressEventArgs(1S, 1S, 0, 1, "Fertigungsauftrag " & faId)
            RaiseEvent Progress(Me, e)
            If e.Abort Then Return
            ' Errors are collected in the collection and copied to this manager only after
            ' processing.
            col.Verarbeiten2(faId)
            col.Errors.CopyTo(Errors)
            ' The closing progress event is raised whether or not any item failed.
            RaiseEvent Progress(Me, New ProgressEventArgs(1S, 1S, 1, 1, "Fertigungsauftrag " & faId))
        End Sub

    End Class

End Namespace
