' Basic functions of the serial-number engine: input serial numbers (Wareneinsatz), document kinds with the
' serial number dialog, release state, and the combined article/variant/serial number key.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.RENROZO.Seriennummern

    ''' <summary>
    ''' Links an output serial number (Artikelnummer, AuspraegungID, Seriennummer) with an input
    ''' serial number given by the We fields, plus a date and remarks.
    ''' </summary>
    Public Class WareneinsatzSeriennummer
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungID As Integer
        Public Property Seriennummer As String = ""
        Public Property WeArtikelnummer As String = ""
        Public Property WeAuspraegungID As Integer
        Public Property WeSeriennummer As String = ""
        Public Property Bemerkungen As String = ""
        Public Property Datum As Date
    End Class

    Public Class BasicFunctions

        ''' <summary>
        ''' Separates article, variant and serial number in the combined key.
        ''' </summary>
        Private Const TRENNER As Char = "|"c

        ''' <summary>
        ''' Matches on all six article, variant and serial fields, so one input serial may be linked
        ''' to several outputs and the other way round. Datum and Bemerkungen are not compared.
        ''' </summary>
        Public Shared Function SeriennummernWareneinsatzVorhanden(man As Mandant, art As String, ausp As Integer, sn As String, weArt As String, weAusp As Integer, weSn As String) As Boolean
            Return CInt(SqlSn.Command(man, "SELECT COUNT(*) FROM abaSeriennummernWareneinsatz WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp AND Seriennummer = @SN AND WeArtikelnummer = @WeArt AND WeAuspraegungID = @WeAusp AND WeSeriennummer = @WeSN",
                                      "Art", art, "Ausp", ausp, "SN", sn, "WeArt", weArt, "WeAusp", weAusp, "WeSN", weSn).ExecuteScalar()) > 0
        End Function

        ''' <summary>
        ''' Only packs the arguments into a new object; nothing is read or written.
        ''' </summary>
        Public Shared Function BuildWareneinsatzSeriennummerObject(man As Mandant, art As String, ausp As Integer, sn As String, weArt As String, weAusp As Integer, weSn As String, bemerkungen As String, datum As Date) As WareneinsatzSeriennummer
            Return New WareneinsatzSeriennummer With {.Artikelnummer = art, .AuspraegungID = ausp, .Seriennummer = sn, .WeArtikelnummer = weArt, .WeAuspraegungID = weAusp, .WeSeriennummer = weSn, .Bemerkungen = bemerkungen, .Datum = datum}
        End Function

        ''' <summary>Notes the input serial number once; False when it is noted already.</summary>
        Public Shared Function InsertWareneinsatzSeriennummer(man As Mandant, we As WareneinsatzSeriennummer) As Boolean
            ' The check uses the same six fields that are inserted, so repeating a pair returns
            ' False and inserts nothing, whatever its date or remarks.
            If SeriennummernWareneinsatzVorhanden(man, we.Artikelnummer, we.AuspraegungID, we.Seriennummer, we.WeArtikelnummer, we.WeAuspraegungID, we.WeSeriennummer) Then Return False
            SqlSn.Command(man, "INSERT INTO abaSeriennummernWareneinsatz (Mandant, Artikelnummer, AuspraegungID, Seriennummer, WeArtikelnummer, WeAuspraegungID, WeSeriennummer, Datum, Bemerkungen) VALUES (@Mandant, @Art, @Ausp, @SN, @WeArt, @WeAusp, @WeSN, @Datum, @Bem)",
                          "Art", we.Artikelnummer, "Ausp", we.AuspraegungID, "SN", we.Seriennummer, "WeArt", we.WeArtikelnummer, "WeAusp", we.WeAuspraegungID, "WeSN", we.WeSeriennummer, "Datum", we.Datum, "Bem", we.Bemerkungen).ExecuteNonQuery()
            Return True
        End Function

        ''' <summary>
        ''' Erfassungsart is passed as Short, and values outside its range throw OverflowException
        ''' in CShort.
        ''' </summary>
        Public Shared Function BelegartMitSeriennummernDialog(man As Mandant, kennzeichen As String, erfassungsart As Integer) As Boolean
            Return CInt(SqlSn.Command(man, "SELECT COUNT(*) FROM abaSeriennummernBelegarten WHERE Mandant = @Mandant AND Kennzeichen = @Kz AND Erfassungsart = @Art", "Kz", kennzeichen, "Art", CShort(erfassungsart)).ExecuteScalar()) > 0
        End Function

        ''' <summary>The release state of the serial number; open when it is not kept.</summary>
        Public Shared Function GetFreigabeStatusSeriennummer(man As Mandant, art As String, ausp As Integer, sn As String) As Integer
            Dim item = SeriennummernItem.Lesen(man, "Artikelnummer = @Art AND AuspraegungID = @Ausp AND Seriennummer = @SN", "Art", art, "Ausp", ausp, "SN", sn).FirstOrDefault()
            ' A serial number that is not found gives 0.
            Return If(item Is Nothing, 0, item.FreigabeStatus)
        End Function

        ''' <summary>"Article|Variant|Serial number" into its parts (an older key without the variant gives variant 0).</summary>
        Public Shared Sub ArtSeriennummer2ArtikelSeriennummer(artSeriennummer As String, ByRef artikel As String, ByRef auspraegungId As Integer, ByRef seriennummer As String)
            ' The key is first filled up with variant 0 and then split into at most three parts,
            ' so a serial number that contains | stays whole; e.g. "A100|SN-1" becomes
            ' "A100|0|SN-1" and gives A100, 0 and SN-1. Val reads only the leading digits of the
            ' variant, so a non-numeric variant gives 0.
            Dim teile = ArtSeriennummerFillUpAuspraegungId(artSeriennummer, 0).Split({TRENNER}, 3)
            artikel = teile(0)
            auspraegungId = CInt(Val(teile(1)))
            seriennummer = teile(2)
        End Sub

        Public Shared Function ArtikelSeriennummer2ArtSeriennummer(artikel As String, auspraegungId As Integer, seriennummer As String) As String
            ' Builds keys such as "A100|7|SN-1", which ArtSeriennummer2ArtikelSeriennummer splits
            ' back as long as the article contains no |.
            Return artikel & TRENNER & auspraegungId & TRENNER & seriennummer
        End Function

        ''' <summary>An older key "Article|Serial number" gets the variant; a full key stays as it is.</summary>
        Public Shared Function ArtSeriennummerFillUpAuspraegungId(artSeriennummerOld As String, auspraegungId As Integer) As String
            Dim teile = artSeriennummerOld.Split(TRENNER)
            ' Three or more parts count as a full key and are returned unchanged.
            If teile.Length >= 3 Then Return artSeriennummerOld
            If teile.Length = 2 Then Return ArtikelSeriennummer2ArtSeriennummer(teile(0), auspraegungId, teile(1))
            ' Without any separator the whole string is the article and the serial number is
            ' empty; e.g. "A100" with variant 5 becomes "A100|5|".
            Return ArtikelSeriennummer2ArtSeriennummer(artSeriennummerOld, auspraegungId, "")
        End Function

    End Class

End Namespace
