' Transport units (truck, container) the handhelds put pallets on: the pallet engine's table abaTransporteinheiten.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBasicFunctions

        Private Shared Function Transporteinheit(man As Mandant, sql As String, nte As String, Optional kennzeichen As String = "", Optional fahrer As String = "") As Sagede.OfficeLine.Data.IGenericCommand
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Nte", GetType(String), If(nte, ""))
            cmd.AppendInParameter("Kennzeichen", GetType(String), If(kennzeichen, ""))
            cmd.AppendInParameter("Fahrer", GetType(String), If(fahrer, ""))
            Return cmd
        End Function

        Public Shared Function TransporteinheitExist(man As Mandant, nte As String) As Object
            Return CInt(Transporteinheit(man, "SELECT COUNT(*) FROM abaTransporteinheiten WHERE Mandant = @Mandant AND Transporteinheit = @Nte", nte).ExecuteScalar()) > 0
        End Function

        ''' <summary>Closes the transport unit: no further pallets go onto it. False (and an error) when it is unknown.</summary>
        Public Shared Function TransporteinheitSchliessen(man As Mandant, nte As String, errors As ApplicationStateInfo) As Boolean
            If Transporteinheit(man, "UPDATE abaTransporteinheiten SET IstGeschlossen = -1 WHERE Mandant = @Mandant AND Transporteinheit = @Nte", nte).ExecuteNonQuery() > 0 Then Return True
            errors.AppendError(80, "Transporteinheit " & nte & " nicht gefunden")
            Return False
        End Function

        ''' <summary>Creates an open transport unit with its vehicle and driver. False (and an error) when it exists.</summary>
        Public Shared Function TransporteinheitErstellen(man As Mandant, nte As String, ziellagerplatzID As Integer, kennzeichen As String, fahrer As String, errors As ApplicationStateInfo) As Boolean
            If CBool(TransporteinheitExist(man, nte)) Then
                errors.AppendError(81, "Transporteinheit " & nte & " ist bereits vorhanden")
                Return False
            End If
            Transporteinheit(man, "INSERT INTO abaTransporteinheiten (Mandant, Transporteinheit, Kennzeichen, Fahrer, IstGeschlossen) VALUES (@Mandant, @Nte, @Kennzeichen, @Fahrer, 0)", nte, kennzeichen, fahrer).ExecuteNonQuery()
            Return True
        End Function

    End Class

End Namespace
