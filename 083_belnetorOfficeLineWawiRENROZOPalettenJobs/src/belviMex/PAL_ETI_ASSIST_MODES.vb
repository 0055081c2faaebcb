' The belviMex type library's enum of label job set-up modes, as a plain .NET enum. It stands here
' because the label job engine keeps the mode in this type (the facade 030 sees it from here).
Namespace belviMex

    Public Enum PAL_ETI_ASSIST_MODES
        PAL_ETI_ASSIST_MODE_ARTIKEL = 0
        PAL_ETI_ASSIST_MODE_BELEG = 1
        PAL_ETI_ASSIST_MODE_FA = 2
        PAL_ETI_ASSIST_MODE_LAGER = 3
    End Enum

End Namespace
