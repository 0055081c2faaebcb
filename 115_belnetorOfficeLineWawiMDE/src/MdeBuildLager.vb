' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildLager.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildLager

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        Public Property Belegjahr As Short
        Public Property MdeBeleg As MdeBeleg
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeBelegHelper As MdeBelegHelper
        Public Property AutoVerarbeiten As Boolean
        Public Property MdeProtokoll As MdeProtokoll
        Public Property MitPaletten As Boolean
        Public Property TrotzWarnungSpeichern As Boolean
        Public Property ReferenzBelId As Integer
        ''' <summary>
        ''' Created fresh by Initialize; BuchungHinzufuegen adds bookings to it, and
        ''' BuchungenSpeichern saves them all at the end.
        ''' </summary>
        Public Property Lagerbuchungen As Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchungCollection
        Public Property LagerFunctions As Sagede.OfficeLine.Wawi.LagerEngine.LagerFunctions
        ''' <summary>
        ''' Created by JobAnlegen on first use and kept from then on, so every booking of this
        ''' instance shares its JobId.
        ''' </summary>
        Public Property LagerJob As Sagede.OfficeLine.Wawi.LagerEngine.LagerJob
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant

        ''' <summary>
        ''' Stores the context and creates a new protocol, an empty booking collection and the stock
        ''' functions for this Mandant. The licence answer goes into Lizenz and is returned.
        ''' </summary>
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Mandant = man
            Belegjahr = nBelegjahr
            Me.MdeBeleg = mdeBeleg
            Me.Errors = Errors
            AutoVerarbeiten = bAutoVerarbeiten
            MdeProtokoll = New MdeProtokoll()
            Lagerbuchungen = New Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchungCollection()
            LagerFunctions = New Sagede.OfficeLine.Wawi.LagerEngine.LagerFunctions(man)
            _Lizenz = LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, bAutoVerarbeiten, Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it each build step refuses with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        Public Function MdeBelegVorbereiten() As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso MdeBuildBase.Vorbereiten(MdeBeleg, Errors)
        End Function

        Public Function InitBeleg(addIn As Object) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso JobAnlegen()
        End Function

        Public Function AddPosition(mdePos As MdeBelegPosition) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso PositionUebernehmen(mdePos)
        End Function

        ''' <summary>
        ''' Unlike AddPosition, the caller chooses the movement kind, date and reference. The result
        ''' is Nothing without a licence or when BuchungHinzufuegen refuses the position.
        ''' </summary>
        Public Function AddLagerbuchung(mdePos As MdeBelegPosition, lagerbewegungsart As String, bewegungsdatum As Date, referenz As String) As Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung
            Return If(MdeBuildBase.Lizenziert(Lizenz, Errors), BuchungHinzufuegen(mdePos, lagerbewegungsart, bewegungsdatum, referenz), Nothing)
        End Function

        Public Function SaveLagerbuchungen() As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso BuchungenSpeichern()
        End Function

        ''' <summary>The stock job that groups the bookings of this MDE document.</summary>
        Public Function JobAnlegen() As Boolean
            ' A job number is drawn from GetTan only the first time; later calls keep the existing
            ' job and its number.
            If LagerJob Is Nothing Then LagerJob = New Sagede.OfficeLine.Wawi.LagerEngine.LagerJob(Mandant) With {.JobId = Mandant.GetTan("KHKLagerJobs")}
            Return True
        End Function

        ''' <summary>A booking of the position under the ERP document kind of the MDE document, dated with the document.</summary>
        Public Function PositionUebernehmen(mdePos As MdeBelegPosition) As Boolean
            ' The reference is the MDE document's Referenznummer, or "MDE " followed by its
            ' MdeBelID when Referenznummer is empty.
            Dim referenz = If(String.IsNullOrEmpty(MdeBeleg.Referenznummer), "MDE " & MdeBeleg.MdeBelID, MdeBeleg.Referenznummer)
            ' As with Inventur, an unset document date (Date.MinValue) falls back to today.
            ' Nothing from BuchungHinzufuegen, meaning no bin, is turned into False.
            Return BuchungHinzufuegen(mdePos, MdeBeleg.Belegkennzeichen, If(MdeBeleg.Belegdatum = Date.MinValue, Date.Today, MdeBeleg.Belegdatum), referenz) IsNot Nothing
        End Function

        ''' <summary>
        ''' Source bin (HerkunftsLPKennung) loses, target bin (ZielLPKennung) gains the base quantity; a
        ''' position with neither is booked on its bin (LagerplatzID) with the quantity as recorded.
        ''' </summary>
        Public Function BuchungHinzufuegen(mdePos As MdeBelegPosition, lagerbewegungsart As String, bewegungsdatum As Date, referenz As String) As Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung
            ' Source and target bin come from PositionsWert; 0 stands for "not given".
            Dim herkunft = MdeBuildBase.PositionsWert(Mandant, mdePos, "HerkunftsLPKennung")
            Dim ziel = MdeBuildBase.PositionsWert(Mandant, mdePos, "ZielLPKennung")
            Dim buchung As New Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung(Mandant) With {.Bewegungsart = lagerbewegungsart,
                .Artikelnummer = mdePos.Artikelnummer, .AuspraegungId = mdePos.AuspraegungID, .Buchungsdatum = bewegungsdatum, .Referenz = referenz}
            ' The position's own bin is used only when neither source nor target is given. If that
            ' bin is missing too, error 6 is raised and nothing is added to Lagerbuchungen.
            If herkunft = 0 AndAlso ziel = 0 Then
                If mdePos.LagerplatzID = 0 Then
                    Errors.AppendError(6, "MDE-Position " & mdePos.MdeBelPosId & " (" & mdePos.Artikelnummer & ") ohne Lagerplatz")
                    Return Nothing
                End If
                buchung.LagerPositionen.Add(New Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition With {.PlatzHandle = mdePos.LagerplatzID, .Menge = mdePos.Menge, .MengeBasis = mdePos.MengeBasis})
            End If
            ' A transfer of 4 from bin 10 to bin 20 gives two lines, -4 on bin 10 and +4 on bin
            ' 20, which net to zero. A position with only a source is a pure issue; one with only
            ' a target is a pure receipt.
            If herkunft <> 0 Then buchung.LagerPositionen.Add(New Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition With {.PlatzHandle = herkunft, .Menge = -mdePos.Menge, .MengeBasis = -mdePos.MengeBasis})
            If ziel <> 0 Then buchung.LagerPositionen.Add(New Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition With {.PlatzHandle = ziel, .Menge = mdePos.Menge, .MengeBasis = mdePos.MengeBasis})
            ' The booking is only collected here; nothing is saved until BuchungenSpeichern.
            Lagerbuchungen.Add(buchung)
            Return buchung
        End Function

        ''' <summary>Saves the bookings under the stock job, writes the protocol and marks the MDE document processed.</summary>
        Public Function BuchungenSpeichern() As Boolean
            ' With no collected bookings the save is refused with error 5.
            If Lagerbuchungen.Count = 0 Then
                Errors.AppendError(5, "Keine Lagerbuchungen zu speichern")
                Return False
            End If
            ' Makes sure a job exists even when InitBeleg was never called.
            JobAnlegen()
            For Each buchung In Lagerbuchungen
                ' Each booking gets the job number just before it is saved. The first failure ends
                ' the run with False; bookings saved before it stay saved, and the MDE document is
                ' not closed.
                buchung.JobId = LagerJob.JobId
                If Not buchung.Save() Then Return False
            Next
            ' Runs only when every booking was saved; the job number then serves as both handle
            ' and number text in Abschliessen.
            MdeBeleg.LagerJobID = LagerJob.JobId
            MdeBuildBase.Abschliessen(MdeBeleg, MdeProtokoll, LagerJob.JobId, CStr(LagerJob.JobId), Lagerbuchungen.Count)
            Return True
        End Function

        Public Sub SaveErrors()
            MdeBuildBase.FehlerProtokollieren(MdeBeleg, Errors, MdeProtokoll)
        End Sub
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
