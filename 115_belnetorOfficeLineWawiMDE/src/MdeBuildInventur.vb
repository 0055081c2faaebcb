' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildInventur, the stock-take. The MDE
' positions are the counted quantities per article and bin; the difference to the bin's stock in the
' host is booked under the ERP document kind of the MDE document.
Imports Sagede.OfficeLine.Wawi.LagerEngine

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildInventur

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        Public Property Belegjahr As Short
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant
        Public Property MdeBeleg As MdeBeleg
        ''' <summary>
        ''' Fills up only in InventurSpeichern, one entry per saved difference booking; its Count
        ''' becomes the item count handed to Abschliessen.
        ''' </summary>
        Public Property Lagerbuchungen As New LagerplatzBuchungCollection

        ''' <summary>
        ''' Call this before any build step: it stores the context, starts a new protocol and
        ''' empties the counts, so a reused instance does not add onto the last document's
        ''' quantities. The licence answer goes into Lizenz and is also returned; until this runs
        ''' Lizenz stays False.
        ''' </summary>
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Mandant = man
            Belegjahr = nBelegjahr
            Me.MdeBeleg = mdeBeleg
            Me.Errors = Errors
            AutoVerarbeiten = bAutoVerarbeiten
            MdeProtokoll = New MdeProtokoll()
            _gezaehlt.Clear()
            _Lizenz = LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, bAutoVerarbeiten, Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it each build step refuses with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property AutoVerarbeiten As Boolean
        Public Property MdeProtokoll As MdeProtokoll

        Public Function MdeBelegVorbereiten() As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso MdeBuildBase.Vorbereiten(MdeBeleg, Errors)
        End Function

        Public Function AddPosition(mdePos As MdeBelegPosition) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso PositionUebernehmen(mdePos)
        End Function

        Public Function SaveInventur() As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso InventurSpeichern()
        End Function

        ' Counted base quantity per article, variant and bin; several counts of one bin add up.
        Private ReadOnly _gezaehlt As New Dictionary(Of Tuple(Of String, Integer, Integer), Decimal)

        ''' <summary>
        ''' Adds a position's count into _gezaehlt and books nothing yet. A position without a bin
        ''' fails with error 6 and leaves the counts untouched; AddPosition is the entry that checks
        ''' the licence first.
        ''' </summary>
        Public Function PositionUebernehmen(mdePos As MdeBelegPosition) As Boolean
            If mdePos.LagerplatzID = 0 Then
                Errors.AppendError(6, "MDE-Position " & mdePos.MdeBelPosId & " (" & mdePos.Artikelnummer & ") ohne Lagerplatz")
                Return False
            End If
            ' Article, variant and bin form the key, so counts of the same article on different
            ' bins stay apart. For example, scans of 3 and then 2 for one article, variant and bin
            ' make one entry of 5.
            Dim key = Tuple.Create(mdePos.Artikelnummer, mdePos.AuspraegungID, mdePos.LagerplatzID)
            Dim menge As Decimal = 0
            ' When the key is new, TryGetValue leaves menge at 0, so the first count is stored as
            ' it is.
            _gezaehlt.TryGetValue(key, menge)
            _gezaehlt(key) = menge + mdePos.MengeBasis
            Return True
        End Function

        ''' <summary>
        ''' Reads the current stock of one bin for this Mandant. With no row or a NULL value the
        ''' stock counts as 0, so the whole count of a bin that has no stock record is booked as a
        ''' gain.
        ''' </summary>
        Private Function Bestand(artikel As String, auspraegung As Integer, platz As Integer) As Decimal
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Bestand FROM KHKLagerplatzbestaende WHERE Mandant = @Mandant AND Artikelnummer = @Artikel AND AuspraegungID = @Ausp AND PlatzID = @Platz")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("Artikel", GetType(String), artikel)
            cmd.AppendInParameter("Ausp", GetType(Integer), auspraegung)
            cmd.AppendInParameter("Platz", GetType(Integer), platz)
            Dim v = cmd.ExecuteScalar()
            Return If(v Is Nothing OrElse IsDBNull(v), 0D, CDec(v))
        End Function

        ''' <summary>Books count minus stock for each counted bin (none where they agree), writes the protocol and marks the MDE document processed.</summary>
        Public Function InventurSpeichern() As Boolean
            ' One job number is drawn for all bookings of this stock-take, and the same number is
            ' later stored as the MDE document's LagerJobID.
            Dim jobId = Mandant.GetTan("KHKLagerJobs")
            ' An unset document date (Date.MinValue) books with today's date.
            Dim datum = If(MdeBeleg.Belegdatum = Date.MinValue, Date.Today, MdeBeleg.Belegdatum)
            For Each eintrag In _gezaehlt
                ' Count minus stock: counted 5 against a stock of 8 books -3; counted 5 against no
                ' stock books +5; counted 8 against 8 books nothing.
                Dim differenz = eintrag.Value - Bestand(eintrag.Key.Item1, eintrag.Key.Item2, eintrag.Key.Item3)
                If differenz = 0 Then Continue For
                Dim buchung As New LagerplatzBuchung(Mandant) With {.JobId = jobId, .Bewegungsart = MdeBeleg.Belegkennzeichen, .Artikelnummer = eintrag.Key.Item1,
                    .AuspraegungId = eintrag.Key.Item2, .Buchungsdatum = datum, .Referenz = "MDE " & MdeBeleg.MdeBelID}
                buchung.LagerPositionen.Add(New LagerPosition With {.PlatzHandle = eintrag.Key.Item3, .Menge = differenz, .MengeBasis = differenz})
                ' The first failed save ends the run with False. Bookings saved before it stay
                ' saved, and the MDE document is not closed.
                If Not buchung.Save() Then Return False
                Lagerbuchungen.Add(buchung)
            Next
            MdeBeleg.LagerJobID = jobId
            ' Reached only when every difference was saved; the count can be 0 when every bin
            ' matched its stock.
            MdeBuildBase.Abschliessen(MdeBeleg, MdeProtokoll, jobId, CStr(jobId), Lagerbuchungen.Count)
            Return True
        End Function

    End Class

End Namespace
