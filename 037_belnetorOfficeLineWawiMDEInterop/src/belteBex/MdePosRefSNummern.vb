' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePosRefSNummern.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePosRefSNummern
    End Interface

    Public Interface __MdePosRefSNummern
    End Interface

    ''' <summary>
    ''' No AddWithKey is declared, so a caller cannot choose the key that oItemByKey looks up. Item
    ''' is not Default, and Remove works by index.
    ''' </summary>
    Public Interface MdePosRefSNummern
        Inherits _MdePosRefSNummern
        Inherits System.Collections.IEnumerable
        Sub Add(mdePosRefSn As belteBex.MdePositionRefSn)
        ReadOnly Property Item(Index As Integer) As belteBex.MdePositionRefSn
        ReadOnly Property Count As Integer
        Function oItemByKey(key As String) As belteBex.MdePositionRefSn
        Sub Remove(index As Integer)
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
