' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeFrachtzettelHelper.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeFrachtzettelHelper
    End Interface

    Public Interface __MdeFrachtzettelHelper
    End Interface

    Public Interface MdeFrachtzettelHelper
        Inherits _MdeFrachtzettelHelper
    End Interface

End Namespace
