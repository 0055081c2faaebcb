Imports System.Runtime.InteropServices

Namespace selveZo
    '''<summary>
    '''Exposes the belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.selveZo.GrobplIvGrundprod interface.
    '''</summary>
    <ComImport>
    <Guid("BE6035B5-F264-402C-842A-16A5CFB63520")>
    Public Interface _GrobplIvGrundprod

        ''' <summary>
        ''' The interface is dual, so vtable slots follow the declaration order and must match the
        ''' type library. Each member must also keep its DispId. DateTime crosses as an OLE
        ''' Automation DATE, a double counting days. A DateTime with zero ticks converts to OLE date
        ''' zero, so an unset value comes back as that date and not as DateTime.MinValue. Compare
        ''' intervals after the round trip, not before.
        ''' </summary>
        <DispId(1745027088)>
        ReadOnly Property intervall As System.DateTime

        ''' <summary>
        ''' The enum crosses as its underlying integer. A value the COM side returns that
        ''' GrobplanIntervallDauer does not name still arrives, just without a name, so a Select
        ''' Case over it needs an Else branch.
        ''' </summary>
        <DispId(1745027087)>
        ReadOnly Property intervallDauer As GrobplanIntervallDauer

        ''' <summary>
        ''' VB Integer is 32-bit here and matches a COM long, so no narrowing happens on the way in.
        ''' </summary>
        <DispId(1745027086)>
        ReadOnly Property Kalenderwoche As Integer

        '''<summary>
        ''' Exposes the Dirty property.
        '''</summary>
        <DispId(1745027085)>
        ReadOnly Property Dirty As Boolean

        '''<summary>
        ''' Exposes the Mengeneinheit property. Implements the Get property procedure.
        '''</summary>
        <DispId(1745027084)>
        ReadOnly Property Mengeneinheit As <MarshalAs(UnmanagedType.BStr)> String

        '''<summary>
        ''' Exposes the MengeneinheitDezimalstellen property. Implements the Get property procedure.
        '''</summary>
        <DispId(1745027083)>
        ReadOnly Property MengeneinheitDezimalstellen As Short

        '''<summary>
        ''' Exposes the Grundproduktionsmenge property. Implements the Get property procedure.
        '''</summary>
        <DispId(1745027082)>
        ReadOnly Property Grundproduktionsmenge As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        ''' Exposes the BestandWochenanfang property. Implements the Get & Set property procedure.
        '''</summary>
        <DispId(1745027081)>
        Property BestandWochenanfang As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        ''' Exposes the ZugangFeinplan property. Implements the Get & Set property procedure.
        '''</summary>
        <DispId(1745027080)>
        Property ZugangFeinplan As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        ''' Exposes the Memo property. Implements the Get & Set property procedure.
        '''</summary>
        <DispId(1745027079)>
        Property Memo As <MarshalAs(UnmanagedType.BStr)> String

        '''<summary>
        ''' Exposes the Mindestbestand property. Implements the Get & Set property procedure.
        '''</summary>
        <DispId(1745027078)>
        Property Mindestbestand As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        ''' Exposes the GrundproduktionsmengeEmpfohlen property. Implements the Get property procedure.
        '''</summary>
        <DispId(1745027077)>
        ReadOnly Property GrundproduktionsmengeEmpfohlen As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        ''' Exposes the DifferenzZugangFeinplanGrundproduktionsmengeEmpfohlen property. Implements the Get property procedure.
        '''</summary>
        <DispId(1745027076)>
        ReadOnly Property DifferenzZugangFeinplanGrundproduktionsmengeEmpfohlen As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        ''' Exposes the Produktionskapazitaet property. Implements the Get property procedure.
        '''</summary>
        <DispId(1745027075)>
        ReadOnly Property Produktionskapazitaet As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        ''' Exposes the ProduktionskapazitaetVerfuegbarMenge property. Implements the Get property procedure.
        '''</summary>
        <DispId(1745027074)>
        ReadOnly Property ProduktionskapazitaetVerfuegbarMenge As <MarshalAs(UnmanagedType.Currency)> Decimal

        '''<summary>
        '''Exposes the GrobplanIvGrundproduktionApCollection collection property.
        '''</summary>
        <DispId(1745027073)>
        ReadOnly Property GrobplanIvGrundproduktionApCollection() As <MarshalAs(UnmanagedType.Interface)> GrobplIvGrundprodApCol

        '''<summary>
        '''Exposes the GrobplanIvGrundproduktionApIndustrieCollection collection property.
        '''</summary>
        <DispId(1745027072)>
        ReadOnly Property GrobplanIvGrundproduktionApIndustrieCollection() As <MarshalAs(UnmanagedType.Interface)> GrobplIvGrundprodApCol

    End Interface
End Namespace
