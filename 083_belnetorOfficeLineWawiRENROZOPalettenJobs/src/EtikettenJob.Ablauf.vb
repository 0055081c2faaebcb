' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: the label job's course: set up, read
' and write, release, create pallets (event PaletteCreated), end.
Imports System.Globalization
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Integration
Imports belnetor.OfficeLine.Wawi.RENROZO.Basic
Imports Conv = Sagede.Core.Tools.ConversionHelper

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

    Partial Public Class EtikettenJob

        ''' <summary>
        ''' Names that Werte leaves out of the name/value table. The first six are columns of the
        ''' abaEtikettenJobs head row. SilentMode and Mandant come from Initialize and are not part
        ''' of a stored job.
        ''' </summary>
        Private Shared ReadOnly NichtGespeichert As String() = {"JobId", "Artikelnummer", "AuspraegungId", "FaId", "IstFreigegeben", "IstBeendet", "SilentMode", "Mandant"}

        ''' <summary>
        ''' Picks by reflection every writable, non-indexed property whose type is primitive,
        ''' String, Decimal, Date or an enum and whose name is not in NichtGespeichert. Read and
        ''' Save both use it, so the stored names match on both sides. A new property of such a type
        ''' is stored automatically; a property of any other type (a carrier, a collection) is not
        ''' stored.
        ''' </summary>
        Private Shared Function Werte() As IEnumerable(Of Reflection.PropertyInfo)
            Return GetType(EtikettenJob).GetProperties().Where(Function(p) p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso Not NichtGespeichert.Contains(p.Name) AndAlso
                (p.PropertyType.IsPrimitive OrElse p.PropertyType Is GetType(String) OrElse p.PropertyType Is GetType(Decimal) OrElse p.PropertyType Is GetType(Date) OrElse p.PropertyType.IsEnum))
        End Function

        ''' <summary>Reads the job with its label configuration; False when there is none.</summary>
        Public Function Read(jobId As Integer) As Boolean
            ' The head row is checked before anything is reset. A job id that is not found adds
            ' error 7104 and leaves the current state untouched.
            Using r = Cmd(Mandant, "SELECT * FROM abaEtikettenJobs WHERE Mandant = @Mandant AND JobID = @p0", jobId).ExecuteReader()
                If Not r.Read() Then
                    Errors.AppendError(7104, "Etikettenjob " & jobId & " nicht vorhanden")
                    Return False
                End If
                ' Clear runs only once the row exists. It resets every property except Mandant,
                ' SilentMode and PalettenManager, and it also empties Errors and the Paletten
                ' list.
                Clear()
                Me.JobId = jobId
                Artikelnummer = r.GetString("Artikelnummer")
                AuspraegungId = r.GetInt32("AuspraegungID")
                FaId = r.GetInt32("FaID")
                ' The flags are stored as small integers; any nonzero value counts as True.
                IstFreigegeben = r.GetInt16("IstFreigegeben") <> 0
                IstBeendet = r.GetInt16("IstBeendet") <> 0
            End Using
            ' The stored properties are keyed by name so each value row can be matched in one
            ' lookup.
            Dim props = Werte().ToDictionary(Function(p) p.Name)
            Using r = Cmd(Mandant, "SELECT Name, Wert FROM abaEtikettenJobWerte WHERE Mandant = @Mandant AND JobID = @p0", jobId).ExecuteReader()
                While r.Read()
                    Dim p As Reflection.PropertyInfo = Nothing
                    ' Rows whose name matches no stored property are skipped. Renaming a property
                    ' therefore drops its stored value silently on the next Read.
                    If Not props.TryGetValue(r.GetString("Name"), p) Then Continue While
                    ' Enums are written by Save as their underlying number, so the text is
                    ' converted to that numeric type rather than to the enum.
                    Dim typ = If(p.PropertyType.IsEnum, [Enum].GetUnderlyingType(p.PropertyType), p.PropertyType)
                    ' The invariant culture mirrors Save. Decimals and dates then read back the
                    ' same whatever the user's regional settings are.
                    p.SetValue(Me, Convert.ChangeType(r.GetString("Wert"), typ, CultureInfo.InvariantCulture), Nothing)
                End While
            End Using
            ' The configuration is loaded after the value rows, so the stored Kunde is already set
            ' and can select a customer-specific configuration.
            Config = EtikettenConfigDataProvider.GetConfig(Mandant, Artikelnummer, AuspraegungId, Kunde, True, True)
            ' Only the carrier's Kennzeichen is stored. The carrier object is rebuilt from master
            ' data here, which also runs Recalc.
            If LadungstraegerKennzeichen <> "" Then SetLadungstraeger(LadungstraegerKennzeichen)
            Return True
        End Function

        ''' <summary>Writes the job (a new one gets its id first).</summary>
        Public Function Save() As Boolean
            ' A job with JobId 0 draws its id here, so the rows below never use id 0.
            SetTan()
            IstTemporaer = False
            StatusDatum = Date.Now
            ' Saving replaces the job: the head row and all value rows for this id are deleted,
            ' then rewritten. Both statements share the @p0 parameter.
            Ausfuehren(Mandant, "DELETE FROM abaEtikettenJobs WHERE Mandant = @Mandant AND JobID = @p0; DELETE FROM abaEtikettenJobWerte WHERE Mandant = @Mandant AND JobID = @p0", JobId)
            ' AnzahlPaletten is counted from abaPaletten at the moment of saving and stored with
            ' the head row.
            Ausfuehren(Mandant, "INSERT INTO abaEtikettenJobs (Mandant, JobID, Artikelnummer, AuspraegungID, FaID, IstFreigegeben, IstBeendet, AnzahlPaletten) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                       JobId, Artikelnummer, AuspraegungId, FaId, Flag(IstFreigegeben), Flag(IstBeendet), AnzahlPaletten())
            For Each p In Werte()
                Dim v = p.GetValue(Me, Nothing)
                ' One row is written per stored property. An enum is first turned into its
                ' underlying number, so an enum member with value 3 is stored as "3", which is the
                ' form Read expects.
                Ausfuehren(Mandant, "INSERT INTO abaEtikettenJobWerte (Mandant, JobID, Name, Wert) VALUES (@Mandant, @p0, @p1, @p2)", JobId, p.Name, Convert.ToString(If(TypeOf v Is [Enum], Convert.ChangeType(v, [Enum].GetUnderlyingType(v.GetType())), v), CultureInfo.InvariantCulture))
            Next
            Return True
        End Function

        ''' <summary>
        ''' Counts every stored pallet that carries this job's id, including pallets from earlier
        ''' sessions. The Paletten list, by contrast, holds only the pallets created since the last
        ''' Clear.
        ''' </summary>
        Private Function AnzahlPaletten() As Integer
            Return Conv.ToInt32(Wert(Mandant, "SELECT COUNT(*) FROM abaPaletten WHERE Mandant = @Mandant AND PalettenEtikettenJob = @p0", JobId))
        End Function

        ''' <summary>A new, not yet stored job for the article (from a document line or stock position when given).</summary>
        Public Function InitJobForAdmin(artikelnummer As String, auspraegungId As Integer, adminMode As belviMex.PAL_ETI_ASSIST_MODES, beleg As Beleg, pos As BelegPosition, lagerPos As LagerPosition) As Boolean
            ' Clear also resets JobId to 0, so the new job gets a fresh id on its first Save.
            Clear()
            ' Marks the job as not yet stored; Save sets the flag back to False.
            IstTemporaer = True
            AdminModeTmp = adminMode
            Me.Beleg = beleg
            Me.Pos = pos
            Me.LagerPos = lagerPos
            ' The partner is taken only when the document has a recipient. Purchase documents set
            ' the supplier and BelIdEk; all other kinds set the customer and BelIdVk. The customer
            ' is set before SetArtikel, so the configuration lookup there already sees Kunde.
            If beleg IsNot Nothing AndAlso beleg.A0Empfaenger <> "" Then
                If beleg.Erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf Then SetLieferant(beleg.A0Empfaenger) Else SetKunde(beleg.A0Empfaenger)
                If beleg.Erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf Then BelIdEk = beleg.Handle Else BelIdVk = beleg.Handle
            End If
            ' Fails with error 7101 when the article does not exist; the job stays temporary.
            If Not SetArtikel(artikelnummer, auspraegungId) Then Return False
            ' The document line's base quantity becomes the target quantity, counted in base
            ' units.
            If pos IsNot Nothing Then SetSollmenge(pos.MengeBasis, OLSysIInterop90.AbfMengenEnum.olMengeBasis)
            If lagerPos IsNot Nothing Then ZielLagerplatzId = lagerPos.PlatzId
            Return True
        End Function

        ''' <summary>A new job for a production order (its article and quantity unless given).</summary>
        Public Function InitJobForAdminFa(faId As Integer, faBelPosId As Integer, varianteProduktion As String, lagerPos As LagerPosition, errors As ApplicationStateInfo, artikelnummer As String, auspraegungId As Integer) As Boolean
            ' menge stays 0 when the caller passes an article, so in that case the order quantity
            ' does not become the target.
            Dim menge As Decimal
            If String.IsNullOrEmpty(artikelnummer) Then
                ' Without an article, the article, variant and quantity are read from the
                ' production order.
                Using r = Cmd(Mandant, "SELECT Artikelnummer, AuspraegungID, Menge FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID = @p0", faId).ExecuteReader()
                    If Not r.Read() Then
                        ' errors may be Nothing; the message is then reported only when the order
                        ' is missing, and lost otherwise.
                        If errors IsNot Nothing Then errors.AppendError(7105, "Fertigungsauftrag " & faId & " nicht vorhanden")
                        Return False
                    End If
                    artikelnummer = r.GetString("Artikelnummer")
                    auspraegungId = r.GetInt32("AuspraegungID")
                    menge = r.GetDecimal("Menge")
                End Using
            End If
            If Not InitJobForAdmin(artikelnummer, auspraegungId, belviMex.PAL_ETI_ASSIST_MODES.PAL_ETI_ASSIST_MODE_FA, Nothing, Nothing, lagerPos) Then
                ' Whatever InitJobForAdmin recorded in the job's own Errors is handed on to the
                ' caller's collection.
                If errors IsNot Nothing Then Me.Errors.CopyTo(errors)
                Return False
            End If
            ' FaId is assigned after InitJobForAdmin because the Clear inside that call would
            ' reset it to 0.
            Me.FaId = faId
            VarianteProduktion = If(varianteProduktion, "")
            ' Only a positive quantity read from the order sets the target. For example, an order
            ' of 1200 gives SollMengeBasis 1200.
            If menge > 0D Then SetSollmenge(menge, OLSysIInterop90.AbfMengenEnum.olMengeBasis)
            Return True
        End Function

        ''' <summary>
        ''' Releases the job to the label station. An article and a pallet quantity are needed; a
        ''' missing pallet label is a warning that stops the release when cancelOnWarnings.
        ''' </summary>
        Public Function Freigeben(cancelOnWarnings As Boolean, mitApplikator As Boolean) As Boolean
            ' MengeBasis is the quantity of one full pallet, so a job that would make empty
            ' pallets cannot be released.
            If Artikelnummer = "" OrElse MengeBasis <= 0D Then
                Errors.AppendError(7106, "Etikettenjob ohne Artikel oder Palettenmenge kann nicht freigegeben werden")
                Return False
            End If
            ' An ended job is never released again, and CreatePalette refuses it as well.
            If IstBeendet Then
                Errors.AppendError(7107, "Etikettenjob " & JobId & " ist beendet")
                Return False
            End If
            ' Label problems are first gathered in a separate collection so they can be treated as
            ' warnings.
            Dim warnungen As New ApplicationStateInfo()
            ' When there is no configuration, or its pallet label does not validate without giving
            ' a reason, error 7108 is added so there is always a message. The warnings land in
            ' Errors even when the release goes ahead.
            If Config Is Nothing OrElse Not Config.ValidatePalettenEtikett(warnungen) Then
                If warnungen.Count = 0 Then warnungen.AppendError(7108, "Keine Etikettenkonfiguration für Artikel " & Artikelnummer)
                warnungen.CopyTo(Errors)
                If cancelOnWarnings Then Return False
            End If
            IstFreigegeben = True
            Freigabedatum = Date.Now
            FreigegebenVon = Mandant.Benutzer.Name
            ' With an applicator, the job's workstation becomes the active one.
            If mitApplikator Then ArbeitsplatzAktiv = Arbeitsplatz
            ' The release is stored immediately, and the result is Save's.
            Return Save()
        End Function

        ''' <summary>
        ''' Activates the job's workstation and saves, without the checks that Freigeben makes.
        ''' </summary>
        Public Sub ApplikatorDruckjobFreigeben()
            ArbeitsplatzAktiv = Arbeitsplatz
            Save()
        End Sub

        ''' <summary>
        ''' Withdraws the release only. ArbeitsplatzAktiv and all other values stay as they are.
        ''' </summary>
        Public Sub Sperren()
            IstFreigegeben = False
            Save()
        End Sub

        ''' <summary>
        ''' Ends the job: it leaves the label station, and Freigeben and CreatePalette refuse it
        ''' from now on.
        ''' </summary>
        Public Sub Beenden()
            IstFreigegeben = False
            IstBeendet = True
            ArbeitsplatzAktiv = ""
            Save()
        End Sub

        ''' <summary>Stores the job's label, packing scheme and carrier as the article's (or customer's) label configuration.</summary>
        Public Function Save2Stammdaten(bericht As String, drucker As String, anzahl As Integer, istVk As Boolean) As Boolean
            ' The job's current configuration object is changed in place. Only when the job has
            ' none is a new one built for this Mandant.
            Dim c = If(Config, New EtikettenConfig() With {.Mandant = Mandant.Id})
            c.Artikelnummer = Artikelnummer
            c.AuspraegungId = AuspraegungId
            ' istVk chooses between the sales label fields and the plain label fields.
            If istVk Then
                c.PalettenetikettNameVk = bericht : c.PalettenetikettDruckerVk = drucker : c.PalettenetikettAnzahlVk = anzahl
            Else
                c.PalettenetikettName = bericht : c.PalettenetikettDrucker = drucker : c.PalettenetikettAnzahl = anzahl
            End If
            ' CShort throws an OverflowException for layer or carton counts above 32767.
            c.Lagen = CShort(AnzahlLagen)
            c.StckLage = CShort(AnzahlIEKartonProLage)
            c.Ladungstraeger = Ladungstraeger
            c.Lagentrenner = Lagentrenner
            ' A sales label with a customer is stored as that account's configuration; everything
            ' else is stored as the article's.
            If istVk AndAlso Kunde <> "" Then
                c.Kto = Kunde
                EtikettenConfigDataProvider.SaveConfigKonto(Mandant, c)
            Else
                EtikettenConfigDataProvider.SaveConfigArtikel(Mandant, c)
            End If
            ' From now on the job works with the configuration it has just saved.
            Config = c
            Return True
        End Function

        ''' <summary>The article's stock on pallets (oldest first).</summary>
        Public Function GetMaterialChargenPalettenBestand() As PalettePosReferenceCollection
            ' Stock positions of the job's article and variant on pallets, sorted FIFO. The other
            ' filter arguments are passed as zero or Nothing.
            Return PalPosReferenceDataProvider.GetBestand(Mandant, Artikelnummer, AuspraegungId, 0, 0D, Nothing, Nothing, abaEnumPal.PalettenPosRefSortEnum.FIFO, 0, 0)
        End Function

        ''' <summary>
        ''' Creates and stores a pallet of the job's article (the job's quantity unless one is given)
        ''' with its label print request, and raises PaletteCreated. sNVE/nBelegJahr give the NVE to
        ''' use (to update with bUpdatePalette) and receive the one created. Only a released job
        ''' creates pallets, unless bNichtAktiveDruckjobs.
        ''' </summary>
        Public Function CreatePalette(bNichtAktiveDruckjobs As Boolean, bUpdatePalette As Boolean, ByRef sNVE As String, ByRef nBelegJahr As Short, dtHerstellungsdatum As Date,
                                      chargen As ChargenCollection, serienNr As SeriennummernEintragCollection, mengeBasisManuell As Decimal,
                                      anzahlIEKartonProLageManuell As Integer, anzahlLagenManuell As Integer, istAnbruchPalette As Boolean,
                                      lfdNummerInCharge As String, lfdNummerInFA As String, schichtId As Integer,
                                      ladungstraeger As Ladungstraeger, lagentrenner As LadungstraegerCollection,
                                      udfPalette As UserDefinedFieldCollection, udfPosition As UserDefinedFieldCollection) As Boolean
            ' An ended job never creates pallets. A job that is not released creates them only
            ' when bNichtAktiveDruckjobs is set.
            If IstBeendet OrElse Not (IstFreigegeben OrElse bNichtAktiveDruckjobs) Then
                Errors.AppendError(7109, "Etikettenjob " & JobId & " ist nicht freigegeben")
                Return False
            End If
            Dim menge = mengeBasisManuell
            ' The quantity is chosen in this order: the manual base quantity; then manual layers
            ' times cartons per layer times the trade unit conversion, with 0 taken as 1; then the
            ' job's MengeBasis. For example, 4 layers × 10 cartons × 12 gives 480.
            If menge = 0D AndAlso anzahlLagenManuell > 0 AndAlso anzahlIEKartonProLageManuell > 0 Then menge = anzahlLagenManuell * anzahlIEKartonProLageManuell * If(MengeHandelseinheitUmrechnung = 0D, 1D, MengeHandelseinheitUmrechnung)
            If menge = 0D Then menge = MengeBasis
            ' A quantity of zero or less after that choice stops with error 7110.
            If menge <= 0D Then
                Errors.AppendError(7110, "Keine Palettenmenge")
                Return False
            End If
            Dim pal As Palette = Nothing
            ' An update needs both the flag and an NVE. The existing pallet loses its positions
            ' and is queued again so Execute rewrites it. If no pallet is found, a new pallet is
            ' built with the given NVE.
            If bUpdatePalette AndAlso Not String.IsNullOrEmpty(sNVE) Then
                pal = PalettenManager.GetPalette(sNVE, nBelegJahr)
                If pal IsNot Nothing Then
                    pal.Positionen.Clear()
                    PalettenManager.AddPalette(pal)
                End If
            End If
            ' sNVE and nBelegJahr go to GetNewPalette as well, so a given NVE can be used for a
            ' new pallet.
            If pal Is Nothing Then pal = PalettenManager.GetNewPalette(sNVE, nBelegJahr, 0S)
            If pal Is Nothing Then
                PalettenManager.Errors.CopyTo(Errors)
                Return False
            End If
            ' Exactly 1900-01-01 12:00 PM is taken to mean that no date was given, and the current
            ' time is used instead.
            pal.Herstellungsdatum = If(dtHerstellungsdatum = #1/1/1900 12:00:00 PM#, Date.Now, dtHerstellungsdatum)
            pal.PalettenEtikettenJob = JobId
            pal.ProdAuftragNummer = FaId
            ' A shift id of 0 falls back to the job's SchichtId.
            pal.SchichtId = If(schichtId <> 0, schichtId, Me.SchichtId)
            pal.IstAnbruchPalette = istAnbruchPalette
            pal.LfdNummerInFA = Conv.ToInt32(lfdNummerInFA)
            pal.Kunde = Kunde : pal.KundeName1 = KundeName1 : pal.KundeAdressNummer = KundeAdressNummer
            pal.Lieferant = Lieferant : pal.LieferantName1 = LieferantName1 : pal.LieferantAdressNummer = LieferantAdressNummer
            pal.BelIdVk = BelIdVk : pal.BelIdEk = BelIdEk
            pal.LagerplatzID = ZielLagerplatzId
            pal.ZielLagerplatzId = ZielLagerplatzId
            ' An empty Mitarbeiter keeps whatever value the pallet already has.
            pal.HergestelltVon = If(Mitarbeiter <> "", Mitarbeiter, pal.HergestelltVon)
            ' A carrier passed in wins over the job's carrier. It is passed through Clone with the
            ' pallet; when neither carrier exists, the pallet gets Nothing.
            pal.Ladungstraeger = If(ladungstraeger, Me.Ladungstraeger)?.Clone(pal)
            pal.Lagentrenner = If(lagentrenner, Me.Lagentrenner)
            If udfPalette IsNot Nothing Then
                For Each f As UserDefinedField In udfPalette
                    pal.UserDefinedProperty(f.Name) = f.Value
                Next
            End If
            ' The pallet gets exactly one position, which holds the job's article.
            Dim pos = pal.AddPosition(0S)
            ' If the article cannot be set on the position, the pallet's errors are handed to the
            ' job and nothing is written.
            If Not PalettePositionDataProvider.SetArtikel(Mandant, pos, Artikelnummer, AuspraegungId, 0D, "", 0S, Nothing) Then
                pal.Errors.CopyTo(Errors)
                Return False
            End If
            pos.Bezeichnung1 = Bezeichnung1
            pos.Bezeichnung2 = Bezeichnung2
            pos.EANHandelseinheit = EANHandelseinheit
            ' Manual layer and carton counts override the job's packing scheme on this position
            ' only.
            pos.AnzahlLagen = If(anzahlLagenManuell > 0, anzahlLagenManuell, AnzahlLagen)
            pos.AnzahlIEKartonProLage = If(anzahlIEKartonProLageManuell > 0, anzahlIEKartonProLageManuell, AnzahlIEKartonProLage)
            pos.MengeLagerUmrechnung = MengeLagerUmrechnung
            pos.MengeHandelseinheitUmrechnung = If(MengeHandelseinheitUmrechnung = 0D, 1D, MengeHandelseinheitUmrechnung)
            ' The weights are the quantity times the per-base-unit weights. For example, 480 × 0.5
            ' gives a net weight of 240.
            pos.Nettogewicht = menge * GewichtBasisNetto
            pos.Bruttogewicht = menge * GewichtBasisBrutto
            pos.SetMenge(menge, 0S)
            If chargen IsNot Nothing Then pos.Chargen.AddRange(chargen)
            If serienNr IsNot Nothing Then pos.Seriennummern.AddRange(serienNr)
            If Not String.IsNullOrEmpty(lfdNummerInCharge) Then pos.UserDefinedProperty("LfdNummerInCharge") = lfdNummerInCharge
            If udfPosition IsNot Nothing Then
                For Each f As UserDefinedField In udfPosition
                    pos.UserDefinedProperty(f.Name) = f.Value
                Next
            End If
            ' Execute writes the pallet. On failure the pallet is taken out of PalettenZiel so a
            ' later Execute does not write it again.
            If Not PalettenManager.Execute() Then
                PalettenManager.Errors.CopyTo(Errors)
                PalettenManager.PalettenZiel.Remove(pal)
                Return False
            End If
            ' The pallet is also removed after success, so the manager's target list stays free
            ' for the next call.
            PalettenManager.PalettenZiel.Remove(pal)
            ' A label print is prepared only when the configuration validates. It uses the plain
            ' label fields, together with BelIdVk and the sales document kind.
            If Config IsNot Nothing AndAlso Config.ValidatePalettenEtikett(Nothing) Then
                PalettenManager.PreparePrint(pal, BelIdVk, OLAbfITool90.AbfErfassungsart.olVerkauf, Config.PalettenetikettName, Config.PalettenetikettDrucker, CShort(Config.PalettenetikettAnzahl), False)
            End If
            ' The Paletten list feeds Restpaletten and CreateVaterPalette.
            Paletten.Add(pal)
            ' The ByRef arguments return the NVE and year the pallet actually got.
            sNVE = pal.Versandeinheit
            nBelegJahr = pal.Belegjahr
            ' Recalculated after the Add, so Restpaletten already counts this pallet.
            RefreshSollmengen()
            ' The event is raised only after the pallet is stored and listed.
            RaiseEvent PaletteCreated(Me, New PaletteCreatedEventArgs(pal.Versandeinheit, pal.Belegjahr))
            Return True
        End Function

        ''' <summary>Empty pallets (carrier only) on the bin, e.g. to be filled later.</summary>
        Public Function CreateLeerePaletten(lagerPlatzId As Integer, anzahl As Short, ladungstraeger As Ladungstraeger, mitDruck As Boolean) As PalettenCollection
            ' The returned collection reports into the job's Errors.
            Dim col As New PalettenCollection(Mandant, Nothing, Errors)
            ' With anzahl 0 or less, no pallet is created. The loop stops at the first pallet the
            ' manager cannot create and keeps those made so far.
            For i = 1 To anzahl
                Dim pal = PalettenManager.GetNewPalette("", 0S, 0S)
                If pal Is Nothing Then Exit For
                pal.LagerplatzID = lagerPlatzId
                pal.PalettenEtikettenJob = JobId
                ' ladungstraeger is used without a Nothing check, so callers must pass a carrier.
                pal.Ladungstraeger = ladungstraeger.Clone(pal)
                col.Add(pal)
            Next
            ' All empty pallets are written by a single Execute call.
            PalettenManager.Execute()
            ' Only the pallets of this call are taken out of the manager's target list.
            For Each p In col.Paletten
                PalettenManager.PalettenZiel.Remove(p)
            Next
            Return col
        End Function

        ''' <summary>A parent pallet holding the pallets this job created so far.</summary>
        Public Function CreateVaterPalette() As Palette
            ' Returns Nothing when the manager cannot create a new pallet.
            Dim vater = PalettenManager.GetNewPalette("", 0S, 0S)
            If vater Is Nothing Then Return Nothing
            vater.PalettenEtikettenJob = JobId
            vater.Ladungstraeger = Ladungstraeger?.Clone(vater)
            ' Only the pallets in Paletten are attached, meaning those created since the last Read
            ' or Clear.
            For Each p In Paletten
                PalettenManager.AddPalette2Palette(vater, p)
            Next
            PalettenManager.Execute()
            ' Clears the whole target list after writing, not just the parent pallet.
            PalettenManager.PalettenZiel.Clear()
            VaterPalette = vater
            Return vater
        End Function

    End Class

End Namespace
