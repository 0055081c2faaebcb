' Stand-in for the ERP host SDK's price functions (Sagede.OfficeLine.Wawi.Basic.Preise). The host's
' price rules are not had here: prices are read from the plain table HostPreise
' (stubs/Sagede/Sql/Tables/HostPreise.sql), one row per company, side ('VK' sales, 'EK' purchase), article and
' variant, for one account (customer/supplier) or for all (Konto NULL); the account's own row wins.
' An article without a row leaves the results unchanged.
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine

Namespace Sagede.OfficeLine.Wawi.Basic

    Public NotInheritable Class Preise

        Private Shared Function ReadPrice(mandant As Mandant, bereich As String, artikelnummer As String, auspraegung As Integer, konto As String, read As Action(Of IGenericReader)) As Boolean
            Dim cmd = mandant.MainDevice.GenericConnection.CreateSqlStringCommand(
                "SELECT Konto, Preisliste, Einzelpreis, Rabattsatz, Waehrung, Rabattfaehig, Nachkommastellen, Preiseinheit FROM HostPreise" &
                " WHERE Mandant = @Mandant AND Bereich = @Bereich AND Artikelnummer = @Artikelnummer AND AuspraegungID = @AuspraegungID" &
                " AND (Konto = @Konto OR Konto IS NULL) ORDER BY Konto DESC")
            cmd.AppendInParameter("Mandant", GetType(Short), mandant.Id)
            cmd.AppendInParameter("Bereich", GetType(String), bereich)
            cmd.AppendInParameter("Artikelnummer", GetType(String), artikelnummer)
            cmd.AppendInParameter("AuspraegungID", GetType(Integer), auspraegung)
            cmd.AppendInParameter("Konto", GetType(String), konto)
            Using reader = cmd.ExecuteReader()
                If Not reader.Read() Then Return False
                read(reader)
                Return True
            End Using
        End Function

        Public Shared Sub GetVKEinzelpreis(mandant As Mandant, artikelnummer As String, auspraegung As Integer, debitornummer As String, datum As DateTime, menge As Decimal, ByRef einzelpreis As Decimal, ByRef preislisteHandle As Integer, ByRef waehrung As String, bruttopreise As Boolean, ByRef rabattfaehig As Boolean, ByRef nachkommastellen As Short)
            Dim p As Decimal = einzelpreis, h As Integer = preislisteHandle, w As String = waehrung, r As Boolean = rabattfaehig, n As Short = nachkommastellen
            ReadPrice(mandant, "VK", artikelnummer, auspraegung, debitornummer,
                      Sub(reader)
                          p = reader.GetDecimal("Einzelpreis")
                          h = reader.GetInt32("Preisliste")
                          w = reader.GetString("Waehrung")
                          r = reader.GetBoolean("Rabattfaehig")
                          n = reader.GetInt16("Nachkommastellen")
                      End Sub)
            einzelpreis = p : preislisteHandle = h : waehrung = w : rabattfaehig = r : nachkommastellen = n
        End Sub

        Public Shared Sub GetVKRabattsatz(mandant As Mandant, artikelnummer As String, auspraegung As Integer, debitornummer As String, datum As DateTime, menge As Decimal, ByRef rabattsatz As Decimal, ByRef preislisteHandle As Integer, ByRef externeAusweisung As Boolean)
            Dim r As Decimal = rabattsatz, h As Integer = preislisteHandle
            ReadPrice(mandant, "VK", artikelnummer, auspraegung, debitornummer,
                      Sub(reader)
                          r = reader.GetDecimal("Rabattsatz")
                          h = reader.GetInt32("Preisliste")
                      End Sub)
            rabattsatz = r : preislisteHandle = h
        End Sub

        Public Shared Sub GetEKEinzelpreis(mandant As Mandant, artikelnummer As String, auspraegung As Integer, kreditornummer As String, menge As Decimal, ByRef einzelpreis As Decimal, ByRef rabattsatz As Decimal, ByRef preiseinheit As Integer)
            Dim p As Decimal = einzelpreis, r As Decimal = rabattsatz, e As Integer = preiseinheit
            ReadPrice(mandant, "EK", artikelnummer, auspraegung, kreditornummer,
                      Sub(reader)
                          p = reader.GetDecimal("Einzelpreis")
                          r = reader.GetDecimal("Rabattsatz")
                          e = reader.GetInt32("Preiseinheit")
                      End Sub)
            einzelpreis = p : rabattsatz = r : preiseinheit = e
        End Sub

    End Class

End Namespace
