' Exposes the quantity-conversion helper to COM clients through the selveZo MengenUmrechnung
' interface. Every method and property forwards to the one helper instance held in _realObject and
' returns its answer. The wrapper adds no conversion logic of its own. The only exception is the
' two factor properties, which pass the helper's value through CDec. The helper is either created
' by the parameterless constructor or supplied by the caller, and GetRealObject hands it back, so
' COM and .NET code can work on the same helper.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

''' <summary>
''' The ProgId and Guid are what registered COM clients use to find this class, so changing either
''' breaks clients that are already registered. ClassInterfaceType.None exposes only the implemented
''' selveZo interface, and ComDefaultInterface makes _MengenUmrechnung the default.
''' </summary>
<System.Runtime.InteropServices.ProgId("selveZo.MengenUmrechnung")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._MengenUmrechnung))> _
<System.Runtime.InteropServices.Guid("13e5e6b2-51c6-4260-b39d-a7e3379a97fb")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class MengenUmrechnung
    Implements selveZo.MengenUmrechnung

#Region "Fields"
    ''' <summary>
    ''' Single target of all delegation. If it holds Nothing, every member below fails on first use.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper.MengenUmrechnung
#End Region

#Region "Constructor"
    ''' <summary>
    ''' COM activation by ProgId needs a public parameterless constructor. This one gives the
    ''' wrapper a newly created helper in its initial state.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper.MengenUmrechnung
    End Sub
    ''' <summary>
    ''' Wraps a helper prepared elsewhere. The argument is stored without any check, so a missing
    ''' helper only surfaces when a member is called.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper.MengenUmrechnung)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Returns the wrapped helper, so .NET code can reach members that the COM interface does not
    ''' expose.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Helper.MengenUmrechnung
        Return _realObject
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Like every conversion method here, it passes its argument unchanged and returns the helper's
    ''' result, so rounding and errors come from the helper.
    ''' </summary>
    Public Function BasismengeToGrobplanMenge(ByVal menge As Decimal) _
        As Decimal Implements selveZo.MengenUmrechnung.BasismengeToGrobplanMenge
        Return _realObject.BasismengeToGrobplanMenge(menge)
    End Function

    Public Function LagermengeToGrobplanMenge(ByVal menge As Decimal) _
         As Decimal Implements selveZo.MengenUmrechnung.LagermengeToGrobplanMenge
        Return _realObject.LagermengeToGrobplanMenge(menge)
    End Function

    Public Function LagermengeToGrobplanAnzahlPaletten(ByVal menge As Decimal) _
        As Decimal Implements selveZo.MengenUmrechnung.LagermengeToGrobplanAnzahlPaletten
        Return _realObject.LagermengeToGrobplanAnzahlPaletten(menge)
    End Function

    Public Function GrobplanmengeToLagerMenge(ByVal menge As Decimal) _
         As Decimal Implements selveZo.MengenUmrechnung.GrobplanmengeToLagerMenge
        Return _realObject.GrobplanmengeToLagerMenge(menge)
    End Function

    Public Function GrobplanAnzahlPalettenToLagermenge(ByVal anzahlPal As Decimal) _
         As Decimal Implements selveZo.MengenUmrechnung.GrobplanAnzahlPalettenToLagermenge
        Return _realObject.GrobplanAnzahlPalettenToLagermenge(anzahlPal)
    End Function

    ''' <summary>
    ''' The Mengenart value is handed through as is, so the helper alone decides how each enum value
    ''' (for example Lager = 3) selects the unit.
    ''' </summary>
    Public Function GetMengeBasis(ByVal menge As Decimal, ByVal Mengenart As selveZo.GrobplanMengenart) _
        As Decimal Implements selveZo.MengenUmrechnung.GetMengeBasis
        Return _realObject.GetMengeBasis(menge, Mengenart)
    End Function

    ''' <summary>
    ''' Takes a base-unit quantity, where GetMengeBasis produces one. The helper's result for the
    ''' given Mengenart is returned unchanged.
    ''' </summary>
    Public Function GetMenge(ByVal mengeBasis As Decimal, ByVal Mengenart As selveZo.GrobplanMengenart) _
        As Decimal Implements selveZo.MengenUmrechnung.GetMenge
        Return _realObject.GetMenge(mengeBasis, Mengenart)
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property Artikelnummer() As String _
         Implements selveZo.MengenUmrechnung.Artikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property AuspraegungId() As Integer _
         Implements selveZo.MengenUmrechnung.AuspraegungId
        Get
            Return _realObject.AuspraegungId
        End Get
    End Property

    Public ReadOnly Property Basismengeneinheit() As String _
         Implements selveZo.MengenUmrechnung.Basismengeneinheit
        Get
            Return _realObject.Basismengeneinheit
        End Get
    End Property

    Public ReadOnly Property Lagermengeneinheit() As String _
         Implements selveZo.MengenUmrechnung.Lagermengeneinheit
        Get
            Return _realObject.Lagermengeneinheit
        End Get
    End Property

    Public ReadOnly Property Verkaufsmengeneinheit() As String _
         Implements selveZo.MengenUmrechnung.Verkaufsmengeneinheit
        Get
            Return _realObject.Verkaufsmengeneinheit
        End Get
    End Property

    Public ReadOnly Property Verpackungsmengeneinheit() As String _
         Implements selveZo.MengenUmrechnung.Verpackungsmengeneinheit
        Get
            Return _realObject.Verpackungsmengeneinheit
        End Get
    End Property

    Public ReadOnly Property GrobplanMengenart() As selveZo.GrobplanMengenart _
         Implements selveZo.MengenUmrechnung.GrobplanMengenart
        Get
            Return _realObject.GrobplanMengenart
        End Get
    End Property

    Public ReadOnly Property GrobplanMengeneinheit() As String _
         Implements selveZo.MengenUmrechnung.GrobplanMengeneinheit
        Get
            Return _realObject.GrobplanMengeneinheit
        End Get
    End Property

    Public ReadOnly Property UmrechnungsfaktorGrobplan() As Decimal _
         Implements selveZo.MengenUmrechnung.UmrechnungsfaktorGrobplan
        Get
            ' CDec turns the helper's factor into the Decimal the interface requires. A value
            ' outside Decimal's range raises an OverflowException here rather than in the helper.
            Return CDec(_realObject.UmrechnungsfaktorGrobplan)
        End Get
    End Property

    Public ReadOnly Property UmrechnungsfaktorLmeGrobplan() As Decimal _
         Implements selveZo.MengenUmrechnung.UmrechnungsfaktorLmeGrobplan
        Get
            ' Converted the same way as UmrechnungsfaktorGrobplan, with the same overflow
            ' behaviour.
            Return CDec(_realObject.UmrechnungsfaktorLmeGrobplan)
        End Get
    End Property

    Public ReadOnly Property GewichtLagermenge() As Decimal _
         Implements selveZo.MengenUmrechnung.GewichtLagermenge
        Get
            ' Unlike the two factors above, this value and MengeProPalette are returned without
            ' conversion.
            Return _realObject.GewichtLagermenge
        End Get
    End Property

    Public ReadOnly Property MengeProPalette() As Decimal _
         Implements selveZo.MengenUmrechnung.MengeProPalette
        Get
            Return _realObject.MengeProPalette
        End Get
    End Property
#End Region

End Class
End Namespace
