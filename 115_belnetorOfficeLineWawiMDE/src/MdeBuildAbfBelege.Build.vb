' Build engine for sales and purchase documents: one ERP document (KHKVK/EKBelege) from the positions of
' one MDE document, with an MDE protocol entry, and the MDE document marked as processed.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildAbfBelege

        ''' <summary>
        ''' Set by Initialize; BelegAnlegen and the new Beleg use this Mandant and its connection.
        ''' </summary>
        Public Property Mandant As Mandant

        ''' <summary>
        ''' Must run first. It stores the inputs, starts a fresh MdeProtokoll and keeps the licence
        ''' answer that each later public step checks. Returns that answer.
        ''' </summary>
        Public Function Initialize(man As Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, errors As ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Mandant = man
            Belegjahr = nBelegjahr
            Me.MdeBeleg = mdeBeleg
            Me.Errors = errors
            AutoVerarbeiten = bAutoVerarbeiten
            MdeProtokoll = New MdeProtokoll()
            _Lizenz = LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, bAutoVerarbeiten, errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it each build step below refuses with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        ''' <summary>True when the MDE document has positions to build from and is not yet processed.</summary>
        Public Function MdeBelegVorbereiten() As Boolean
            ' The licence is checked first. Because of AndAlso, Vorbereiten runs and writes its
            ' errors only when the licence is held.
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso MdeBuildBase.Vorbereiten(MdeBeleg, Errors)
        End Function

        ''' <summary>
        ''' Creates Beleg, which AddPosition and SaveBeleg then work on, so this step must come
        ''' before them.
        ''' </summary>
        Public Function InitBeleg(addIn As Object) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso BelegAnlegen()
        End Function

        ''' <summary>
        ''' After the licence check, the work is done by PositionUebernehmen; zusammenfassen decides
        ''' whether lines are merged.
        ''' </summary>
        Public Function AddPosition(mdePos As MdeBelegPosition, arg1 As Object, arg2 As Object, zusammenfassen As Boolean) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso PositionUebernehmen(mdePos, zusammenfassen)
        End Function

        ''' <summary>
        ''' After the licence check, BelegSpeichern refuses a document without positions.
        ''' </summary>
        Public Function SaveBeleg(silentValidation As Boolean, useOwnTransaction As Boolean) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso BelegSpeichern()
        End Function

        ''' <summary>
        ''' Without a licence nothing is saved, and each call appends the licence error again.
        ''' </summary>
        Public Sub UpdateBelegStatus(istVerarbeitet As Boolean)
            If MdeBuildBase.Lizenziert(Lizenz, Errors) Then BelegStatusSetzen(istVerarbeitet)
        End Sub

        ''' <summary>Purchase side when the MDE document type says so (abaMDEBelegarten.IstEKBeleg), else sales.</summary>
        Public Function BelegAnlegen() As Boolean
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT IstEKBeleg FROM abaMDEBelegarten WHERE Kennzeichen = @Kz")
            cmd.AppendInParameter("Kz", GetType(String), MdeBeleg.MdeBelegKennzeichen)
            Dim istEk = cmd.ExecuteScalar()
            ' No row, NULL or 0 gives sales (olVerkauf); -1 or any other nonzero value gives
            ' purchase (olEinkauf).
            Dim art = If(istEk IsNot Nothing AndAlso Not IsDBNull(istEk) AndAlso CInt(istEk) <> 0, OLAbfITool90.AbfErfassungsart.olEinkauf, OLAbfITool90.AbfErfassungsart.olVerkauf)
            Beleg = New Beleg(Mandant, art)
            ' The ERP document type comes from Belegkennzeichen, while the engine choice and the
            ' IstEKBeleg read use MdeBelegKennzeichen.
            Beleg.Kennzeichen = MdeBeleg.Belegkennzeichen
            Beleg.Belegjahr = Belegjahr
            ' Date.MinValue stands for no captured date; today's date is used then.
            Beleg.Belegdatum = If(MdeBeleg.Belegdatum = Date.MinValue, Date.Today, MdeBeleg.Belegdatum)
            Beleg.A0Empfaenger = MdeBeleg.Empfaenger
            Return True
        End Function

        ''' <summary>One document line per MDE position; with zusammenfassen a line of the same article and variant takes the quantity.</summary>
        Public Function PositionUebernehmen(mdePos As MdeBelegPosition, zusammenfassen As Boolean) As Boolean
            If zusammenfassen Then
                ' A merge needs the same article number, variant and unit. Positions of 5 and 3
                ' pieces of one article and variant become one line of 8; the same article in
                ' another unit gets its own line.
                Dim vorhanden = Beleg.Positionen.FirstOrDefault(Function(p) p.Artikelnummer = mdePos.Artikelnummer AndAlso p.AuspraegungId = mdePos.AuspraegungID AndAlso p.Mengeneinheit = mdePos.Mengeneinheit)
                If vorhanden IsNot Nothing Then
                    ' Both Menge and MengeBasis are added, so the two quantities of the merged
                    ' line stay in step.
                    vorhanden.Menge += mdePos.Menge
                    vorhanden.MengeBasis += mdePos.MengeBasis
                    Return True
                End If
            End If
            Dim pos As New BelegPosition(Beleg)
            pos.Artikelnummer = mdePos.Artikelnummer
            pos.AuspraegungId = mdePos.AuspraegungID
            pos.Menge = mdePos.Menge
            pos.MengeBasis = mdePos.MengeBasis
            pos.Mengeneinheit = mdePos.Mengeneinheit
            Beleg.Positionen.Add(pos)
            Return True
        End Function

        Public Function BelegSpeichern() As Boolean
            ' An empty document is refused with error 5 before Save is tried.
            If Beleg.Positionen.Count = 0 Then
                Errors.AppendError(5, "Beleg ohne Positionen wird nicht gespeichert")
                Return False
            End If
            ' On a failed save the MDE document gets no handle or number and no protocol entry.
            If Not Beleg.Save() Then Return False
            ' The handle and number are set on the MDE document object only; this method does not
            ' save it.
            MdeBeleg.BelIdKHK = Beleg.Handle
            MdeBeleg.BelegnummerKHK = CStr(Beleg.Belegnummer)
            ' Anzahl1 counts document lines. After merging it can be smaller than the number of
            ' MDE positions.
            MdeProtokoll.Add(New MdeProtokollItem With {.Key = CStr(Beleg.Handle), .Parent = MdeProtokoll,
                .lProtokollTyp = MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_BELEG, .BelegID = Beleg.Handle, .Belegjahr = Beleg.Belegjahr,
                .Belegdatum = Beleg.Belegdatum, .Belegkennzeichen = Beleg.Kennzeichen, .Anzahl1 = Beleg.Positionen.Count,
                .MdeBelegID = MdeBeleg.MdeBelID, .MdeSessionId = MdeBeleg.SessionId,
                .MdeMachineID = MdeBeleg.MachineID, .MdeBelegKennzeichen = MdeBeleg.MdeBelegKennzeichen})
            Return True
        End Function

        ''' <summary>
        ''' The document is saved in MDE_SAVE_MODE_AENDERN mode. The factory calls this with True
        ''' only after SaveBeleg succeeded.
        ''' </summary>
        Public Sub BelegStatusSetzen(istVerarbeitet As Boolean)
            MdeBeleg.IstVerarbeitet = istVerarbeitet
            MdeBeleg.Save(MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, False)
        End Sub

    End Class

End Namespace
