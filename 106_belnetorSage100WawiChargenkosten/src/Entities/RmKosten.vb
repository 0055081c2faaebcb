Imports belnetor.Shared.FromSage

Namespace belnetor.Sage100.Wawi.Chargenkosten.Entities

    ''' <summary>Kind of a production feedback; Keine for a purchased batch.</summary>
    Public Enum nRueckmeldungsTyp
        Keine = 0
        Fertigmeldung = RueckmeldungType.RUM_Fertigmeldung
        Materialentnahme = RueckmeldungType.RUM_Materialentnahme
    End Enum

    ''' <summary>
    ''' The costs of a feedback or of a batch: of a production order (BelId the order; its finished article and batch,
    ''' quantity, hours and the orders whose batches it used, SubAuftrage) or of a purchased batch (BelId the document).
    ''' </summary>
    Public Class RmKosten
        Inherits KostenBaseItem

        Public Property BelId As Integer
        Public Property RueckmeldungTyp As nRueckmeldungsTyp
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungId As Integer
        Public Property Charge As String = ""
        Public Property Lieferant As String = ""
        Public Property Menge As Decimal
        Public Property AnzahlStunden As Decimal
        Public Property MinDatumStart As Date
        Public Property IstApkostenBetriebGes As Decimal
        Public Property IstLokostenBetriebGes As Decimal
        Public Property IstGesamtpreis As Decimal
        Public ReadOnly Property SubAuftrage As New Dictionary(Of Integer, RmKosten)
    End Class

End Namespace
