' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePositionStuecklisten.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePositionStuecklisten
    End Interface

    Public Interface __MdePositionStuecklisten
    End Interface

    ''' <summary>
    ''' Holds MdeBelegPosition entries, the type that MdePositionReferenz.oParent returns. Item is
    ''' not Default, so access goes through .Item(i). Remove takes an index, so entries stored with
    ''' AddWithKey are removed by their position.
    ''' </summary>
    Public Interface MdePositionStuecklisten
        Inherits _MdePositionStuecklisten
        Inherits System.Collections.IEnumerable
        Sub Add(oMdePos As belteBex.MdeBelegPosition)
        Sub AddWithKey(oMdePos As belteBex.MdeBelegPosition, sKey As String)
        ReadOnly Property Item(Index As Integer) As belteBex.MdeBelegPosition
        ReadOnly Property Count As Integer
        Function oItemByKey(sKey As String) As belteBex.MdeBelegPosition
        Sub Remove(lIndex As Integer)
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
