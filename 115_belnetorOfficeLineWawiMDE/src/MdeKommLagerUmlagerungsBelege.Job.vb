' Transfer documents: the stock on the bins of the source area (KHKLagerplaetze.Lagerkennung) is proposed for
' transfer to the first bin of the target area; with MitDispoEinkauf only as much as the purchase MRP batch
' (KHKDispoStapel) needs up to the demand date, less what the target area already holds. Written as one MDE
' target document for the handhelds.
Imports System.Data.SqlClient
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeKommLagerUmlagerungsBelege

        Public Property Mandant As Mandant
        Public Property ConnectionId As Integer
        Private _vorschlag As New List(Of SollPosition)
        Private _zielPlatz As Integer

        ''' <summary>Returns the licence answer of the host (the stand-in refuses).</summary>
        Public Function Initialize(oMan As Mandant, connectionId As Integer, oMsg As Sagede.OfficeLine.Wawi.Basic.Message, errors As ApplicationStateInfo) As Boolean
            Mandant = oMan
            Me.ConnectionId = connectionId
            Message = oMsg
            Me.Errors = If(errors, New ApplicationStateInfo())
            MdeProtokoll = New MdeProtokoll()
            MdeProtokoll.Initialize(oMan)
            MdeSollBelege = New MdeBelege()
            Bedarfstermin = Date.Today
            _Lizenz = LicenseProvider.ValidateLicense(oMan, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, True, Me.Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it Prepare and Execute refuse with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        Private Function Abfrage(sql As String) As SqlCommand
            Dim con = Mandant.MainDevice.GenericConnection
            Dim cmd As New SqlCommand(sql, con.Connection, con.Transaction)
            cmd.Parameters.AddWithValue("@Mandant", Mandant.Id)
            cmd.Parameters.AddWithValue("@Quelle", If(Quellbereich, ""))
            cmd.Parameters.AddWithValue("@Ziel", If(Zielbereich, ""))
            cmd.Parameters.AddWithValue("@Termin", Bedarfstermin)
            Return cmd
        End Function

        ''' <summary>The MDE document type must exist and the target area hold a bin.</summary>
        Public Function Validate() As Boolean
            MdeBelegartBez = MdeBelegarten.MdeBelegartBezeichnung(Mandant, MdeBelegart)
            If MdeBelegartBez Is Nothing Then Errors.AppendError(40, "MDE-Belegart " & MdeBelegart & " nicht gefunden")
            Using cmd = Abfrage("SELECT MIN(PlatzID) FROM KHKLagerplaetze WHERE Mandant = @Mandant AND Lagerkennung = @Ziel")
                Dim platz = cmd.ExecuteScalar()
                _zielPlatz = If(platz Is Nothing OrElse IsDBNull(platz), 0, CInt(platz))
            End Using
            If _zielPlatz = 0 Then Errors.AppendError(41, "Zielbereich " & Zielbereich & " hat keinen Lagerplatz")
            Return MdeBelegartBez IsNot Nothing AndAlso _zielPlatz <> 0
        End Function

        Private Function Mengen(sql As String) As Dictionary(Of String, Decimal)
            Dim result As New Dictionary(Of String, Decimal)
            Using cmd = Abfrage(sql), r = cmd.ExecuteReader()
                While r.Read()
                    result(CStr(r(0)) & "|" & CInt(r(1))) = CDec(r(2))
                End While
            End Using
            Return result
        End Function

        Public Sub Prepare()
            If MdeBuildBase.Lizenziert(Lizenz, Errors) Then VorschlagBerechnen()
        End Sub

        ''' <summary>Computes the transfer proposal per source bin; GetStatusText tells its size.</summary>
        Public Sub VorschlagBerechnen()
            _vorschlag = New List(Of SollPosition)
            Dim offen As Dictionary(Of String, Decimal) = Nothing
            If MitDispoEinkauf Then
                offen = Mengen("SELECT Artikelnummer, AuspraegungID, SUM(MengeBasis) FROM KHKDispoStapel WHERE Mandant = @Mandant AND Bedarfstermin <= @Termin GROUP BY Artikelnummer, AuspraegungID")
                Dim imZiel = Mengen("SELECT b.Artikelnummer, b.AuspraegungID, SUM(b.Bestand) FROM KHKLagerplatzbestaende b JOIN KHKLagerplaetze l ON l.Mandant = b.Mandant AND l.PlatzID = b.PlatzID WHERE b.Mandant = @Mandant AND l.Lagerkennung = @Ziel GROUP BY b.Artikelnummer, b.AuspraegungID")
                For Each k In offen.Keys.ToList()
                    If imZiel.ContainsKey(k) Then offen(k) -= imZiel(k)
                Next
            End If
            Using cmd = Abfrage("SELECT b.Artikelnummer, b.AuspraegungID, b.PlatzID, b.Bestand FROM KHKLagerplatzbestaende b JOIN KHKLagerplaetze l ON l.Mandant = b.Mandant AND l.PlatzID = b.PlatzID WHERE b.Mandant = @Mandant AND l.Lagerkennung = @Quelle AND b.Bestand > 0 ORDER BY b.Artikelnummer, b.Bestand DESC"), r = cmd.ExecuteReader()
                While r.Read()
                    Dim p As New SollPosition With {.Artikelnummer = CStr(r("Artikelnummer")), .AuspraegungID = CInt(r("AuspraegungID")), .LagerplatzID = CInt(r("PlatzID")), .Menge = CDec(r("Bestand")), .ZielLagerplatzID = _zielPlatz}
                    If offen IsNot Nothing Then
                        Dim k = p.Artikelnummer & "|" & p.AuspraegungID
                        p.Menge = Math.Min(p.Menge, If(offen.ContainsKey(k), offen(k), 0D))
                        If p.Menge <= 0 Then Continue While
                        offen(k) -= p.Menge
                    End If
                    _vorschlag.Add(p)
                End While
            End Using
        End Sub

        Public Function GetStatusText() As String
            Return _vorschlag.Count & " Positionen, Menge " & _vorschlag.Sum(Function(p) p.Menge).ToString("0.####") & " umlagern"
        End Function

        Public Sub Execute()
            If MdeBuildBase.Lizenziert(Lizenz, Errors) Then SollbelegeSchreiben()
        End Sub

        ''' <summary>Writes the proposal as one MDE target document (nothing when the proposal is empty).</summary>
        Public Sub SollbelegeSchreiben()
            If _vorschlag.Count = 0 Then Return
            MdeSollbelegSchreiber.Schreiben(Mandant, ConnectionId, MdeBelegart, Lagerbewegungsart, Quellbereich & " > " & Zielbereich, _zielPlatz, _vorschlag, MdeProtokoll, MdeSollBelege)
            MdeProtokoll.Save()
            _vorschlag = New List(Of SollPosition)
        End Sub

        Public Sub Dispose()
            _vorschlag = Nothing
        End Sub

    End Class

End Namespace
