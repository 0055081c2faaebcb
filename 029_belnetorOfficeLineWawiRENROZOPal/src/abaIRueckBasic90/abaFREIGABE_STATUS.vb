' The own type library abaIRueckBasic90 (feedback basics): the release state of a pallet or batch, as a plain .NET enum.
Namespace Global.abaIRueckBasic90

    Public Enum abaFREIGABE_STATUS
        abaFreigabeOffen = 0
        abaFreigabeFreigegeben = 1
        abaFreigabeGesperrt = 2
    End Enum

End Namespace
