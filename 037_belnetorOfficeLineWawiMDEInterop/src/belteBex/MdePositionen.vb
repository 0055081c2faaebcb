' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePositionen.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePositionen
    End Interface

    Public Interface __MdePositionen
    End Interface

    ''' <summary>
    ''' _MdePositionen is empty, so the members declared here are the whole contract. Inheriting
    ''' IEnumerable lets .NET code walk the positions with For Each through GetEnumerator.
    ''' </summary>
    Public Interface MdePositionen
        Inherits _MdePositionen
        Inherits System.Collections.IEnumerable
        Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionen
        Sub Add(ByVal mdePos As belteBex.MdeBelegPosition)
        Sub AddWithKey(ByVal mdePos As belteBex.MdeBelegPosition, ByVal key As String)
        ''' <summary>
        ''' Positions are reached by Integer index through Item and Remove, or by String key through
        ''' oItemByKey. AddWithKey is the only add that takes a key.
        ''' </summary>
        ReadOnly Property Item(ByVal Index As Integer) As belteBex.MdeBelegPosition
        ReadOnly Property Count() As Integer
        Function oItemByKey(ByVal key As String) As belteBex.MdeBelegPosition
        Sub Remove(ByVal index As Integer)
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
