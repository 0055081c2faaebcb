' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeRueckMeldung, one production feedback of the
' handhelds (abaMdeRueckMeldungen).
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeRueckMeldung

        ''' <summary>
        ''' Plain auto-properties with no checks: each value is Nothing, 0, False or Date.MinValue
        ''' until a caller assigns it.
        ''' </summary>
        Public Property MachineID As String
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelId As Integer
        Public Property MdeRueckMeldungID As Integer
        Public Property FARueckmeldungID As Integer
        Public Property ArbeitsplatzNummer As String
        Public Property RowGuid As String
        Public Property RueckmeldungNummer As String
        Public Property Status As Short
        Public Property Statusbearbeiter As String
        Public Property Statusdatum As Date
        Public Property MdeErfasserStart As String
        Public Property MdeErfasserEnde As String
        Public Property MdeFehler As String
        Public Property MdeWarnungen As String
        ''' <summary>
        ''' Errors holds the host's ApplicationStateInfo object itself and starts as Nothing, so it
        ''' has to be assigned before messages can be added to it.
        ''' </summary>
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property AenderungsNummer As Integer
        Public Property Typ As Short
        Public Property TypString As String
        ''' <summary>
        ''' PosType is typed Object, so any value fits and reads of its members are late-bound.
        ''' </summary>
        Public Property PosType As Object
        Public Property IstRuesten As Boolean
        Public Property Mitarbeiternummer As String
        Public Property DatumZeitStart As Date
        Public Property DatumZeitEnde As Date
        Public Property PauseBeginn As Date
        Public Property PauseEnde As Date
        ''' <summary>
        ''' Menge and MengeGut are separate Decimal values, and nothing here ties one to the other.
        ''' </summary>
        Public Property Menge As Decimal
        Public Property MengeGut As Decimal
        Public Property IstEnde As Boolean
        Public Property Stillstandnummer As String

    End Class

End Namespace
