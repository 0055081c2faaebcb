' Shared steps of the build engines (picking, stock, production feedback, stock-take, pallets): MDE
' columns the loaded document does not carry, the licence and the checks before a build, the protocol entry and
' marking the MDE document processed.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Public NotInheritable Class MdeBuildBase

        Private Shared Function Wert(man As Mandant, sql As String, Optional pos As MdeBelegPosition = Nothing, Optional beleg As MdeBeleg = Nothing) As Object
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            If beleg Is Nothing AndAlso pos IsNot Nothing Then beleg = pos.Parent
            If beleg IsNot Nothing Then
                cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
                cmd.AppendInParameter("MachineID", GetType(String), beleg.MachineID)
                cmd.AppendInParameter("SessionID", GetType(Integer), beleg.SessionId)
                cmd.AppendInParameter("MdeBelID", GetType(Long), beleg.MdeBelID)
            End If
            If pos IsNot Nothing Then cmd.AppendInParameter("MdeBelPosID", GetType(Integer), pos.MdeBelPosId)
            Dim v = cmd.ExecuteScalar()
            Return If(v Is Nothing OrElse IsDBNull(v), Nothing, v)
        End Function

        Private Const Schluessel As String = " WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID"

        ''' <summary>A column of the MDE document's head row (abaMdeBelege), 0 when not set.</summary>
        Public Shared Function KopfWert(man As Mandant, beleg As MdeBeleg, spalte As String) As Integer
            Dim v = Wert(man, "SELECT " & spalte & " FROM abaMdeBelege" & Schluessel, beleg:=beleg)
            Return If(v Is Nothing, 0, CInt(v))
        End Function

        ''' <summary>A column of the MDE position's row (abaMdeBelegePositionen), 0 when not set.</summary>
        Public Shared Function PositionsWert(man As Mandant, pos As MdeBelegPosition, spalte As String) As Integer
            Dim v = Wert(man, "SELECT " & spalte & " FROM abaMdeBelegePositionen" & Schluessel & " AND MdeBelPosID = @MdeBelPosID", pos)
            Return If(v Is Nothing, 0, CInt(v))
        End Function

        ''' <summary>The licence answer an engine's Initialize kept; without it a build step refuses with the licence error.</summary>
        Public Shared Function Lizenziert(lizenz As Boolean, errors As ApplicationStateInfo) As Boolean
            If Not lizenz Then errors?.AppendError(1, LicenseProvider.GetSecurityAppName(MdeEnum.SECURITY_APPS.SECURITY_APP_MDE) & ": keine Lizenz")
            Return lizenz
        End Function

        ''' <summary>True when the MDE document has positions and is not yet processed.</summary>
        Public Shared Function Vorbereiten(mdeBeleg As MdeBeleg, errors As ApplicationStateInfo) As Boolean
            If mdeBeleg.IstVerarbeitet Then
                errors.AppendError(3, "MDE-Beleg " & mdeBeleg.MdeBelID & " ist bereits verarbeitet")
                Return False
            End If
            If mdeBeleg.MdePositionen.Count = 0 Then
                errors.AppendError(4, "MDE-Beleg " & mdeBeleg.MdeBelID & " hat keine Positionen")
                Return False
            End If
            Return True
        End Function

        ''' <summary>Protocol entry for what was built, and the MDE document marked processed.</summary>
        Public Shared Sub Abschliessen(mdeBeleg As MdeBeleg, protokoll As MdeProtokoll, belegID As Integer, belegnummer As String, anzahl As Integer)
            protokoll.Add(New MdeProtokollItem With {.Key = CStr(belegID), .Parent = protokoll,
                .lProtokollTyp = MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_BELEG, .BelegID = belegID, .Belegnummer = belegnummer,
                .Belegjahr = mdeBeleg.Belegjahr, .Belegdatum = mdeBeleg.Belegdatum, .Belegkennzeichen = mdeBeleg.Belegkennzeichen,
                .Anzahl1 = anzahl, .MdeBelegID = mdeBeleg.MdeBelID, .MdeSessionId = mdeBeleg.SessionId, .MdeMachineID = mdeBeleg.MachineID,
                .MdeBelegKennzeichen = mdeBeleg.MdeBelegKennzeichen})
            mdeBeleg.IstVerarbeitet = True
            mdeBeleg.Save(MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, False)
        End Sub

        ''' <summary>The errors of a build as an error entry of the protocol for the MDE document.</summary>
        Public Shared Sub FehlerProtokollieren(mdeBeleg As MdeBeleg, errors As ApplicationStateInfo, protokoll As MdeProtokoll)
            If errors Is Nothing OrElse errors.Count = 0 Then Return
            protokoll.Add(New MdeProtokollItem With {.Key = "F" & mdeBeleg.MdeBelID, .Parent = protokoll, .lProtokollTyp = MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER,
                .FehlerText = errors.GetDescriptionSummary(), .Belegjahr = mdeBeleg.Belegjahr, .Belegdatum = mdeBeleg.Belegdatum, .Belegkennzeichen = mdeBeleg.Belegkennzeichen,
                .MdeBelegID = mdeBeleg.MdeBelID, .MdeSessionId = mdeBeleg.SessionId, .MdeMachineID = mdeBeleg.MachineID, .MdeBelegKennzeichen = mdeBeleg.MdeBelegKennzeichen})
        End Sub

    End Class

End Namespace
