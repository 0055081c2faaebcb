' The own type library abaIShared90 (shared definitions): how labels are printed, as a plain .NET enum (one copy: 029, 037 and the engine 115 take this one).
Namespace Global.abaIShared90

    Public Enum DruckModusBerichte
        DruckModusKeiner = 0
        DruckModusSofort = 1
        DruckModusSammeldruck = 2
    End Enum

End Namespace
