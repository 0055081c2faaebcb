' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelege.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeBelege
    End Interface

    Public Interface __MdeBelege
    End Interface

    Public Interface MdeBelege
        Inherits _MdeBelege
        Inherits System.Collections.IEnumerable
        Sub Add(mdeBeleg As belteBex.MdeBeleg)
        Sub Remove(index As Integer)
        Function Count() As Integer
        ReadOnly Property Item(Index As Integer) As belteBex.MdeBeleg
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
