' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: the pallet managers. They collect the
' pallets of a document, stock booking, import, manual entry or stock count and write them (with
' their stock effect and what moved them) when the host has saved its own object.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.Basic
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Integration
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Public MustInherit Class PalettenManagerBasis

        Public Event MessageBox(sender As Object, e As MessageBoxEventArgs)
        Public Event Progress(sender As Object, e As ProgressEventArgs)

        ''' <summary>
        ''' Errors is created by its property initializer before this body runs, so both collections
        ''' receive the same live error list and configuration as the manager. When no configuration
        ''' is passed, a default one carrying only the event type is built; a passed configuration
        ''' is kept as is, and its own EventType may differ from the EventType property set below.
        ''' </summary>
        Protected Sub New(mandant As Mandant, behavior As BehaviorConfiguration, eventType As TrackingEventType, verursacherTypDetailliert As String, verursacherId As Integer, machineId As String, silentMode As Boolean)
            Me.Mandant = mandant
            Me.BehaviorConfig = If(behavior, New BehaviorConfiguration() With {.EventType = eventType})
            Me.EventType = eventType
            Me.VerursacherTypDetailliert = verursacherTypDetailliert
            Me.VerursacherId = verursacherId
            Me.MachineId = machineId
            Me.SilentMode = silentMode
            PalettenZiel = New PalettenCollection(mandant, BehaviorConfig, Errors)
            PalettenQuell = New PalettenCollection(mandant, BehaviorConfig, Errors)
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property BehaviorConfig As BehaviorConfiguration
        Public ReadOnly Property EventType As TrackingEventType
        Public ReadOnly Property VerursacherTypDetailliert As String
        Public ReadOnly Property VerursacherId As Integer
        Public ReadOnly Property MachineId As String
        Public Property SilentMode As Boolean
        Public ReadOnly Property Errors As New ApplicationStateInfo
        ''' <summary>Pallets this manager writes.</summary>
        Public ReadOnly Property PalettenZiel As PalettenCollection
        ''' <summary>Pallets this manager takes from (stock drawn, references dropped).</summary>
        Public ReadOnly Property PalettenQuell As PalettenCollection
        Public Property Druckmodus As Short
        Public Property PalettenDruckJobId As Integer
        Public ReadOnly Property PaletteDruckCollection As New PaletteDruckCollection

        ''' <summary>Asks the host (or its user); returns the handler's answer.</summary>
        Protected Function Melden(nummer As Integer, daten As Object) As Short
            ' Result is whatever a handler wrote into the event arguments; without a handler the
            ' caller gets the value the arguments were created with.
            Dim e As New MessageBoxEventArgs(nummer, daten)
            RaiseEvent MessageBox(Me, e)
            Return e.Result
        End Function

        ''' <summary>Reports progress; True when a handler asked to stop.</summary>
        Protected Function Fortschritt(tick As Integer, ticks As Integer, text As String) As Boolean
            ' Each handler sees the same arguments, so any one of them setting Abort stops the
            ' caller's loop.
            Dim e As New ProgressEventArgs(1S, 1S, tick, ticks, text)
            RaiseEvent Progress(Me, e)
            Return e.Abort
        End Function

        Public Function GetPalette(versandeinheit As String, belegjahr As Short) As Palette
            ' Pallets already held win over the stored copy, so unsaved changes made in this run
            ' are seen by later lookups and prints.
            Dim p = PalettenZiel.Paletten.FirstOrDefault(Function(x) x.Versandeinheit = versandeinheit AndAlso x.Belegjahr = belegjahr)
            Return If(p, PalettenDataProvider.Load(Mandant, versandeinheit, belegjahr))
        End Function

        ''' <summary>
        ''' A new pallet taken up by this manager. Without an NVE it gets the next pallet number and
        ''' its NVE; Nothing (and an error) when no number can be had.
        ''' </summary>
        Public Function GetNewPalette(versandeinheit As String, belegjahr As Short, stuecklistenTyp As Short) As Palette
            Dim p As New Palette(Mandant)
            If String.IsNullOrEmpty(versandeinheit) Then
                ' A returned number of 0 means no number could be had; the error is left in Errors
                ' for the caller.
                p.PalId = BasicFunctions.GetNextPalettennummer(Mandant, 0S, Nothing, SilentMode, Errors)
                If p.PalId = 0 Then Return Nothing
                versandeinheit = BasicFunctions.PalettenID2Versandeinheit(Mandant, p.PalId, 0)
            Else
                ' When the NVE does not parse to a number, TryParse leaves PalId at 0 and the
                ' pallet is still taken up under the given NVE.
                Integer.TryParse(BasicFunctions.Versandeinheit2Palettennummer(Mandant, versandeinheit), p.PalId)
            End If
            p.Versandeinheit = versandeinheit
            ' A year of 0 stands for the current calendar year.
            p.Belegjahr = If(belegjahr = 0S, CShort(Date.Today.Year), belegjahr)
            p.Herstellungsdatum = Date.Now
            p.HergestelltVon = Mandant.Benutzer.Name
            p.MaschinenNummer = MachineId
            PalettenZiel.Add(p)
            Return p
        End Function

        Public Overridable Sub AddPalette(palette As Palette)
            ' Contains keeps a pallet from being written twice when several paths add it.
            If Not PalettenZiel.Contains(palette) Then PalettenZiel.Add(palette)
        End Sub

        ''' <summary>Writes the collected pallets; False when one failed its checks.</summary>
        Public Overridable Function Execute() As Boolean
            Dim i = 0
            ' ToList works on a snapshot, so handlers of the progress event or Schreiben can
            ' change the collection without breaking the loop. Pallets are written one by one, so
            ' when the third pallet fails its checks, the first two are already saved and False is
            ' returned.
            For Each p In PalettenZiel.Paletten.ToList()
                i += 1
                If Fortschritt(i, PalettenZiel.Count, p.Versandeinheit) Then Return False
                If Not Pruefen(p) Then Return False
                Schreiben(p)
            Next
            Return True
        End Function

        Protected Function Pruefen(p As Palette) As Boolean
            Dim ok = True
            For Each pos As PalettePosition In p.Positionen
                ' Validate comes before AndAlso so every position is validated and logs its
                ' errors, even after an earlier one has failed.
                ok = pos.Validate(BehaviorConfig, Errors) AndAlso ok
            Next
            ' A locked pallet is refused only when the configuration takes stock out (LagerWirkung
            ' -1) and does not allow locked pallets; pallets coming into stock pass.
            If p.FreigabeStatus = 2 AndAlso Not BehaviorConfig.GesperrtePalettenZulaessig AndAlso BehaviorConfig.LagerWirkung = -1 Then
                Errors.AppendError(5001, "Palette " & p.Versandeinheit & " ist gesperrt")
                ok = False
            End If
            ' Errors is never cleared here, so the summary also holds errors from earlier pallets
            ' and earlier calls.
            If Not ok AndAlso Not SilentMode Then Melden(5000, Errors.GetDescriptionSummary())
            Return ok
        End Function

        ''' <summary>Applies the stock effect and writes the pallet.</summary>
        Protected Overridable Sub Schreiben(p As Palette)
            ' LagerWirkung 1 puts the pallet into stock and -1 takes it out; any other value
            ' leaves IstInBestand as it was.
            Select Case BehaviorConfig.LagerWirkung
                Case 1 : p.IstInBestand = True
                Case -1 : p.IstInBestand = False
            End Select
            ' A target bin of 0 counts as not set, so the pallet keeps its current bin.
            If BehaviorConfig.IstPalettenLagerplatzAktualisieren AndAlso p.ZielLagerplatzId <> 0 Then p.LagerplatzID = p.ZielLagerplatzId
            p.StatusDatum = Date.Now
            PalettenDataProvider.Save(p)
        End Sub

        ''' <summary>Adds a label print request for the pallet (abaPalettenDruck) under this manager's print job.</summary>
        Public Function PreparePrint(palette As Palette, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, bericht As String, drucker As String, anzahlEtiketten As Short, preview As Boolean, Optional bemerkung As String = "") As Boolean
            If palette Is Nothing Then Return False
            ' The job id is drawn once, on the first request, and shared by all later requests of
            ' this manager.
            If PalettenDruckJobId = 0 Then PalettenDruckJobId = Mandant.GetTan("abaPalettenDruck")
            ' SubID numbers the requests within the job from 1: the first request gets 1 and the
            ' second gets 2. A pallet counts as mixed when its positions hold more than one
            ' distinct article number; positions with articles A, A and B give 2 and so count as
            ' mixed.
            Dim d As New PaletteDruck() With {.Versandeinheit = palette.Versandeinheit, .Belegjahr = palette.Belegjahr, .BelID = belId, .Erfassungsart = erfassungsart,
                .Bericht = bericht, .Drucker = drucker, .AnzahlEtiketten = anzahlEtiketten, .DruckMitVorschau = preview, .DruckJobID = PalettenDruckJobId,
                .DruckJobIDSubID = PaletteDruckCollection.Count + 1, .IstMischpalette = palette.Positionen.Select(Function(x) x.Artikelnummer).Distinct().Count() > 1}
            ' The row is inserted with IstGedruckt 0, so it waits as an open request for whatever
            ' processes the print queue.
            Ausfuehren(Mandant, "INSERT INTO abaPalettenDruck (Mandant, DruckJobID, SubID, Versandeinheit, Belegjahr, BelID, Erfassungsart, Bericht, Drucker, Anzahl, Vorschau, IstGedruckt) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, 0)",
                       d.DruckJobID, d.DruckJobIDSubID, d.Versandeinheit, d.Belegjahr, belId, CShort(erfassungsart), bericht, drucker, anzahlEtiketten, Flag(preview))
            PaletteDruckCollection.Add(d)
            ' GedrucktDatum is set when the request is queued, not when the label comes out.
            palette.GedrucktDatum = Date.Now
            Return True
        End Function

        Public Function PreparePrint(versandeinheit As String, belegjahr As Short, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, bericht As String, drucker As String, anzahlEtiketten As Short, preview As Boolean) As Boolean
            Dim p = GetPalette(versandeinheit, belegjahr)
            ' Unlike the pallet overload, an unknown pallet also leaves an error in Errors.
            If p Is Nothing Then
                Errors.AppendError(5002, "Palette " & versandeinheit & " nicht vorhanden")
                Return False
            End If
            Return PreparePrint(p, belId, erfassungsart, bericht, drucker, anzahlEtiketten, preview)
        End Function

    End Class

    ''' <summary>Pallets of a document or stock booking, written around the host's save.</summary>
    Public Class PalettenManager
        Inherits PalettenManagerBasis

        Public Sub New(mandant As Mandant, behavior As BehaviorConfiguration, silentMode As Boolean)
            ' Without a configuration the manager works as Senderbeleg, and the base then builds a
            ' default configuration with that type.
            MyBase.New(mandant, behavior, If(behavior Is Nothing, TrackingEventType.Senderbeleg, behavior.EventType), "", 0, Environment.MachineName, silentMode)
        End Sub

        Public Property Beleg As Beleg
        Public Property LagerBuchung As LagerplatzBuchung
        ''' <summary>
        ''' Each entry holds the NVE, year, StID and document line handle of a line taken off, kept
        ''' until ExecuteAfterOL deletes its reference.
        ''' </summary>
        Private ReadOnly _entnommen As New List(Of Tuple(Of String, Short, Integer, Integer))
        Private _loeschen As Boolean

        Public Function AddPalette2Beleg(palette As Palette, beleg As Beleg) As Palette
            Me.Beleg = beleg
            ' A missing stock is only recorded as an error; the pallet is still taken up, so the
            ' caller must check Errors.
            If BehaviorConfig.LagerWirkung = -1 AndAlso Not BehaviorConfig.NichtVorhandenePalettenZulaessig AndAlso Not (palette.IstGespeichert AndAlso palette.IstInBestand) Then
                Errors.AppendError(5003, "Palette " & palette.Versandeinheit & " ist nicht im Bestand")
            End If
            AddPalette(palette)
            Return palette
        End Function

        Public Sub AddPalette2Palette(vaterPalette As Palette, palette As Palette)
            palette.VaterPalette = vaterPalette
            If Not vaterPalette.ChildPaletten.Contains(palette) Then vaterPalette.ChildPaletten.Add(palette)
            ' Both pallets are held, so the parent's child list and the child's parent link are
            ' saved together.
            AddPalette(vaterPalette)
            AddPalette(palette)
        End Sub

        Public Sub RemovePaletteFromVater(palette As Palette)
            If palette.VaterPalette IsNot Nothing Then palette.VaterPalette.ChildPaletten.Remove(palette)
            palette.VaterPalette = Nothing
            palette.VaterVersandeinheit = ""
            palette.VaterBelegJahr = 0
            ' The detached pallet is held so that its cleared parent fields get written.
            AddPalette(palette)
        End Sub

        ''' <summary>Takes a pallet line off the document line (applied in ExecuteAfterOL).</summary>
        Public Sub ExtractPalette(versandeinheit As String, belegjahr As Short, stId As Integer, belegPosition As BelegPosition)
            ' The line's handle is read now, so the document line must be present when this is
            ' called.
            _entnommen.Add(Tuple.Create(versandeinheit, belegjahr, stId, belegPosition.Handle))
            Dim p = PalettenZiel.Paletten.FirstOrDefault(Function(x) x.Versandeinheit = versandeinheit AndAlso x.Belegjahr = belegjahr)
            ' A held pallet with this NVE and year is dropped from PalettenZiel, so ExecuteAfterOL
            ' does not write it again or renew its references.
            If p IsNot Nothing Then PalettenZiel.Remove(p)
        End Sub

        ''' <summary>The booking is being deleted: its pallets' moves are undone in ExecuteAfterOL.</summary>
        Public Sub PrepareDelete(buchung As LagerplatzBuchung)
            LagerBuchung = buchung
            _loeschen = True
            ' The pallets the booking moved replace anything taken up before, and _loeschen
            ' switches ExecuteAfterOL to the undo branch.
            PalettenQuell.Clear()
            PalettenQuell.AddRange(PalettenDataProvider.GetPaletten(Mandant, buchung))
        End Sub

        Public Sub PaletteInaktivSetzen(mandant As Mandant, guid As String)
            ' This works on the mandant passed in, not on the manager's own.
            Ausfuehren(mandant, "UPDATE abaPaletten SET Aktiv = 0 WHERE Mandant = @Mandant AND GUID = @p0", guid)
        End Sub

        ''' <summary>Checks the pallets before the host saves; errors stay in Errors.</summary>
        Public Sub ExecuteBeforeOL()
            For Each p In PalettenZiel.Paletten
                ' The result is ignored and every pallet is checked; the host reads Errors to
                ' decide whether to save.
                Pruefen(p)
            Next
        End Sub

        Private ReadOnly Property ReferenzId As Integer
            Get
                ' The document handle wins over the booking handle; 0 when neither is set.
                If Beleg IsNot Nothing Then Return Beleg.Handle
                If LagerBuchung IsNot Nothing Then Return LagerBuchung.Handle
                Return 0
            End Get
        End Property

        Private ReadOnly Property Erfassungsart As Short
            Get
                Return If(Beleg Is Nothing, 0S, CShort(Beleg.Erfassungsart))
            End Get
        End Property

        ''' <summary>After the host saved its document/booking: writes the pallets and what the source moved.</summary>
        Public Sub ExecuteAfterOL()
            If _loeschen Then
                For Each p In PalettenQuell.Paletten
                    ' Undoing reverses the configured stock effect: a booking that put pallets in
                    ' takes them out and one that took them out puts them back; with LagerWirkung
                    ' 0 the flag stays.
                    If BehaviorConfig.LagerWirkung = 1 Then p.IstInBestand = False
                    If BehaviorConfig.LagerWirkung = -1 Then p.IstInBestand = True
                    PalettenDataProvider.Save(p)
                Next
                PalPosReferenceDataProvider.ResetPalPosReferencen(Mandant, LagerBuchung)
                ' During a delete nothing in PalettenZiel is written.
                Return
            End If
            For Each e In _entnommen
                ' Extracted lines are deleted first, matched by their own document line, before
                ' the per-pallet renewal below.
                Ausfuehren(Mandant, "DELETE FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp = @p0 AND ReferenzID = @p1 AND ReferenzPosID = @p2 AND Versandeinheit = @p3 AND Belegjahr = @p4 AND StID = @p5",
                           CShort(EventType), ReferenzId, e.Item4, e.Item1, e.Item2, e.Item3)
            Next
            Dim i = 0
            For Each p In PalettenZiel.Paletten.ToList()
                i += 1
                ' Stopping leaves the remaining pallets unwritten, but the container reset after
                ' the loop still runs.
                If Fortschritt(i, PalettenZiel.Count, p.Versandeinheit) Then Exit For
                If Beleg IsNot Nothing Then
                    ' A purchase document is stored in the pallet's purchase fields and every
                    ' other capture type in its sales fields, so one pallet can carry both.
                    If Beleg.Erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf Then
                        p.BelIdEk = Beleg.Handle : p.BelegnummerEk = CStr(Beleg.Belegnummer)
                    Else
                        p.BelIdVk = Beleg.Handle : p.BelegnummerVk = CStr(Beleg.Belegnummer)
                    End If
                End If
                Schreiben(p)
                ' All references of this pallet under this referent and capture type are deleted
                ' before being inserted again, so saving the same document twice replaces its rows
                ' instead of doubling them.
                Ausfuehren(Mandant, "DELETE FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp = @p0 AND ReferenzID = @p1 AND Erfassungsart = @p2 AND Versandeinheit = @p3 AND Belegjahr = @p4",
                           CShort(EventType), ReferenzId, Erfassungsart, p.Versandeinheit, p.Belegjahr)
                For Each pos As PalettePosition In p.Positionen
                    ' A position is matched to the first document line with the same article
                    ' number and variant; without a document or a match the reference gets
                    ' position id 0.
                    Dim belPos = If(Beleg Is Nothing, Nothing, Beleg.Positionen.FirstOrDefault(Function(b) b.Artikelnummer = pos.Artikelnummer AndAlso b.AuspraegungId = pos.AuspraegungID))
                    Dim posId = If(belPos Is Nothing, 0, belPos.Handle)
                    ' A position without batches gives one row with an empty batch and its base
                    ' quantity. One with batches gives one row per batch, so batches of 3 and 5
                    ' give two rows with 3 and 5.
                    If pos.Chargen.Count = 0 Then
                        PalPosReferenceDataProvider.Insert(Mandant, EventType, ReferenzId, posId, Erfassungsart, pos, "", pos.MengeBasis, p.LagerplatzID)
                    Else
                        For Each c In pos.Chargen
                            PalPosReferenceDataProvider.Insert(Mandant, EventType, ReferenzId, posId, Erfassungsart, pos, c.Charge, c.Menge, p.LagerplatzID)
                        Next
                    End If
                Next
            Next
            If Beleg IsNot Nothing Then BasicFunctions.ResetLadungstraegerContainer(Beleg)
        End Sub

    End Class

    ''' <summary>Pallets read in from outside (file, handheld) and written as they come.</summary>
    Public Class PalettenManagerImport
        Inherits PalettenManagerBasis

        Public Sub New(mandant As Mandant, behavior As BehaviorConfiguration, silentMode As Boolean)
            MyBase.New(mandant, behavior, If(behavior Is Nothing, TrackingEventType.Senderbeleg, behavior.EventType), "", 0, Environment.MachineName, silentMode)
        End Sub

        Public Sub ImportPalette(palette As Palette)
            AddPalette(palette)
        End Sub

        ''' <summary>Adds the line to its pallet (taken up when not yet held).</summary>
        Public Sub ImportPalettePos(pos As PalettePosition)
            ' A line needs its pallet, because the pallet is what gets written.
            If pos.ParentPalette Is Nothing Then Throw New InvalidOperationException("Palettenposition ohne Palette")
            ' The parent is taken up before the line is attached, and Contains keeps a repeated
            ' import from adding the line twice.
            AddPalette(pos.ParentPalette)
            If Not pos.ParentPalette.Positionen.Contains(pos) Then pos.ParentPalette.Positionen.Add(pos)
        End Sub

    End Class

    ''' <summary>Pallets moved to another bin by a stock booking.</summary>
    Public Class PalettenManagerLager
        Inherits PalettenManagerBasis

        Public Sub New(mandant As Mandant, behavior As BehaviorConfiguration, eventType As TrackingEventType, verursacherTypDetailliert As String, verursacherId As Integer, machineId As String, silentMode As Boolean)
            MyBase.New(mandant, behavior, eventType, verursacherTypDetailliert, verursacherId, machineId, silentMode)
        End Sub

        Public Property LagerJobId As Integer
        Private ReadOnly _bewegungsart As New Dictionary(Of Palette, String)

        ''' <summary>Takes up the pallet for the move to the target bin (0: stays on its bin; the bin used is handed back).</summary>
        Public Overloads Sub AddPalette(palette As Palette, lagerbewegungsart As String, ByRef zielLagerPlatzId As Integer)
            ' A target bin of 0 means the pallet stays where it is. The bin actually used is
            ' written back through ByRef, so the caller learns it.
            If zielLagerPlatzId = 0 Then zielLagerPlatzId = palette.LagerplatzID
            palette.ZielLagerplatzId = zielLagerPlatzId
            _bewegungsart(palette) = lagerbewegungsart
            MyBase.AddPalette(palette)
        End Sub

        Protected Overrides Sub Schreiben(p As Palette)
            ' The target bin is applied unconditionally, unlike the base, which applies it only
            ' when the configuration asks for it.
            p.LagerplatzID = p.ZielLagerplatzId
            MyBase.Schreiben(p)
            ' One job id is drawn on the first written pallet and shared by all pallets of this
            ' run, so their references group under one job.
            If LagerJobId = 0 Then LagerJobId = Mandant.GetTan("abaPalettenLagerJob")
            For Each pos As PalettePosition In p.Positionen
                ' Stock-booking references carry no document line and capture type 0, and each
                ' position uses its base quantity and the bin just set.
                PalPosReferenceDataProvider.Insert(Mandant, TrackingEventType.Lagerbuchung, LagerJobId, 0, 0, pos, "", pos.MengeBasis, p.LagerplatzID)
            Next
        End Sub

    End Class

    ''' <summary>Pallets entered by hand (label station, corrections).</summary>
    Public Class PalettenManagerManuell
        Inherits PalettenManagerBasis

        Public Sub New(mandant As Mandant, behavior As BehaviorConfiguration, eventType As TrackingEventType, verursacherTypDetailliert As String, verursacherId As Integer, machineId As String, silentMode As Boolean)
            MyBase.New(mandant, behavior, eventType, verursacherTypDetailliert, verursacherId, machineId, silentMode)
        End Sub

        ''' <summary>A print request for the batch change label of the pallet (report "Chargenwechsel").</summary>
        Public Function PreparePrintChargenwechsel(chargen As ChargenEintragCollection, versandeinheit As String, belegjahr As Short) As Boolean
            Dim p = GetPalette(versandeinheit, belegjahr)
            If p Is Nothing OrElse chargen Is Nothing OrElse chargen.Count = 0 Then Return False
            ' One label is asked for each batch entry, so three entries give three labels; the
            ' request has no document id, sales capture type, no printer and no preview.
            Return PreparePrint(p, 0, OLAbfITool90.AbfErfassungsart.olVerkauf, "Chargenwechsel", "", CShort(chargen.Count), False)
        End Function

    End Class

    ''' <summary>Pallets counted in a stock count (Zaehlliste).</summary>
    Public Class PalettenManagerInventur
        Inherits PalettenManagerBasis

        Public Sub New(mandant As Mandant, zaehllisteId As Integer, eventType As TrackingEventType, verursacherTypDetailliert As String, verursacherId As Integer, machineId As String, silentMode As Boolean)
            ' No configuration is passed, so the count works with the default one built by the
            ' base from the event type.
            MyBase.New(mandant, Nothing, eventType, verursacherTypDetailliert, verursacherId, machineId, silentMode)
            Me.ZaehllisteId = zaehllisteId
        End Sub

        Public ReadOnly Property ZaehllisteId As Integer

        Protected Overrides Sub Schreiben(p As Palette)
            p.LetzteInventurBelegId = ZaehllisteId
            ' A counted pallet is in stock whatever the configuration's stock effect, and it
            ' remembers the count that last saw it.
            p.IstInBestand = True
            MyBase.Schreiben(p)
            For Each pos As PalettePosition In p.Positionen
                ' The count's references hang on the count list id with position id 0 and capture
                ' type 4100, using each position's base quantity and the pallet's bin.
                PalPosReferenceDataProvider.Insert(Mandant, TrackingEventType.Inventur, ZaehllisteId, 0, 4100, pos, "", pos.MengeBasis, p.LagerplatzID)
            Next
        End Sub

    End Class

End Namespace
