' Stand-in for the ERP host's production feedback engine: a keyed list of feedbacks and the total
' (order-level) feedback (Sagede.OfficeLine.Pps.RueckmeldungEngine).
Namespace Sagede.OfficeLine.Pps.RueckmeldungEngine

    Public Class RueckmeldungDictionary
        Inherits Dictionary(Of String, Rueckmeldung)
    End Class

    Public Class GesamtRueckmeldung
        Public Property FaBelID As Integer
        Public Property Menge As Decimal
    End Class

End Namespace
