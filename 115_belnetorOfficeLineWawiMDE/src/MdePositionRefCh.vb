' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionRefCh, a batch of a position reference
' (a row of abaMdeBelegePositionenReferenzCh, as the handheld app 051 writes it).
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefCh

        ''' <summary>
        ''' The reference that supplies the company when Initialize was given none (through
        ''' MdePositionRefDetail.Befehl); SetParent and AddMdePositionCharge copy the keys below
        ''' from it.
        ''' </summary>
        Public Property Parent As MdePositionReferenz
        Public Property MachineID As String
        Public Property sessionId As Integer
        Public Property MdeBelID As Object
        Public Property MdeBelPosId As Integer
        Public Property MdeBelPosChID As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelPosStId As Integer
        Public Property AenderungsNummer As Integer
        Public Property Charge As String
        Public Property Menge As Decimal
        Public Property RowGuid As String
        Public Property Errors As Object
        Private Const Tabelle As String = "abaMdeBelegePositionenReferenzCh"

        ''' <summary>Inserts the row (MDE_SAVE_MODE_NEU) or updates it: batch, quantity and the line it refers to.</summary>
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' Any mode other than MDE_SAVE_MODE_NEU updates. The update's WHERE holds only the MDE
            ' position keys and @Nr, so it may point the batch at another referenced line
            ' (@RefPos). It returns False when no row has those keys.
            Dim cmd = MdePositionRefDetail.Befehl(_mandant, Parent, If(lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU,
                "INSERT INTO " & Tabelle & " (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosChID, ReferenzBelPosID, Charge, Menge, ReferenzBelPosStID) VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @MdeBelPosID, @Nr, @RefPos, @Charge, @Menge, @RefPosSt)",
                "UPDATE " & Tabelle & " SET ReferenzBelPosID = @RefPos, Charge = @Charge, Menge = @Menge, ReferenzBelPosStID = @RefPosSt" & MdePositionRefDetail.KeyClause("MdeBelPosChID")),
                MachineID, sessionId, MdeBelID, MdeBelPosId, MdeBelPosChID, ReferenzBelPosId, ReferenzBelPosStId)
            cmd.AppendInParameter("Charge", GetType(String), Charge)
            cmd.AppendInParameter("Menge", GetType(Decimal), Menge)
            ' The change number is taken before the statement runs, so it changes even when
            ' nothing is written.
            Me.AenderungsNummer = aenderungsNummer
            Return cmd.ExecuteNonQuery() > 0
        End Function

        ''' <summary>The batch row by the keys of its position and its number; False (and an error) when there is none.</summary>
        Public Function Load(machId As String, sessionID As Integer, belegIDAsLong As Object, belPosID As Integer, mdeBelPosChID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' The keys are set before the read and remain set when Load returns False. The
            ' referenced line is not looked up by referenzBelPosId or referenzBelPosStId; it is
            ' read from the row.
            MachineID = machId
            Me.sessionId = sessionID
            ' CLng turns Nothing into 0, so a missing document ID looks for document 0.
            MdeBelID = CLng(belegIDAsLong)
            MdeBelPosId = belPosID
            Me.MdeBelPosChID = mdeBelPosChID
            Me.AenderungsNummer = aenderungsNummer
            If Errors Is Nothing Then Errors = New ApplicationStateInfo()
            ' When there is no row, Lesen has already disposed the reader and appended the "nicht
            ' gefunden" error before returning Nothing; a Using on Nothing disposes nothing.
            Using r = MdePositionRefDetail.Lesen(_mandant, Parent, Tabelle, "MdeBelPosChID", MachineID, sessionID, MdeBelID, belPosID, mdeBelPosChID, CType(Errors, ApplicationStateInfo))
                If r Is Nothing Then Return False
                Me.ReferenzBelPosId = r.GetInt32("ReferenzBelPosID")
                ' A NULL column leaves the current ReferenzBelPosStId in place; it is not reset to
                ' 0.
                If Not r.IsDBNull("ReferenzBelPosStID") Then Me.ReferenzBelPosStId = r.GetInt32("ReferenzBelPosStID")
                Charge = MdeBeleg.Text(r, "Charge")
                Menge = r.GetDecimal("Menge")
            End Using
            Return True
        End Function
        Public Property Delete As Boolean

    End Class

End Namespace
