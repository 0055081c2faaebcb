' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePosReferenzen.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePosReferenzen
    End Interface

    Public Interface __MdePosReferenzen
    End Interface

    ''' <summary>
    ''' Item is not Default, so access goes through .Item(i). Remove takes an index, so an entry
    ''' stored with AddWithKey must be removed by its position. GetEnumerator repeats the
    ''' IEnumerable member.
    ''' </summary>
    Public Interface MdePosReferenzen
        Inherits _MdePosReferenzen
        Inherits System.Collections.IEnumerable
        Sub Add(mdePosRef As belteBex.MdePositionReferenz)
        Sub AddWithKey(mdePosRef As belteBex.MdePositionReferenz, key As String)
        ReadOnly Property Item(Index As Integer) As belteBex.MdePositionReferenz
        ReadOnly Property Count As Integer
        Function oItemByKey(key As String) As belteBex.MdePositionReferenz
        Sub Remove(index As Integer)
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
