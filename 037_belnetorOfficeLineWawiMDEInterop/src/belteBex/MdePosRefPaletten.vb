' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePosRefPaletten.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePosRefPaletten
    End Interface

    Public Interface __MdePosRefPaletten
    End Interface

    ''' <summary>
    ''' Item is not Default, so access goes through .Item(i). Remove takes an index, so an entry
    ''' stored with AddWithKey must be removed by its position. GetEnumerator repeats the
    ''' IEnumerable member.
    ''' </summary>
    Public Interface MdePosRefPaletten
        Inherits _MdePosRefPaletten
        Inherits System.Collections.IEnumerable
        Sub Add(mdePosRefPal As belteBex.MdePositionRefPal)
        Sub AddWithKey(mdePosRefPal As belteBex.MdePositionRefPal, key As String)
        ReadOnly Property Item(Index As Integer) As belteBex.MdePositionRefPal
        ReadOnly Property Count As Integer
        Function oItemByKey(key As String) As belteBex.MdePositionRefPal
        Sub Remove(index As Integer)
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
