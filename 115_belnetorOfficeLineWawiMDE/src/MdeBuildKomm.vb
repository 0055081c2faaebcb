' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildKomm.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildKomm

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
        ''' <summary>
        ''' Set only by BelegSpeichern to an object of the pallet engine that is created by name, so
        ''' every access to it is late-bound.
        ''' </summary>
        Public Property KomBeleg As Object
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Property ReferenzBelId As Integer
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant
        ''' <summary>The picking document in the host's document engine (also held by KomBeleg).</summary>
        Public Property Beleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg

        ''' <summary>
        ''' Stores the context, starts a new protocol and keeps the licence answer in Lizenz, which
        ''' it also returns. It must run before InitBeleg and the other steps, because until then
        ''' Lizenz is False.
        ''' </summary>
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Mandant = man
            Belegjahr = nBelegjahr
            Me.MdeBeleg = mdeBeleg
            Me.Errors = Errors
            AutoVerarbeiten = bAutoVerarbeiten
            MdeProtokoll = New MdeProtokoll()
            _Lizenz = LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, bAutoVerarbeiten, Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it each build step refuses with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        ''' <summary>
        ''' BelegAnlegen creates Beleg, so this has to run before KomAddPosition, which adds its
        ''' lines to Beleg.
        ''' </summary>
        Public Function InitBeleg(addIn As Object) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso BelegAnlegen()
        End Function

        Public Function KomAddPosition(mdePos As MdeBelegPosition) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso PositionUebernehmen(mdePos)
        End Function

        ''' <summary>
        ''' The save goes through BelegSpeichern, which refuses a document that has no lines.
        ''' </summary>
        Public Function KomSaveBeleg(silentValidation As Boolean, useOwnTransaction As Boolean) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso BelegSpeichern()
        End Function

        ''' <summary>
        ''' The picking document of the ERP kind of the MDE document: made from the document being picked
        ''' (ReferenzBelID, its recipient taken over) when there is one, else for the MDE document's recipient.
        ''' </summary>
        Public Function BelegAnlegen() As Boolean
            ' An MDE kind that MdeBelegartIstEK reports as purchasing is captured as a purchase
            ' document; every other kind as a sales document.
            Dim art = If(MdeBelegarten.MdeBelegartIstEK(Mandant, MdeBeleg.MdeBelegKennzeichen), OLAbfITool90.AbfErfassungsart.olEinkauf, OLAbfITool90.AbfErfassungsart.olVerkauf)
            Dim datum = If(MdeBeleg.Belegdatum = Date.MinValue, Date.Today, MdeBeleg.Belegdatum)
            Beleg = New Sagede.OfficeLine.Wawi.BelegEngine.Beleg(Mandant, art)
            ' With a document to pick from, Transform builds the new document from it under the
            ' MDE document's ERP kind. If that fails, error 7 is raised and False is returned.
            If MdeBeleg.ReferenzBelId <> 0 Then
                If Not Beleg.Transform(MdeBeleg.ReferenzBelId, MdeBeleg.Belegkennzeichen, datum, Belegjahr, True, True) Then
                    Errors.AppendError(7, "Sollbeleg " & MdeBeleg.ReferenzBelId & " zu MDE-Beleg " & MdeBeleg.MdeBelID & " nicht gefunden")
                    Return False
                End If
                ' Kept so that callers can see which document was picked against.
                ReferenzBelId = MdeBeleg.ReferenzBelId
            Else
                Beleg.Kennzeichen = MdeBeleg.Belegkennzeichen
                Beleg.Belegjahr = Belegjahr
                Beleg.Belegdatum = datum
                Beleg.A0Empfaenger = MdeBeleg.Empfaenger
            End If
            Return True
        End Function

        ''' <summary>
        ''' The picked quantity of a position; positions picked for the same line of the document being
        ''' picked (SollbelegBelPosId, e.g. from several bins) make one line.
        ''' </summary>
        Public Function PositionUebernehmen(mdePos As MdeBelegPosition) As Boolean
            If mdePos.SollbelegBelPosId <> 0 AndAlso _sollZeilen.ContainsKey(mdePos.SollbelegBelPosId) Then
                Dim zeile = _sollZeilen(mdePos.SollbelegBelPosId)
                zeile.Menge += mdePos.Menge
                zeile.MengeBasis += mdePos.MengeBasis
                Return True
            End If
            ' A new line takes its unit of measure from this first position; positions merged into
            ' it later only add their quantities.
            Dim pos As New Sagede.OfficeLine.Wawi.BelegEngine.BelegPosition(Beleg) With {.Artikelnummer = mdePos.Artikelnummer, .AuspraegungId = mdePos.AuspraegungID,
                .Menge = mdePos.Menge, .MengeBasis = mdePos.MengeBasis, .Mengeneinheit = mdePos.Mengeneinheit}
            Beleg.Positionen.Add(pos)
            ' Positions with a SollbelegBelPosId of 0 are never recorded here, so each of them
            ' becomes a line of its own.
            If mdePos.SollbelegBelPosId <> 0 Then _sollZeilen(mdePos.SollbelegBelPosId) = pos
            Return True
        End Function

        ''' <summary>
        ''' Maps a line of the document being picked to the line created for it; PositionUebernehmen
        ''' uses it to find merge targets.
        ''' </summary>
        Private ReadOnly _sollZeilen As New Dictionary(Of Integer, Sagede.OfficeLine.Wawi.BelegEngine.BelegPosition)

        ''' <summary>Saves the picking document, hands it out as KomBeleg of the pallet engine, writes the protocol and marks the MDE document processed.</summary>
        Public Function BelegSpeichern() As Boolean
            ' An empty document is refused with error 5 before anything is saved.
            If Beleg.Positionen.Count = 0 Then
                Errors.AppendError(5, "Beleg ohne Positionen wird nicht gespeichert")
                Return False
            End If
            ' If the save fails, False is returned with KomBeleg unset and the MDE document left
            ' open.
            If Not Beleg.Save() Then Return False
            ' The pallet engine's KomBeleg type is created from its name, and the saved document
            ' is handed to it through a late-bound assignment.
            KomBeleg = belnetor.OfficeLine.Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten, belnetor.OfficeLine.Wawi.RENROZO.Paletten.KomBeleg")
            KomBeleg.Beleg = Beleg
            ' The ERP handle and document number are written back to the MDE document before
            ' Abschliessen records them in the protocol.
            MdeBeleg.BelIdKHK = Beleg.Handle
            MdeBeleg.BelegnummerKHK = CStr(Beleg.Belegnummer)
            MdeBuildBase.Abschliessen(MdeBeleg, MdeProtokoll, Beleg.Handle, CStr(Beleg.Belegnummer), Beleg.Positionen.Count)
            Return True
        End Function

        Public Function MdeBelegVorbereiten() As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso MdeBuildBase.Vorbereiten(MdeBeleg, Errors)
        End Function

        ''' <summary>
        ''' Hands the collected Errors and this instance's protocol to FehlerProtokollieren for the
        ''' MDE document.
        ''' </summary>
        Public Sub SaveErrors()
            MdeBuildBase.FehlerProtokollieren(MdeBeleg, Errors, MdeProtokoll)
        End Sub
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
