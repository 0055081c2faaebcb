' The own type library abaIRueckBasic90 (feedback basics): the applications whose licence is asked, as a plain .NET enum.
Namespace Global.abaIRueckBasic90

    Public Enum SECURITY_APPS
        SECURITY_APP_PALETTENVERWALTUNG = 0
        SECURITY_APP_CHARGENVERWALTUNG = 1
        SECURITY_APP_SERIENNUMMERNVERWALTUNG = 2
        SECURITY_APP_PALETTENETIKETTIERUNG = 3
    End Enum

End Namespace
