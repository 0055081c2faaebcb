' Declares a COM interface, bound by its GUID, for one entry that belongs to a parent
' GrobplIvGrundprod object. Its string fields cross as BSTRs and its quantities as COM currency.
' Most members are read-only. The entry is set up through Initialize and can be changed afterwards
' only through SetArbeitsplatz and its two settable properties.
Imports System.Runtime.InteropServices

Namespace selveZo
    '''<summary>
    '''Exposes the belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.selveZo.GrobplIvGrundprodAp interface.
    '''</summary>
    <ComImport>
    <Guid("B0CCA1D9-E453-420F-947C-71CB9AD0658A")>
    Public Interface _GrobplIvGrundprodAp

        ''' <summary>
        ''' Exposes the PosType property.
        ''' </summary>
        <DispId(1745027080)>
        ReadOnly Property PosType As Integer

        ''' <summary>
        ''' The parent comes back as an interface pointer of the same type that Initialize receives.
        ''' </summary>
        <DispId(1745027079)>
        ReadOnly Property Parent As <MarshalAs(UnmanagedType.Interface)> GrobplIvGrundprod

        <DispId(1745027078)>
        ReadOnly Property arbeitsplatz As <MarshalAs(UnmanagedType.BStr)> String

        <DispId(1745027077)>
        ReadOnly Property ArbeitsplatzMatchcode As <MarshalAs(UnmanagedType.BStr)> String

        <DispId(1745027076)>
        ReadOnly Property Arbeitsgangnummer As <MarshalAs(UnmanagedType.BStr)> String

        ''' <summary>
        ''' Decimal values here cross COM as CURRENCY, which keeps four fractional digits and has a
        ''' narrower range than Decimal.
        ''' </summary>
        <DispId(1745027075)>
        ReadOnly Property Grundproduktionsmenge As <MarshalAs(UnmanagedType.Currency)> Decimal

        <DispId(1745027074)>
        ReadOnly Property Produktionskapazitaet As <MarshalAs(UnmanagedType.Currency)> Decimal

        ''' <summary>
        ''' Stueckzeit and Umrechnungsfaktor are the only properties on this interface that have
        ''' setters.
        ''' </summary>
        <DispId(1745027073)>
        Property Stueckzeit As <MarshalAs(UnmanagedType.Currency)> Decimal

        <DispId(1745027072)>
        Property Umrechnungsfaktor As <MarshalAs(UnmanagedType.Currency)> Decimal

        ''' <summary>
        ''' All three arguments are marked In, so Initialize cannot pass values back through them.
        ''' </summary>
        <DispId(1610809353)>
        Sub Initialize(<[In], MarshalAs(UnmanagedType.BStr)> ByVal arbeitsplatz As String, <[In], MarshalAs(UnmanagedType.Interface)> ByVal Parent As GrobplIvGrundprod, <[In]> ByVal loadDetails As Boolean)

        <DispId(1610809354)>
        Sub SetArbeitsplatz(<[In], MarshalAs(UnmanagedType.BStr)> ByVal arbeitsplatz As String)

    End Interface
End Namespace
