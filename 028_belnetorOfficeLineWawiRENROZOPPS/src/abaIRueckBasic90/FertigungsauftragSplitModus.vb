' The own type library abaIRueckBasic90 (feedback basics): how a production order is split, as a plain .NET enum.
Namespace Global.abaIRueckBasic90

    Public Enum FertigungsauftragSplitModus
        ''' <summary>The factor is the number of orders of equal size.</summary>
        abaSplitModusAnzahl = 0
        ''' <summary>The factor is the quantity of each new order.</summary>
        abaSplitModusMenge = 1
    End Enum

End Namespace
