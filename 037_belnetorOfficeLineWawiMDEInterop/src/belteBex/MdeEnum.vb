' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeEnum.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeEnum
    End Interface

    Public Interface __MdeEnum
    End Interface

    Public Interface MdeEnum
        Inherits _MdeEnum
    End Interface

End Namespace
