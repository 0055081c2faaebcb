' Declares the planning enums shared across the selveZo COM interfaces. Their numeric values are
' part of the type library.
Imports System.Runtime
Imports System.Runtime.InteropServices

Namespace selveZo

<Guid("1C2ACB2D-CA4C-42CD-B5AB-55134C3800A0")> _
<TypeIdentifier("32f3ff7f-f9c3-4a80-a8e0-a89601e95347", "selveZo.GrobplanIntervallDauer")> _
Public Enum GrobplanIntervallDauer
    Kalenderwochen
    Arbeitstage
End Enum

<Guid("2C6E8053-B6EF-4A6B-9B47-B8AB18AB6C15")> _
<TypeIdentifier("32f3ff7f-f9c3-4a80-a8e0-a89601e95347", "selveZo.GrobplanMengenart")> _
Public Enum GrobplanMengenart
    ''' <summary>
    ''' Implicit numbering gives Basis 0, Handel 1, Verpackung 2 and Lager 3.
    ''' </summary>
    Basis
    Handel
    Verpackung
    Lager
    GewichtKilogramm = 11
    ''' <summary>
    ''' Follows GewichtKilogramm = 11 implicitly, so GewichtTonnen is 12.
    ''' </summary>
    GewichtTonnen
End Enum

End Namespace
