' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: the plain values of a per-pallet production feedback.
Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

    Partial Public Class PalettenRueckmeldung
        ''' <summary>
        ''' Set by bSave to the item's id as text, so it stays empty until the item has been saved
        ''' once.
        ''' </summary>
        Public Property CollectionKey As String = ""
        ''' <summary>
        ''' Set by bSetArtikel to True whenever it finds the article and gets a nonzero
        ''' AuspraegungId.
        ''' </summary>
        Public Property HatVarianten As Boolean
        Public Property lFaBelId As Integer
        Public Property lFaBelPosId As Integer
        Public Property lPalettenRueckmeldungID As Integer
        Public Property sLagermengeneinheit As String = ""
        Public Property Kurzbezeichnung As String = ""
        Public Property AuspraegungId As Integer
        ''' <summary>
        ''' Filled only by RefreshReservierung, as cReserviertUrsprung plus
        ''' cReserviertAndereProdAuftraege.
        ''' </summary>
        Public Property cReserviert As Decimal
        ''' <summary>
        ''' cLagerbestand minus cReserviert; it can go negative when more is reserved than is in
        ''' stock.
        ''' </summary>
        Public Property cVerfuegbar As Decimal
        Public Property EtikettenJobId As Integer
        Public Property cReserviertAndereProdAuftraege As Decimal
        Public Property cReserviertUrsprung As Decimal
    End Class

End Namespace
