Namespace belnetor.Sage100.Wawi.Chargenkosten.Helper

    ''' <summary>
    ''' What RecalcKostenPps recomputes: batch costs of purchase documents (limits on date, number, year, kind) and/or
    ''' of production orders (limits on order, end date; unfinished ones too on request). Unset limits do not limit.
    ''' </summary>
    Public Class RecalcOptions
        Public Property RecalcChargenkostenEinkauf As Boolean
        Public Property RecalcChargenkostenPps As Boolean
        Public Property NurChargenMitBestand As Boolean
        Public Property BelegdatumVon As Date?
        Public Property BelegdatumBis As Date?
        Public Property BelegnummerVon As Integer?
        Public Property BelegnummerBis As Integer?
        Public Property BelegjahrVon As Short?
        Public Property BelegjahrBis As Short?
        Public Property BelegartKennzeichen As String
        Public Property NichtBeendeteFertigungsauftraege As Boolean
        Public Property FertigungsauftragVon As Integer?
        Public Property FertigungsauftragBis As Integer?
        Public Property BeendetDatumVon As Date?
        Public Property BeendetDatumBis As Date?
    End Class

End Namespace
