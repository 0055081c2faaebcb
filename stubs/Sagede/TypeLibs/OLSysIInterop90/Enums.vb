' Stand-in for the ERP host's COM type library OLSysIInterop90 (system objects): its enums.
Namespace OLSysIInterop90

    ''' <summary>Which quantity of an article line is meant: the base unit or the unit entered.</summary>
    Public Enum AbfMengenEnum
        olMengeBasis = 0
        olMengeErfassung = 1
    End Enum

End Namespace
