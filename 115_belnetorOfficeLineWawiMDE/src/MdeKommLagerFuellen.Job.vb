' Refill of the picking store: the demand of the open MDE target documents of the source types (per article)
' less the stock on the picking bin is proposed from the bin holding most of the article, and written as MDE
' target documents of the refill type (split over the devices) for the handhelds to carry out.
Imports System.Data.SqlClient
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeKommLagerFuellen

        Public Property Mandant As Mandant
        Public Property ConnectionId As Integer
        Private _vorschlag As New List(Of SollPosition)

        ''' <summary>Returns the licence answer of the host (the stand-in refuses).</summary>
        Public Function Initialize(oMan As Mandant, connectionId As Integer, oMsg As Sagede.OfficeLine.Wawi.Basic.Message, errors As ApplicationStateInfo) As Boolean
            Mandant = oMan
            Me.ConnectionId = connectionId
            Message = oMsg
            Me.Errors = If(errors, New ApplicationStateInfo())
            MdeProtokoll = New MdeProtokoll()
            MdeProtokoll.Initialize(oMan)
            MdeSollBelege = New MdeBelege()
            AnzahlGeraete = 1
            _Lizenz = LicenseProvider.ValidateLicense(oMan, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, True, Me.Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it Prepare and Execute refuse with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        ''' <summary>The refill type must exist, source types be given and a picking bin be known.</summary>
        Public Function Validate() As Boolean
            MdeBelegartBez = MdeBelegarten.MdeBelegartBezeichnung(Mandant, MdeBelegart)
            If MdeBelegartBez Is Nothing Then Errors.AppendError(30, "MDE-Belegart " & MdeBelegart & " nicht gefunden")
            If String.IsNullOrEmpty(MdeQuellbelegarten) Then Errors.AppendError(31, "Keine MDE-Quellbelegarten")
            If ZielLagerplatzId = 0 AndAlso Not ArtikelMitPickplatz Then Errors.AppendError(32, "Kein Ziellagerplatz")
            Return MdeBelegartBez IsNot Nothing AndAlso Not String.IsNullOrEmpty(MdeQuellbelegarten) AndAlso (ZielLagerplatzId <> 0 OrElse ArtikelMitPickplatz)
        End Function

        ''' <summary>
        ''' Open demand per article: base quantities of the open target documents of the source types (with any of the
        ''' picking/production/sales flags set, only of source types of a chosen kind).
        ''' </summary>
        Private Function Bedarf() As List(Of SollPosition)
            Dim con = Mandant.MainDevice.GenericConnection
            Dim arten = MdeQuellbelegarten.Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(a) a.Trim()).ToList()
            Dim sql = "SELECT p.Artikelnummer, p.AuspraegungID, SUM(p.MengeBasis) AS Bedarf FROM abaMdeBelegePositionen p JOIN abaMdeBelege b ON b.Mandant = p.Mandant AND b.MachineID = p.MachineID AND b.SessionID = p.SessionID AND b.MdeBelID = p.MdeBelID" &
                " WHERE b.Mandant = @Mandant AND b.IstSollBeleg <> 0 AND b.IstVerarbeitet = 0 AND b.MdeBelegKennzeichen IN (" & String.Join(", ", arten.Select(Function(a, i) "@Q" & i)) & ")"
            If MdeQuellbelegeFilternZiellager Then sql &= " AND p.LagerplatzID = @Ziel"
            Dim art As New List(Of String)
            If KomSollbelege Then art.Add("a.IstKommissionierung <> 0")
            If PpsSollbelege Then art.Add("a.IstPPS <> 0")
            If VerkaufSollbelege Then art.Add("a.IstVKBeleg <> 0")
            If art.Count > 0 Then sql &= " AND EXISTS (SELECT * FROM abaMDEBelegarten a WHERE a.Kennzeichen = b.MdeBelegKennzeichen AND (" & String.Join(" OR ", art) & "))"
            Using cmd As New SqlCommand(sql & " GROUP BY p.Artikelnummer, p.AuspraegungID ORDER BY p.Artikelnummer", con.Connection, con.Transaction)
                cmd.Parameters.AddWithValue("@Mandant", Mandant.Id)
                cmd.Parameters.AddWithValue("@Ziel", ZielLagerplatzId)
                For i = 0 To arten.Count - 1
                    cmd.Parameters.AddWithValue("@Q" & i, arten(i))
                Next
                Dim result As New List(Of SollPosition)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        result.Add(New SollPosition With {.Artikelnummer = CStr(r("Artikelnummer")), .AuspraegungID = CInt(r("AuspraegungID")), .Menge = CDec(r("Bedarf"))})
                    End While
                End Using
                Return result
            End Using
        End Function

        Public Sub Prepare()
            If MdeBuildBase.Lizenziert(Lizenz, Errors) Then VorschlagBerechnen()
        End Sub

        ''' <summary>Computes the refill proposal; GetStatusText tells its size.</summary>
        Public Sub VorschlagBerechnen()
            _vorschlag = New List(Of SollPosition)
            For Each p In Bedarf()
                p.ZielLagerplatzID = If(ArtikelMitPickplatz, MdeBasicFunctions.GetArtikelPickPlatzID(Mandant, p.Artikelnummer), ZielLagerplatzId)
                If p.ZielLagerplatzID = 0 Then Continue For
                p.Menge -= MdeSollbelegSchreiber.Bestand(Mandant, p.Artikelnummer, p.AuspraegungID, p.ZielLagerplatzID)
                If p.Menge <= 0 Then Continue For
                Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT TOP 1 PlatzID, Bestand FROM KHKLagerplatzbestaende WHERE Mandant = @Mandant AND Artikelnummer = @Artikel AND AuspraegungID = @Auspraegung AND PlatzID <> @Ziel AND Bestand > 0 ORDER BY Bestand DESC")
                cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                cmd.AppendInParameter("Artikel", GetType(String), p.Artikelnummer)
                cmd.AppendInParameter("Auspraegung", GetType(Integer), p.AuspraegungID)
                cmd.AppendInParameter("Ziel", GetType(Integer), p.ZielLagerplatzID)
                Dim vorrat = 0D
                Using r = cmd.ExecuteReader()
                    If r.Read() Then
                        p.LagerplatzID = r.GetInt32("PlatzID")
                        vorrat = r.GetDecimal("Bestand")
                    End If
                End Using
                If LagerbestandQuellagerPruefen Then p.Menge = Math.Min(p.Menge, vorrat)
                If p.Menge > 0 Then _vorschlag.Add(p)
            Next
        End Sub

        Public Function GetStatusText() As String
            Return _vorschlag.Count & " Artikel, Menge " & _vorschlag.Sum(Function(p) p.Menge).ToString("0.####") & " auffüllen"
        End Function

        Public Sub Execute()
            If MdeBuildBase.Lizenziert(Lizenz, Errors) Then SollbelegeSchreiben()
        End Sub

        ''' <summary>Writes the proposal as target documents of the refill type, one per device, positions dealt round.</summary>
        Public Sub SollbelegeSchreiben()
            If SollbelegeLoeschen Then MdeSollbelegSchreiber.OffeneLoeschen(Mandant, MdeBelegart)
            Dim anzahl = Math.Max(1, Math.Min(CInt(AnzahlGeraete), _vorschlag.Count))
            For g = 0 To anzahl - 1
                Dim teil = _vorschlag.Where(Function(p, i) i Mod anzahl = g).ToList()
                If teil.Count = 0 Then Continue For
                For Each p In teil
                    If MdeSollbelegLagerposMode = MdeEnum.MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE.MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_ZIEL Then p.LagerplatzID = p.ZielLagerplatzID
                Next
                MdeSollbelegSchreiber.Schreiben(Mandant, ConnectionId, MdeBelegart, Lagerbewegungsart, Ziellagerplatz, ZielLagerplatzId, teil, MdeProtokoll, MdeSollBelege)
            Next
            MdeProtokoll.Save()
            _vorschlag = New List(Of SollPosition)
        End Sub

        Public Sub Dispose()
            _vorschlag = Nothing
        End Sub

    End Class

End Namespace
