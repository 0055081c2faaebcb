' Makes the data provider's two capacity-based production quantity suggestions callable from COM.
' Each method passes its string arguments through the interop string helper and unwraps the COM
' Mandant to its underlying object. It then forwards to a Shared method on the data provider type.
' Because those methods are Shared, the provider instance this class wraps takes no part in either
' call.
Imports System.Runtime.InteropServices
Imports OLSysIInterop90
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop
    ''' <summary> Interface for <see cref="Grobplan.DataAccess.GrobplanDataProvider">GrobplanDataProvider</see>-Class. </summary>
    <ProgId("selveZo.GrobplDProvider")>
    <ComDefaultInterface(GetType(_GrobplDProvider))>
    <Guid("bf267f97-56f9-48d0-b05a-4ce74f3999aa")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanDProvider
        Implements GrobplDProvider

        ''' <summary>
        ''' Handed out by GetRealObject so other wrappers can unwrap this one; the two provider
        ''' methods below never read it.
        ''' </summary>
        Private _realObject As Grobplan.DataAccess.GrobplanDataProvider

        Public Sub New()
            _realObject = New Grobplan.DataAccess.GrobplanDataProvider
        End Sub

        Public Sub New(realObject As Grobplan.DataAccess.GrobplanDataProvider)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Grobplan.DataAccess.GrobplanDataProvider
            Return _realObject
        End Function

#Region "_GrobplDProvider Member"
        Function ProduktionsmengeVorschlagFreieKapazitaet(man As OLSysIInterop90.Mandant, arbeitsplatz As String, intervall As Date, intervallDauer As GrobplanIntervallDauer) As GrobplAp Implements _GrobplDProvider.ProduktionsmengeVorschlagFreieKapazitaet
            Sagede.Core.Tools.COMInteropHelper.HandleString(arbeitsplatz)
            ' The Mandant argument must be the interop Mandant wrapper type, otherwise DirectCast
            ' throws InvalidCastException before the provider is called. The result is wrapped in
            ' a new GrobplanAp on every call.
            Return New GrobplanAp(Grobplan.DataAccess.GrobplanDataProvider.ProduktionsmengeVorschlagFreieKapazitaet(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, arbeitsplatz, intervall, intervallDauer))
        End Function

        Function ProduktionsmengeVorschlagFreieKapazitaetArtikel(man As OLSysIInterop90.Mandant, arbeitsplatz As String, artikelnummer As String, auspraegungId As Integer, freiKapazitaet As Decimal, calcMengeToGrobplanME As Boolean) As Decimal Implements _GrobplDProvider.ProduktionsmengeVorschlagFreieKapazitaetArtikel
            Sagede.Core.Tools.COMInteropHelper.HandleString(arbeitsplatz)
            Sagede.Core.Tools.COMInteropHelper.HandleString(artikelnummer)
            ' This uses the same Shared method name as above, but the overload that takes an
            ' article number, auspraegungId and free capacity. Its Decimal result is returned as
            ' is, without a wrapper.
            Return Grobplan.DataAccess.GrobplanDataProvider.ProduktionsmengeVorschlagFreieKapazitaet(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, arbeitsplatz, artikelnummer, auspraegungId, freiKapazitaet, calcMengeToGrobplanME)
        End Function

#End Region
    End Class
End Namespace
