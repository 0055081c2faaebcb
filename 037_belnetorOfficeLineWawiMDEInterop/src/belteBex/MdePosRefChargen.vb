' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePosRefChargen.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePosRefChargen
    End Interface

    Public Interface __MdePosRefChargen
    End Interface

    ''' <summary>
    ''' No AddWithKey is declared, so a caller cannot choose the key that oItemByKey looks up. Item
    ''' is not Default, and Remove works by index.
    ''' </summary>
    Public Interface MdePosRefChargen
        Inherits _MdePosRefChargen
        Inherits System.Collections.IEnumerable
        Sub Add(mdePosRefCh As belteBex.MdePositionRefCh)
        ReadOnly Property Item(Index As Integer) As belteBex.MdePositionRefCh
        ReadOnly Property Count As Integer
        Function oItemByKey(key As String) As belteBex.MdePositionRefCh
        Sub Remove(index As Integer)
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
