Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities

''' <summary>COM view of the costs of one batch; KostenManuell is what SetChargeKostenManuell stores.</summary>
<ProgId("abaIChargenKostenA90.IChargenKostenItem")>
<ClassInterface(ClassInterfaceType.None)>
Public Class [IChargenKostenItem]
    Implements abaIChargenKostenA90.IChargenKostenItem

    ''' <summary>
    ''' Every property reads or writes this one entity directly, so a value set here is seen by
    ''' anyone else holding the same RmKosten.
    ''' </summary>
    Private ReadOnly _realobject As RmKosten

    Public Sub New(ByVal realObject As RmKosten)
        _realobject = realObject
    End Sub

    Public ReadOnly Property GetRealObject As RmKosten
        Get
            Return _realobject
        End Get
    End Property

    Public ReadOnly Property Artikelnummer As String Implements abaIChargenKostenA90.IChargenKostenItem.Artikelnummer
        Get
            Return _realobject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property AuspraegungId As Integer Implements abaIChargenKostenA90.IChargenKostenItem.AuspraegungId
        Get
            Return _realobject.AuspraegungId
        End Get
    End Property

    Public ReadOnly Property Charge As String Implements abaIChargenKostenA90.IChargenKostenItem.Charge
        Get
            Return _realobject.Charge
        End Get
    End Property

    ''' <summary>
    ''' Menge is passed through as is, without the null-to-default step the nullable fields below
    ''' need.
    ''' </summary>
    Public ReadOnly Property Menge As Decimal Implements abaIChargenKostenA90.IChargenKostenItem.Menge
        Get
            Return _realobject.Menge
        End Get
    End Property

    ''' <summary>
    ''' Preis is nullable on the entity; GetValueOrDefault turns a missing price into 0, so a COM
    ''' caller cannot tell an unset price from a price of 0.
    ''' </summary>
    Public ReadOnly Property Preis As Decimal Implements abaIChargenKostenA90.IChargenKostenItem.Preis
        Get
            Return _realobject.Preis.GetValueOrDefault
        End Get
    End Property

    ''' <summary>
    ''' Same rule: a missing KostenGesamt reads as 0.
    ''' </summary>
    Public ReadOnly Property KostenGesamt As Decimal Implements abaIChargenKostenA90.IChargenKostenItem.KostenGesamt
        Get
            Return _realobject.KostenGesamt.GetValueOrDefault
        End Get
    End Property

    ''' <summary>
    ''' A missing flag reads as False.
    ''' </summary>
    Public ReadOnly Property IstKostenManuell As Boolean Implements abaIChargenKostenA90.IChargenKostenItem.IstKostenManuell
        Get
            Return _realobject.IstKostenManuell.GetValueOrDefault
        End Get
    End Property

    ''' <summary>
    ''' Reading a missing value gives 0. Writing stores the value as given, so after any write, even
    ''' of 0, the entity field is no longer empty. The setter leaves IstKostenManuell untouched.
    ''' </summary>
    Public Property KostenManuell As Decimal Implements abaIChargenKostenA90.IChargenKostenItem.KostenManuell
        Get
            Return _realobject.KostenManuell.GetValueOrDefault
        End Get
        Set(value As Decimal)
            _realobject.KostenManuell = value
        End Set
    End Property

End Class
