' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegResult.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeBelegResult
    End Interface

    Public Interface __MdeBelegResult
    End Interface

    Public Interface MdeBelegResult
        Inherits _MdeBelegResult
        ReadOnly Property Key As String
        ReadOnly Property Type As belteBex.MdeResultTyp
    End Interface

End Namespace
