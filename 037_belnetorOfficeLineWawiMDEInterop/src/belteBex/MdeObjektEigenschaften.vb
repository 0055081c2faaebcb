' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeObjektEigenschaften.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeObjektEigenschaften
    End Interface

    Public Interface __MdeObjektEigenschaften
    End Interface

    ''' <summary>
    ''' Item is not marked Default, so elements are read with .Item(i) rather than by indexing the
    ''' object. Remove takes a position, not a key, so an entry added with AddWithKey is removed
    ''' through its index.
    ''' </summary>
    Public Interface MdeObjektEigenschaften
        Inherits _MdeObjektEigenschaften
        Inherits System.Collections.IEnumerable
        Sub Add(mdePosRef As belteBex.MdeObjektEigenschaft)
        Sub AddWithKey(mdePosRef As belteBex.MdeObjektEigenschaft, key As String)
        ReadOnly Property Item(Index As Integer) As belteBex.MdeObjektEigenschaft
        ReadOnly Property Count As Integer
        Function oItemByKey(key As String) As belteBex.MdeObjektEigenschaft
        Sub Remove(index As Integer)
        ''' <summary>
        ''' This redeclares IEnumerable.GetEnumerator with the same signature. An implementing class
        ''' must satisfy both, for example with one method naming both in its Implements clause.
        ''' </summary>
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface

End Namespace
