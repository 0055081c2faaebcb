' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegResults.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeBelegResults
    End Interface

    Public Interface __MdeBelegResults
    End Interface

    Public Interface MdeBelegResults
        Inherits _MdeBelegResults
        Inherits System.Collections.IEnumerable
        Function GetEnumerator() As System.Collections.IEnumerator
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(ByVal Index As Integer) As belteBex.MdeBelegResult
    End Interface

End Namespace
