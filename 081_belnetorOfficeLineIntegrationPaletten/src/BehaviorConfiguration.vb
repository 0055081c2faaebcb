' Own package belnetor.OfficeLine.Integration.Paletten: how pallets behave for one kind of event
' (document type, stock movement, feedback kind): stock effect, checks and what may change.
Namespace belnetor.OfficeLine.Integration.Paletten

    Public Class BehaviorConfiguration
        Public Property EventType As belnetor.OfficeLine.Integration.TrackingEventType
        Public Property Kennzeichen As String = ""
        Public Property GesperrtePalettenZulaessig As Boolean
        Public Property OnlineKommisionierungModus As Integer
        Public Property IstMengePalettenAenderbar As Boolean
        Public Property IstPalettenLagerplatzAktualisieren As Boolean
        Public Property IstVerteiltePalettenZusammenfassen As Boolean
        ''' <summary>Stock effect: 0 none, 1 receipt, -1 issue, 2 transfer.</summary>
        Public Property LagerWirkung As Integer
        Public Property NichtVorhandenePalettenZulaessig As Boolean
        Public Property PaletteNegativeMengeZulassig As Boolean
        ''' <summary>Stock check: 0 none, 1 warning, 2 error.</summary>
        Public Property PalettePruefBestand As Integer
        Public Property Split As Boolean
    End Class

End Namespace
