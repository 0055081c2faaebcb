Imports System.Runtime.InteropServices

Namespace selveZo
    '''<summary>
    '''Exposes the belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.selveZo.GrobplIvGrundprodApCol interface.
    '''</summary>
    <ComImport>
    <Guid("00107437-3FA3-4EE8-B24D-FCFDF7715A7A")>
    Public Interface _GrobplIvGrundprodApCol
        Inherits System.Collections.IEnumerable

        '''<summary>
        '''Exposes the Item property.
        '''</summary>
        <DispId(0)>
        Default ReadOnly Property Item(<[In]> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> GrobplIvGrundprodAp

        '''<summary>
        '''Exposes the Add method.
        '''</summary>
        <DispId(1610809345)>
        Sub Add(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oItem As GrobplIvGrundprodAp)

        '''<summary>
        '''Exposes the Remove method.
        '''</summary>
        <DispId(1610809346)>
        Sub Remove(<[In]> ByVal lIndex As Integer)

        '''<summary>
        '''Exposes the RemoveByItem method.
        '''</summary>
        <DispId(1610809347)>
        Sub RemoveByItem(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oItem As GrobplIvGrundprodAp)

        '''<summary>
        '''Exposes the Clear method.
        '''</summary>
        <DispId(1610809348)>
        Sub Clear()

        '''<summary>
        '''Exposes the CopyTo method.
        '''</summary>
        <DispId(1610809349)>
        Sub CopyTo(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oGrobplIvGrundprodApCol As GrobplIvGrundprodApCol, <[In], MarshalAs(UnmanagedType.Interface)> ByVal oParent As GrobplIvGrundprod)

        '''<summary>
        '''Exposes the Count property.
        '''</summary>
        <DispId(1745027072)>
        ReadOnly Property Count As Integer

        ''' <summary>
        ''' DispId -4 is the standard enumerator id. The custom marshaler wraps the returned
        ''' IEnumVARIANT as an IEnumerator, which is what lets For Each walk the items. Shadows
        ''' hides the GetEnumerator inherited from IEnumerable, so this marshaled version is the one
        ''' called. Dropping either the id or the marshaler breaks enumeration of the collection.
        ''' </summary>
        <DispId(-4)>
        Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator

    End Interface
End Namespace
