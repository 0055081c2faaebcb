''' <summary>
''' abaPalette calls SetKunde/SetLieferant on PalettenDataProvider, which inside this namespace is
''' this COM class; they hand on to the engine's data provider.
''' </summary>
Partial Public Class PalettenDataProvider

    Friend Shared Function SetKunde(ByVal man As Sagede.OfficeLine.Engine.Mandant, ByVal palette As Palette, ByVal kto As String) As Boolean
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.SetKunde(man, palette, kto)
    End Function

    Friend Shared Function SetLieferant(ByVal man As Sagede.OfficeLine.Engine.Mandant, ByVal palette As Palette, ByVal kto As String) As Boolean
        Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenDataProvider.SetLieferant(man, palette, kto)
    End Function

End Class
