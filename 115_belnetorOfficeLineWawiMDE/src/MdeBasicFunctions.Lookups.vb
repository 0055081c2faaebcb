' Helpers of the MDE engine: pallet licence, ERP document and stock movement kinds, feedback type codes, files, column sizes,
' existing MDE target documents and the transaction of the host connection.
Imports System.Data.SqlClient
Imports System.IO
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBasicFunctions

        Public Shared Function HatPalettenLizenz(man As Mandant, silentValidation As Boolean) As Boolean
            Return LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_PALETTEN, Nothing, silentValidation, Nothing)
        End Function

        Private Shared Function Belegart(man As Mandant, tabelle As String, belegkennzeichen As String) As Object
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Bezeichnung FROM " & tabelle & " WHERE Mandant = @Mandant AND Kennzeichen = @Kz")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Kz", GetType(String), belegkennzeichen)
            Return cmd.ExecuteScalar()
        End Function

        ''' <summary>True when the ERP purchase document kind exists.</summary>
        Public Function AbfBelegartEK(man As Mandant, belegkennzeichen As String) As Boolean
            Return Belegart(man, "KHKEKBelegarten", belegkennzeichen) IsNot Nothing
        End Function

        ''' <summary>True when the ERP sales document kind exists.</summary>
        Public Function AbfBelegartVK(man As Mandant, belegkennzeichen As String) As Boolean
            Return Belegart(man, "KHKVKBelegarten", belegkennzeichen) IsNot Nothing
        End Function

        ''' <summary>Name of the ERP document kind, sales first, then purchase; "" when unknown.</summary>
        Public Function AbfBelegartBezeichnung(man As Mandant, belegkennzeichen As String) As String
            Dim bez = If(Belegart(man, "KHKVKBelegarten", belegkennzeichen), Belegart(man, "KHKEKBelegarten", belegkennzeichen))
            Return If(bez Is Nothing OrElse IsDBNull(bez), "", CStr(bez))
        End Function

        ''' <summary>True when the ERP stock movement kind exists.</summary>
        Public Function OLLagerbewegungsart(man As Mandant, kennzeichen As String) As Boolean
            Return Belegart(man, "KHKLagerbewegungsarten", kennzeichen) IsNot Nothing
        End Function

        ''' <summary>Code of a production feedback type: the enum member's name without PPS_RUECK_TYP_ (AP, AR, FF, ...).</summary>
        Public Shared Function PPSRueckmeldungstypKennzeichen(lTyp As MdeEnum.PPS_RUECK_TYPEN) As String
            Return lTyp.ToString().Replace("PPS_RUECK_TYP_", "")
        End Function

        Public Shared Function glPPSRueckmeldungsTyp(kennzeichen As String) As MdeEnum.PPS_RUECK_TYPEN
            Return CType([Enum].Parse(GetType(MdeEnum.PPS_RUECK_TYPEN), "PPS_RUECK_TYP_" & kennzeichen.Trim(), True), MdeEnum.PPS_RUECK_TYPEN)
        End Function

        Public Shared Function FileCopy(man As Mandant, filename As String, destination As String) As Boolean
            File.Copy(filename, destination, True)
            Return True
        End Function

        Public Sub FileDelete(man As Mandant, filename As String)
            If File.Exists(filename) Then File.Delete(filename)
        End Sub

        ''' <summary>
        ''' True when the value is longer than the text column holds; fehlerString then tells it, and raiseErr
        ''' throws it instead.
        ''' </summary>
        Public Shared Function OverFieldSize(man As Mandant, table As String, field As String, value As String, ByRef fehlerString As String, raiseErr As Boolean) As Boolean
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT CHARACTER_MAXIMUM_LENGTH FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @Tabelle AND COLUMN_NAME = @Feld")
            cmd.AppendInParameter("Tabelle", GetType(String), table)
            cmd.AppendInParameter("Feld", GetType(String), field)
            Dim laenge = cmd.ExecuteScalar()
            If laenge Is Nothing OrElse IsDBNull(laenge) OrElse CInt(laenge) < 0 OrElse If(value, "").Length <= CInt(laenge) Then Return False
            fehlerString = table & "." & field & ": '" & value & "' ist länger als " & CInt(laenge) & " Zeichen"
            If raiseErr Then Throw New OfficeLineException(fehlerString)
            Return True
        End Function

        ''' <summary>An MDE target document for the referenced ERP document (open only unless bStatusAll; a collective one with bSammelbeleg).</summary>
        Public Shared Function MdeSollbelegExist(oMan As Mandant, lReferenzBelId As Integer, sReferenzTyp As String, bSammelbeleg As Boolean, bStatusAll As Boolean, sMdeBelegArt As String, sFilterClause As String) As Boolean
            Return SollExist(oMan, "SELECT COUNT(*) FROM abaMdeBelege b WHERE b.Mandant = @Mandant AND b.IstSollBeleg <> 0 AND b.ReferenzBelID = @Ref AND b.ReferenzTyp = @Typ" & If(bSammelbeleg, " AND b.IstSammelbeleg <> 0", ""),
                             lReferenzBelId, sReferenzTyp, bStatusAll, sMdeBelegArt, sFilterClause)
        End Function

        ''' <summary>An MDE target document line for the referenced ERP document line (open only unless bStatusAll).</summary>
        Public Shared Function MdeSollbelegPosExist(oMan As Mandant, lReferenzBelPosId As Integer, lReferenzBelPosStId As Integer, sReferenzTyp As String, bStatusAll As Boolean, sMdeBelegArt As String, sFilterClause As String) As Boolean
            Return SollExist(oMan, "SELECT COUNT(*) FROM abaMdeBelegePositionenReferenz r JOIN abaMdeBelege b ON b.Mandant = r.Mandant AND b.MachineID = r.MachineID AND b.SessionID = r.SessionID AND b.MdeBelID = r.MdeBelID" &
                             " WHERE b.Mandant = @Mandant AND b.IstSollBeleg <> 0 AND r.ReferenzBelPosID = @Ref AND r.ReferenzTyp = @Typ AND ISNULL(r.ReferenzBelPosStID, 0) = @St",
                             lReferenzBelPosId, sReferenzTyp, bStatusAll, sMdeBelegArt, sFilterClause, lReferenzBelPosStId)
        End Function

        Private Shared Function SollExist(man As Mandant, sql As String, referenz As Integer, typ As String, statusAll As Boolean, mdeBelegArt As String, filterClause As String, Optional stId As Integer = 0) As Boolean
            If Not statusAll Then sql &= " AND b.IstVerarbeitet = 0"
            If Not String.IsNullOrEmpty(mdeBelegArt) Then sql &= " AND b.MdeBelegKennzeichen = @Art"
            If Not String.IsNullOrEmpty(filterClause) Then sql &= " AND (" & filterClause & ")"
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Ref", GetType(Integer), referenz)
            cmd.AppendInParameter("Typ", GetType(String), If(typ, ""))
            cmd.AppendInParameter("Art", GetType(String), If(mdeBelegArt, ""))
            cmd.AppendInParameter("St", GetType(Integer), stId)
            Return CInt(cmd.ExecuteScalar()) > 0
        End Function

        ''' <summary>Commits the open transaction of the host connection; on failure it is rolled back and reported.</summary>
        Public Shared Function TryCommitTrans(man As Mandant, errors As ApplicationStateInfo) As Boolean
            Dim con = man.MainDevice.GenericConnection
            Try
                con.CommitTransaction()
                Return True
            Catch ex As Exception
                If con.Transaction IsNot Nothing Then con.RollbackTransaction()
                errors.AppendError(50, ex.Message)
                Return False
            End Try
        End Function

    End Class

End Namespace
