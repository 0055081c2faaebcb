' Wraps one Arbeitsplatz entry of an interval's Grundproduktion for COM clients. Reads and the two
' writable properties go straight to the wrapped entity, and Parent wraps the entity's parent in a
' new GrobplanIvGrundproduktion on each read. Initialize builds a fresh entity from an
' Arbeitsplatz, the parent's unwrapped entity and a loadDetails flag. A COM-created instance holds
' a default entity until Initialize replaces it.
Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop
    <ProgId("selveZo.GrobplIvGrundprodAp")>
    <ComDefaultInterface(GetType(_GrobplIvGrundprodAp))>
    <Guid("01b453e2-c2e0-48c4-a088-a332a209157e")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanIvGrundproduktionAp
        Implements GrobplIvGrundprodAp


        ''' <summary>
        ''' Initialize replaces this entity rather than changing it, and collections that already
        ''' took the earlier entity through GetRealObject keep that one. Call Initialize before the
        ''' wrapper is added anywhere.
        ''' </summary>
        Private _realObject As Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp

        Public Sub New()
            _realObject = New Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp
        End Sub

        Public Sub New(realObject As Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp
            Return _realObject
        End Function

#Region "_GrobplIvGrundprodAp Member"

        ReadOnly Property arbeitsplatz As String Implements _GrobplIvGrundprodAp.Arbeitsplatz
            Get
                Return _realObject.Arbeitsplatz
            End Get
        End Property

        ReadOnly Property ArbeitsplatzMatchcode As String Implements _GrobplIvGrundprodAp.ArbeitsplatzMatchcode
            Get
                Return _realObject.ArbeitsplatzMatchcode
            End Get
        End Property

        ReadOnly Property Grundproduktionsmenge As Decimal Implements _GrobplIvGrundprodAp.Grundproduktionsmenge
            Get
                Return _realObject.Grundproduktionsmenge
            End Get
        End Property

        ReadOnly Property Parent As GrobplIvGrundprod Implements _GrobplIvGrundprodAp.Parent
            Get
                ' A new wrapper is built on every read, so two reads of Parent return different
                ' wrapper objects.
                Return New GrobplanIvGrundproduktion(_realObject.Parent)
            End Get
        End Property

        ReadOnly Property Arbeitsgangnummer As String Implements _GrobplIvGrundprodAp.Arbeitsgangnummer
            Get
                Return _realObject.Arbeitsgangnummer
            End Get
        End Property

        ReadOnly Property Produktionskapazitaet As Decimal Implements _GrobplIvGrundprodAp.Produktionskapazitaet
            Get
                Return _realObject.Produktionskapazitaet
            End Get
        End Property

        Sub Initialize(arbeitsplatz As String, Parent As GrobplIvGrundprod, loadDetails As Boolean) Implements _GrobplIvGrundprodAp.Initialize
            Sagede.Core.Tools.COMInteropHelper.HandleString(arbeitsplatz)
            ' Parent must be this assembly's GrobplanIvGrundproduktion wrapper. Otherwise
            ' DirectCast throws InvalidCastException before the new entity is constructed, and the
            ' previous entity stays in place.
            _realObject = New Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp(arbeitsplatz, DirectCast(Parent, Interop.GrobplanIvGrundproduktion).GetRealObject, loadDetails)
        End Sub

        ReadOnly Property PosType As Integer Implements _GrobplIvGrundprodAp.PosType
            Get
                Return _realObject.PosType
            End Get
        End Property

        ''' <summary>
        ''' Stueckzeit and Umrechnungsfaktor are the only properties with a setter here. Each
        ''' assignment goes straight into the wrapped entity with no check on this side.
        ''' </summary>
        Property Stueckzeit As Decimal Implements _GrobplIvGrundprodAp.Stueckzeit
            Get
                Return _realObject.Stueckzeit
            End Get
            Set(value As Decimal)
                _realObject.Stueckzeit = value
            End Set
        End Property

        Property Umrechnungsfaktor As Decimal Implements _GrobplIvGrundprodAp.Umrechnungsfaktor
            Get
                Return _realObject.Umrechnungsfaktor
            End Get
            Set(value As Decimal)
                _realObject.Umrechnungsfaktor = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike Initialize, this changes the Arbeitsplatz on the existing entity instead of
        ''' replacing the entity, so the parent given to Initialize is not touched here.
        ''' </summary>
        Sub SetArbeitsplatz(Arbeitsplatz As String) Implements _GrobplIvGrundprodAp.SetArbeitsplatz
            Sagede.Core.Tools.COMInteropHelper.HandleString(Arbeitsplatz)
            _realObject.SetArbeitsplatz(Arbeitsplatz)
        End Sub
#End Region
    End Class
End Namespace
