' Device files into the MDE tables: the file the handheld app 051 queues while offline (DML\<Db>\<MachineID>.dat,
' one SQL statement per line as Base64 of its UTF-8 text) is run statement by statement in one transaction.
Imports System.IO
Imports System.Text

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBasicFunctions

        ''' <summary>Asks the host's licence first (the stand-in refuses), then reads the file.</summary>
        Public Shared Function ReadMdeFileInTable(man As Sagede.OfficeLine.Engine.Mandant, sessionID As Integer, mdeBelegArt As String, filename As String, addIn As Object, errors As Sagede.OfficeLine.Shared.ApplicationStateInfo) As Boolean
            If Not LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, addIn, True, errors) Then Return False
            Return DateiEinlesen(man, filename, errors)
        End Function

        ''' <summary>False (and nothing written) when the file is missing or a statement fails.</summary>
        Public Shared Function DateiEinlesen(man As Sagede.OfficeLine.Engine.Mandant, filename As String, errors As Sagede.OfficeLine.Shared.ApplicationStateInfo) As Boolean
            If Not File.Exists(filename) Then
                errors.AppendError(20, "MDE-Datei " & filename & " nicht gefunden")
                Return False
            End If
            Dim con = man.MainDevice.GenericConnection
            con.BeginTransaction()
            Try
                For Each zeile In File.ReadAllLines(filename, Encoding.UTF8)
                    If zeile.Trim() = "" Then Continue For
                    con.ExecuteNonQuery(Encoding.UTF8.GetString(Convert.FromBase64String(zeile)))
                Next
                con.CommitTransaction()
                Return True
            Catch ex As Exception
                con.RollbackTransaction()
                errors.AppendError(21, "MDE-Datei " & filename & ": " & ex.Message)
                Return False
            End Try
        End Function

    End Class

End Namespace
