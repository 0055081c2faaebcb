' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildPps.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildPps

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
        Public Property TrotzWarnungSpeichern As Boolean
        Public Property Beleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
        Public Property MdeProtokoll As MdeProtokoll
        Public Property MitPaletten As Boolean
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        ''' <summary>
        ''' Each entry wraps one unsaved Rueckmeldung in Item. The list is emptied in Initialize and
        ''' filled by PositionUebernehmen.
        ''' </summary>
        Public Property Rueckmeldungen As New List(Of PpsRueckmeldungEintrag)
        Public Property ReferenzBelId As Integer
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant
        ''' <summary>The production order the feedback is for.</summary>
        Public Property Fertigungsauftrag As Sagede.OfficeLine.Pps.Fertigungsauftrag.Fertigungsauftrag

        ' The host's kinds of feedback (values as in belnetor.Shared.FromSage.RueckmeldungType).
        Private Const RueckmeldungFertigmeldung As Short = 1
        Private Const RueckmeldungMaterialentnahme As Short = 2

        ''' <summary>
        ''' Stores the context, starts a new protocol and empties Rueckmeldungen; the licence answer
        ''' is kept in Lizenz and returned.
        ''' </summary>
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Mandant = man
            Belegjahr = nBelegjahr
            Me.MdeBeleg = mdeBeleg
            Me.Errors = Errors
            AutoVerarbeiten = bAutoVerarbeiten
            MdeProtokoll = New MdeProtokoll()
            Rueckmeldungen.Clear()
            _Lizenz = LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, bAutoVerarbeiten, Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it each build step refuses with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        ''' <summary>
        ''' Loads Fertigungsauftrag, so this must run before AddPosition, whose positions compare
        ''' against the order's article.
        ''' </summary>
        Public Function InitBeleg(addIn As Object) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso AuftragLaden()
        End Function

        Public Function AddPosition(mdePos As MdeBelegPosition) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso PositionUebernehmen(mdePos)
        End Function

        Public Function SaveBeleg(silentValidation As Boolean, useOwnTransaction As Boolean) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso RueckmeldungenSpeichern()
        End Function

        ''' <summary>The production order of the MDE document (its FaBelID, else its ReferenzBelID).</summary>
        Public Function AuftragLaden() As Boolean
            ' The order id is taken from the first source that is not 0: the FaBelID field, then
            ' the head value FaBelID, then ReferenzBelId. For example, 0, 0 and 77 give 77.
            Dim faBelId = MdeBeleg.FaBelID
            If faBelId = 0 Then faBelId = MdeBuildBase.KopfWert(Mandant, MdeBeleg, "FaBelID")
            If faBelId = 0 Then faBelId = MdeBeleg.ReferenzBelId
            Fertigungsauftrag = New Sagede.OfficeLine.Pps.Fertigungsauftrag.Fertigungsauftrag(Mandant)
            ' If the order cannot be loaded, error 8 is raised with the id that was tried, and
            ' FaBelID is not written back.
            If Not Fertigungsauftrag.Load(faBelId) Then
                Errors.AppendError(8, "Fertigungsauftrag " & faBelId & " zu MDE-Beleg " & MdeBeleg.MdeBelID & " nicht gefunden")
                Return False
            End If
            ' The id that was found is stored on the MDE document so later steps see it without
            ' searching again.
            MdeBeleg.FaBelID = faBelId
            Return True
        End Function

        ''' <summary>
        ''' One feedback per position: the order's own article is a finished quantity, any other article a
        ''' material issue; the base quantity on the position's bin.
        ''' </summary>
        Public Function PositionUebernehmen(mdePos As MdeBelegPosition) As Boolean
            ' Article and variant must both match the order. The order's article in a different
            ' variant counts as a material issue.
            Dim fertig = mdePos.Artikelnummer = Fertigungsauftrag.Artikelnummer AndAlso mdePos.AuspraegungID = Fertigungsauftrag.AuspraegungID
            ' The feedback quantity is the base quantity, not the quantity in the position's own
            ' unit.
            Dim r As New Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung(Mandant) With {.FaBelID = Fertigungsauftrag.BelegHandle,
                .RueckmeldungTyp = If(fertig, RueckmeldungFertigmeldung, RueckmeldungMaterialentnahme),
                .Artikelnummer = mdePos.Artikelnummer, .AuspraegungId = mdePos.AuspraegungID, .Menge = mdePos.MengeBasis}
            ' A position without a bin gives a feedback with no stock line.
            If mdePos.LagerplatzID <> 0 Then r.LagerPositionen.Add(New Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition With {.PlatzHandle = mdePos.LagerplatzID, .Menge = mdePos.MengeBasis, .MengeBasis = mdePos.MengeBasis})
            Rueckmeldungen.Add(New PpsRueckmeldungEintrag With {.Item = r})
            Return True
        End Function

        ''' <summary>
        ''' Hands the collected Errors and this instance's protocol to FehlerProtokollieren for the
        ''' MDE document.
        ''' </summary>
        Public Sub SaveErrors()
            MdeBuildBase.FehlerProtokollieren(MdeBeleg, Errors, MdeProtokoll)
        End Sub

        ''' <summary>Saves the feedbacks, writes the protocol and marks the MDE document processed.</summary>
        Public Function RueckmeldungenSpeichern() As Boolean
            ' With no feedbacks the save is refused with error 5.
            If Rueckmeldungen.Count = 0 Then
                Errors.AppendError(5, "Keine Rückmeldungen zu speichern")
                Return False
            End If
            For Each eintrag In Rueckmeldungen
                ' Item is cast back to Rueckmeldung before saving. The first failed save ends the
                ' run with False; feedbacks saved before it stay saved, and the document is not
                ' closed.
                If Not CType(eintrag.Item, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung).Save() Then Return False
            Next
            ' The order's handle serves as both the handle and the number text in the protocol.
            MdeBuildBase.Abschliessen(MdeBeleg, MdeProtokoll, Fertigungsauftrag.BelegHandle, CStr(Fertigungsauftrag.BelegHandle), Rueckmeldungen.Count)
            Return True
        End Function

        ''' <summary>
        ''' Checks the licence first, then prepares the MDE document through
        ''' MdeBuildBase.Vorbereiten.
        ''' </summary>
        Public Function MdeBelegVorbereiten() As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso MdeBuildBase.Vorbereiten(MdeBeleg, Errors)
        End Function
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
