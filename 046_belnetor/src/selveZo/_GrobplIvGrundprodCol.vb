' Declares a COM collection interface over GrobplIvGrundprod items. Items are read by Integer
' index through the default Item member, whose DispId 0 makes it the COM default value. The
' collection also has Add, Remove, Clear, Count and enumeration. Beyond that it offers a
' recalculation call, a Dirty flag and a nested collection of type GrobplIvGrundprodApCol.
Imports System.Runtime.InteropServices

Namespace selveZo
    '''<summary>
    '''Exposes the belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.selveZo.GrobplIvGrundprodCol interface.
    '''</summary>
    <ComImport>
    <Guid("B45F7F4A-64A6-49DD-A45E-45C234C73761")>
    Public Interface _GrobplIvGrundprodCol
        Inherits System.Collections.IEnumerable

        '''<summary>
        '''Exposes the Item property.
        '''</summary>
        <DispId(0)>
        Default ReadOnly Property Item(<[In]> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> GrobplIvGrundprod

        '''<summary>
        '''Exposes the Add method.
        '''</summary>
        <DispId(1610809347)>
        Sub Add(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oItem As GrobplIvGrundprod)

        '''<summary>
        '''Exposes the Remove method.
        '''</summary>
        <DispId(1610809348)>
        Sub Remove(<[In]> ByVal lIndex As Integer)

        '''<summary>
        '''Exposes the Clear method.
        '''</summary>
        <DispId(1610809349)>
        Sub Clear()

        ''' <summary>
        ''' The index base that Item and Remove expect is not stated by the interface.
        ''' </summary>
        <DispId(1745027074)>
        ReadOnly Property Count As Integer

        ''' <summary>
        ''' DispId -4 marks the COM enumerator member. The custom marshaler wraps the returned
        ''' IEnumVARIANT as an IEnumerator so that For Each works. Shadows hides the inherited
        ''' IEnumerable.GetEnumerator.
        ''' </summary>
        <DispId(-4)>
        Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator

        ''' <summary>
        ''' The arguments have the same types as the intervall property and the settable
        ''' BestandWochenanfang property on the item interface. The Decimal crosses COM as CURRENCY.
        ''' </summary>
        <DispId(1610809350)>
        Sub RecalcBestandIntervallanfang(<[In]> ByVal intervall As DateTime, <[In], MarshalAs(UnmanagedType.Currency)> ByVal BestandWochenanfang As Decimal)

        <DispId(1745027073)>
        ReadOnly Property Dirty As Boolean

        <DispId(1745027072)>
        ReadOnly Property Arbeitsplatze As <MarshalAs(UnmanagedType.Interface)> GrobplIvGrundprodApCol

    End Interface
End Namespace
