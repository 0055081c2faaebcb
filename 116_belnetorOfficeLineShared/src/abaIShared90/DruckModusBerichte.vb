' The own type library abaIShared90 (shared definitions): how labels are printed, as a plain .NET enum (029 holds the same COM type in its own assembly; 037 and its engine take this one).
Namespace Global.abaIShared90

    Public Enum DruckModusBerichte
        DruckModusKeiner = 0
        DruckModusSofort = 1
        DruckModusSammeldruck = 2
    End Enum

End Namespace
