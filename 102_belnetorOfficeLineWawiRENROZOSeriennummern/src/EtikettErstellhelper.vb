' Labels for a production order: for each piece of the quantity a new serial number of the order's
' article, its label queued, and a finish report of the piece carrying the serial number, saved.
Imports belnetor.Shared.FromSage
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.LagerEngine

Namespace belnetor.OfficeLine.Wawi.RENROZO.Seriennummern

    ''' <summary>
    ''' Execute works on the state the constructor sets up; a failed load is recorded in Errors and
    ''' makes Execute do nothing.
    ''' </summary>
    Public Class EtikettErstellhelper

        Private ReadOnly _mandant As Mandant

        Public Sub New(man As Mandant, faBelId As Integer, mitUnterbaugruppen As Boolean)
            _mandant = man
            Me.MitUnterbaugruppen = mitUnterbaugruppen
            FaBeleg = New Beleg(man)
            If FaBeleg.Load(faBelId) Then
                ' This is the remaining quantity and is never negative: 10 ordered and 3.5
                ' reported give 6.5, and more reported than ordered gives 0.
                Menge = Math.Max(0D, FaBeleg.Menge - FaBeleg.Istmenge)
            Else
                Errors.AppendError(1, "Fertigungsauftrag " & faBelId & " nicht vorhanden")
            End If
        End Sub

        Public ReadOnly Property Errors As New ApplicationStateInfo
        Public ReadOnly Property FaBeleg As Beleg
        Public Property Menge As Decimal
        Public Property MitUnterbaugruppen As Boolean
        Public ReadOnly Property Rueckmeldungen As New List(Of Rueckmeldung)
        Public ReadOnly Property SeriennummernDestination As New SeriennummernEintragCollection
        ''' <summary>The GS1 element strings (01) GTIN (21) serial of the new serial numbers, comma separated; empty without an EAN.</summary>
        Public Property SgtinDestination As String = ""

        ''' <summary>One serial number per piece (stock unit), in whole pieces.</summary>
        Public ReadOnly Property MengeBasis As Decimal
            Get
                ' 6.5 gives 6 serial numbers; the fraction gets none.
                Return Math.Floor(Menge)
            End Get
        End Property

        Public Sub Execute()
            ' Stops on errors from the constructor or from an earlier run.
            If Errors.Count > 0 Then Return
            ' ISNULL around MAX turns a variant without an EAN into an empty string, and then no
            ' SGTINs are built.
            Dim ean = CStr(SqlSn.Command(_mandant, "SELECT ISNULL(MAX(EANNummer), '') FROM KHKArtikelVarianten WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp", "Art", FaBeleg.Artikelnummer, "Ausp", FaBeleg.AuspraegungID).ExecuteScalar())
            Dim sgtins As New List(Of String)
            ' With zero pieces the loop is skipped and SgtinDestination becomes empty.
            For i = 1 To CInt(MengeBasis)
                Dim item As New SeriennummernItem With {.Artikelnummer = FaBeleg.Artikelnummer, .AuspraegungID = FaBeleg.AuspraegungID, .FaBelID = FaBeleg.BelegHandle}
                ' When a creation fails, the serial numbers and reports made so far stay, and
                ' SgtinDestination is not written.
                If SeriennummernFunctions.CreateSeriennummer(_mandant, item, False, Errors, True) Is Nothing Then Return
                SeriennummernDestination.Add(New SeriennummernEintrag With {.Seriennummer = item.Seriennummer})
                ' Padding to 14 digits makes a GTIN-14 from an EAN-13: 4012345678901 becomes
                ' (01)04012345678901, followed by (21) and the serial number.
                If ean <> "" Then sgtins.Add("(01)" & ean.PadLeft(14, "0"c) & "(21)" & item.Seriennummer)
                ' Each piece gets its own finish report of quantity 1, with one stock line
                ' carrying that serial number, so a failed save stops only at the current piece.
                Dim rm As New Rueckmeldung(_mandant) With {.RueckmeldungTyp = RueckmeldungType.RUM_Fertigmeldung, .FaBelID = FaBeleg.BelegHandle, .Artikelnummer = FaBeleg.Artikelnummer, .AuspraegungId = FaBeleg.AuspraegungID, .Menge = 1D}
                Dim pos As New LagerPosition With {.Lagerkennung = FaBeleg.Lagerkennung, .Menge = 1D, .MengeBasis = 1D}
                pos.Seriennummern.Add(New SeriennummernEintrag With {.Seriennummer = item.Seriennummer})
                rm.LagerPositionen.Add(pos)
                If Not rm.Save() Then
                    rm.Errors.CopyTo(Errors)
                    Return
                End If
                Rueckmeldungen.Add(rm)
            Next
            SgtinDestination = String.Join(",", sgtins)
        End Sub

    End Class

    Public Class SeriennummernDataProvider

        ''' <summary>The serial numbers of the material line's article reserved for its production order.</summary>
        Public Shared Function GetSollSeriennummern(man As Mandant, position As BelegPosition) As List(Of SeriennummernItem)
            ' Returns only the active serial numbers reserved for the line's order (its parent
            ' document) that belong to the line's own article and variant, ordered by serial
            ' number.
            Return SeriennummernItem.Lesen(man, "FaBelID = @Fa AND Artikelnummer = @Art AND AuspraegungID = @Ausp AND Aktiv <> 0 ORDER BY Seriennummer", "Fa", position.Parent.BelegHandle, "Art", position.Artikelnummer, "Ausp", position.AuspraegungID)
        End Function

    End Class

End Namespace
