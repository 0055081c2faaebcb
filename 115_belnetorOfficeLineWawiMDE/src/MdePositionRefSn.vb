' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionRefSn, a serial number of a position
' reference (a row of abaMdeBelegePositionenReferenzSN, as the handheld app 051 writes it).
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefSn

        ''' <summary>
        ''' Gives the company through MdePositionRefDetail.Befehl when Initialize gave none;
        ''' SetParent and AddMdePositionSeriennummer copy the keys below from it.
        ''' </summary>
        Public Property Parent As MdePositionReferenz
        Public Property MachineID As String
        Public Property SessionID As Integer
        Public Property MdeBelID As Object
        Public Property MdeBelPosId As Integer
        Public Property MdeBelPosSnId As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelPosStId As Integer
        Public Property AenderungsNummer As Integer
        Public Property Seriennummer As String
        Public Property RowGuid As String
        ''' <summary>
        ''' Typed as ApplicationStateInfo, so it goes to Lesen and to Meldungsliste without a cast.
        ''' </summary>
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property ToSeriennummernEintrag As Object
        Private Const Tabelle As String = "abaMdeBelegePositionenReferenzSN"

        ''' <summary>Inserts the row (MDE_SAVE_MODE_NEU) or updates it: serial number and the line it refers to.</summary>
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' Any mode other than MDE_SAVE_MODE_NEU updates. The update's WHERE holds the MDE
            ' position keys and @Nr only, so the referenced line (@RefPos) can change. It returns
            ' False when no row has those keys.
            Dim cmd = MdePositionRefDetail.Befehl(_mandant, Parent, If(lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU,
                "INSERT INTO " & Tabelle & " (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosSnID, ReferenzBelPosID, Seriennummer, ReferenzBelPosStID) VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @MdeBelPosID, @Nr, @RefPos, @Sn, @RefPosSt)",
                "UPDATE " & Tabelle & " SET ReferenzBelPosID = @RefPos, Seriennummer = @Sn, ReferenzBelPosStID = @RefPosSt" & MdePositionRefDetail.KeyClause("MdeBelPosSnID")),
                MachineID, SessionID, MdeBelID, MdeBelPosId, MdeBelPosSnId, ReferenzBelPosId, ReferenzBelPosStId)
            cmd.AppendInParameter("Sn", GetType(String), Seriennummer)
            ' The change number is taken before the statement runs, so it changes even when
            ' nothing is written.
            Me.AenderungsNummer = aenderungsNummer
            Return cmd.ExecuteNonQuery() > 0
        End Function
        Public Property Delete As Boolean
        ''' <summary>The serial number row by the keys of its position and its number; False (and an error) when there is none.</summary>
        Public Function Load(machId As String, sessionID As Integer, iBelegID As Object, belPosID As Integer, mdeBelPosSnID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' The keys are set before the read and remain set when Load returns False. The
            ' referenced line is read from the row, not taken from the referenzBelPosId or
            ' referenzBelPosStId arguments.
            MachineID = machId
            Me.SessionID = sessionID
            ' CLng turns a Nothing document ID into 0.
            MdeBelID = CLng(iBelegID)
            MdeBelPosId = belPosID
            MdeBelPosSnId = mdeBelPosSnID
            Me.AenderungsNummer = aenderungsNummer
            If Errors Is Nothing Then Errors = New Sagede.OfficeLine.Shared.ApplicationStateInfo()
            ' On a missing row Lesen disposes its reader, appends error code 1 to Errors and
            ' returns Nothing; a Using on Nothing disposes nothing.
            Using r = MdePositionRefDetail.Lesen(_mandant, Parent, Tabelle, "MdeBelPosSnID", MachineID, sessionID, MdeBelID, belPosID, mdeBelPosSnID, Errors)
                If r Is Nothing Then Return False
                Me.ReferenzBelPosId = r.GetInt32("ReferenzBelPosID")
                ' A NULL column leaves the current ReferenzBelPosStId unchanged.
                If Not r.IsDBNull("ReferenzBelPosStID") Then Me.ReferenzBelPosStId = r.GetInt32("ReferenzBelPosStID")
                Seriennummer = MdeBeleg.Text(r, "Seriennummer")
            End Using
            Return True
        End Function

    End Class

End Namespace
