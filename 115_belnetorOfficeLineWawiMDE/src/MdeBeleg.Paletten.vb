' MDE document: the serial numbers scanned for its positions put into the pallets the positions were scanned on.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBeleg

        ''' <summary>
        ''' The serial numbers of each position (abaMdeBelegePositionenReferenzSN) go to the pallet line it was scanned on
        ''' (abaMdeBelegePositionenReferenzPal) as the pallet engine keeps them (abaPalettenPosSerienNr), each once. A position
        ''' with serial numbers on more than one pallet is reported and left out (False). With modeProgressbar the meter
        ''' events follow the positions.
        ''' </summary>
        Public Function SeriennummernInPalettenEinfuegen(modeProgressbar As Short) As Boolean
            Dim ok = True, schritt = 0
            If modeProgressbar <> 0 Then RaiseEvent MeterInit(Me, New TaskMeterInitEventArgs("Seriennummern in Paletten", MdePositionenAll.Count))
            For Each p In MdePositionenAll
                Dim paletten = CInt(PositionCommand("SELECT COUNT(*) FROM abaMdeBelegePositionenReferenzPal" & KeyClause & " AND MdeBelPosID = @MdeBelPosID", p).ExecuteScalar())
                If paletten > 1 AndAlso CInt(PositionCommand("SELECT COUNT(*) FROM abaMdeBelegePositionenReferenzSN" & KeyClause & " AND MdeBelPosID = @MdeBelPosID", p).ExecuteScalar()) > 0 Then
                    Errors.AppendError(5, "Seriennummern der Position " & p.MdeBelPosId & " liegen auf mehreren Paletten")
                    ok = False
                ElseIf paletten = 1 Then
                    PositionCommand("INSERT INTO abaPalettenPosSerienNr (Mandant, Versandeinheit, Belegjahr, StID, Seriennummer) SELECT p.Mandant, p.Versandeinheit, p.Belegjahr, p.StID, s.Seriennummer" &
                                    " FROM abaMdeBelegePositionenReferenzSN s JOIN abaMdeBelegePositionenReferenzPal p ON p.Mandant = s.Mandant AND p.MachineID = s.MachineID AND p.SessionID = s.SessionID AND p.MdeBelID = s.MdeBelID AND p.MdeBelPosID = s.MdeBelPosID" &
                                    " WHERE s.Mandant = @Mandant AND s.MachineID = @MachineID AND s.SessionID = @SessionID AND s.MdeBelID = @MdeBelID AND s.MdeBelPosID = @MdeBelPosID AND ISNULL(s.Seriennummer, '') <> ''" &
                                    " AND NOT EXISTS (SELECT * FROM abaPalettenPosSerienNr n WHERE n.Mandant = p.Mandant AND n.Versandeinheit = p.Versandeinheit AND n.Belegjahr = p.Belegjahr AND n.StID = p.StID AND n.Seriennummer = s.Seriennummer)", p).ExecuteNonQuery()
                End If
                schritt += 1
                If modeProgressbar <> 0 Then RaiseEvent MeterUpdate(Me, New TaskMeterUpdateEventArgs(schritt))
            Next
            If modeProgressbar <> 0 Then RaiseEvent MeterRemove(Me, EventArgs.Empty)
            Return ok
        End Function

        Private Function PositionCommand(sql As String, position As MdeBelegPosition) As Sagede.OfficeLine.Data.IGenericCommand
            Dim cmd = Command(sql)
            cmd.AppendInParameter("MdeBelPosID", GetType(Integer), position.MdeBelPosId)
            Return cmd
        End Function

    End Class

End Namespace
