' Wraps one GrobplanApArtikelIntervallFa entity for COM clients by forwarding the property reads
' and the Einlasten call to the object held in _realObject. The setters of Fertigungsmenge,
' ReihenfolgeNeu and AnzahlPaletten pass values through unchanged; the wrapper adds no checks and
' caches nothing. Related entities, the Parent interval and the StuecklistenArtikelFa, are wrapped
' on demand in new wrapper instances on each read. GetRealObject lets the collection wrappers and
' GrobplanApCollection turn a COM argument back into its entity before they pass it on.
Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>
    ''' Stellt eine Klasse zum Aufruf der belnetor.OfficeLine.Wawi.RENROZO.PPS.Entity.Grobplan.GrobplanApArtikelIntervallFa
    ''' aus den COM-Anwendungen zur Verfügung.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("dfb07bbe-75f7-4397-b72e-ab3e64446b64")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._GrobplApArtikelIvFa))> _
    <System.Runtime.InteropServices.ProgId("selveZo.GrobplApArtikelIvFa")> _
    Public Class GrobplanApArtikelIvFa
        Implements selveZo.GrobplApArtikelIvFa

        ''' <summary>
        ''' Entity that every member reads or writes. It is assigned only in the constructors.
        ''' </summary>
        Private _realObject As Entity.Grobplan.GrobplanApArtikelIntervallFa

        ''' <summary>
        ''' Called by GrobplanApArtikelIvFaCollection.Add and by GrobplanApCollection to unwrap an
        ''' argument they received as the COM interface.
        ''' </summary>
        Public Shadows Function GetRealObject() As Entity.Grobplan.GrobplanApArtikelIntervallFa
            Return _realObject
        End Function

        Public Sub New()
            ' COM activation by ProgId needs a public parameterless constructor. This one gives
            ' the wrapper a new entity of its own.
            _realObject = New Entity.Grobplan.GrobplanApArtikelIntervallFa()
        End Sub

        Public Sub New(ByVal realObject As Entity.Grobplan.GrobplanApArtikelIntervallFa)
            ' Shares the given entity rather than copying it, so writes made through this wrapper
            ' are seen by every other holder of the same entity.
            _realObject = realObject
        End Sub

        Public Shadows ReadOnly Property Dirty() As Boolean Implements selveZo._GrobplApArtikelIvFa.Dirty
            Get
                Return _realObject.Dirty
            End Get
        End Property

        Public Shadows ReadOnly Property FaBelID() As Integer Implements selveZo._GrobplApArtikelIvFa.FaBelID
            Get
                Return _realObject.FaBelId
            End Get
        End Property

        Public Shadows ReadOnly Property FarbeID() As Integer Implements selveZo._GrobplApArtikelIvFa.FarbeID
            Get
                Return _realObject.FarbeID
            End Get
        End Property

        Public Shadows Property Fertigungsmenge() As Decimal Implements selveZo._GrobplApArtikelIvFa.Fertigungsmenge
            Get
                Return _realObject.Fertigungsmenge
            End Get
            Set(ByVal value As Decimal)
                ' The value is handed to the entity as it is, with no rounding or range check
                ' here.
                _realObject.Fertigungsmenge = value
            End Set
        End Property

        Public Shadows ReadOnly Property IstBegonnen() As Boolean Implements selveZo._GrobplApArtikelIvFa.IstBegonnen
            Get
                Return _realObject.IstBegonnen
            End Get
        End Property

        Public Shadows ReadOnly Property IstEingelastet() As Boolean Implements selveZo._GrobplApArtikelIvFa.IstEingelastet
            Get
                Return _realObject.IstEingelastet
            End Get
        End Property

        Public Shadows ReadOnly Property Parent() As selveZo.GrobplApArtikelIv Implements selveZo._GrobplApArtikelIvFa.Parent
            Get
                ' Builds a new GrobplanApArtikelIv around the entity's Parent on every read. This
                ' happens even when Parent is Nothing, so the caller always gets a wrapper object,
                ' never Nothing.
                Return New GrobplanApArtikelIv(_realObject.Parent)
            End Get
        End Property

        Public Shadows ReadOnly Property Sollstarttermin() As Date Implements selveZo._GrobplApArtikelIvFa.Sollstarttermin
            Get
                Return _realObject.Sollstarttermin
            End Get
        End Property

        Public Shadows Sub Einlasten() Implements selveZo._GrobplApArtikelIvFa.Einlasten
            ' Forwards the call to the entity. Because the wrapper caches nothing, IstEingelastet
            ' and Dirty read afterwards reflect whatever state the entity is left in.
            _realObject.Einlasten()
        End Sub

        Public Shadows ReadOnly Property FertigungsmengeFaMengeneinheit() As Decimal Implements selveZo._GrobplApArtikelIvFa.FertigungsmengeFaMengeneinheit
            Get
                Return _realObject.FertigungsmengeFaMengeneinheit
            End Get
        End Property

        Public Shadows ReadOnly Property Istmenge() As Decimal Implements selveZo._GrobplApArtikelIvFa.Istmenge
            Get
                Return _realObject.IstMenge
            End Get
        End Property

        ''' <summary>
        ''' Reihenfolge is read-only here, while ReihenfolgeNeu below can also be written, so COM
        ''' clients can only change the order through ReihenfolgeNeu.
        ''' </summary>
        Public Shadows ReadOnly Property Reihenfolge() As Integer Implements selveZo._GrobplApArtikelIvFa.Reihenfolge
            Get
                Return _realObject.Reihenfolge
            End Get
        End Property

        Public Shadows Property ReihenfolgeNeu() As Integer Implements selveZo._GrobplApArtikelIvFa.ReihenfolgeNeu
            Get
                Return _realObject.ReihenfolgeNeu
            End Get
            Set(ByVal value As Integer)
                _realObject.ReihenfolgeNeu = value
            End Set
        End Property

        Public Shadows ReadOnly Property Restmenge() As Decimal Implements selveZo._GrobplApArtikelIvFa.Restmenge
            Get
                Return _realObject.Restmenge
            End Get
        End Property


        Public Shadows ReadOnly Property KapazitaetBenoetigt() As Decimal Implements selveZo._GrobplApArtikelIvFa.KapazitaetBenoetigt
            Get
                Return _realObject.KapazitaetBenoetigt
            End Get
        End Property

        Public Shadows Property AnzahlPaletten() As Decimal Implements selveZo._GrobplApArtikelIvFa.AnzahlPaletten
            Get
                Return _realObject.AnzahlPaletten
            End Get
            Set(ByVal value As Decimal)
                ' Passed through as a Decimal, so fractional pallet counts reach the entity
                ' unchanged.
                _realObject.AnzahlPaletten = value
            End Set
        End Property

        Public Shadows ReadOnly Property IstBeendet() As Boolean Implements selveZo._GrobplApArtikelIvFa.IstBeendet
            Get
                Return _realObject.IstBeendet
            End Get
        End Property

        Public Shadows ReadOnly Property StuecklistenArtikelFa() As selveZo.GrobplApArtikelIvFa Implements selveZo._GrobplApArtikelIvFa.StuecklistenArtikelFa
            Get
                ' Unlike Parent, this checks for Nothing, so a missing entity reaches COM as
                ' Nothing. Otherwise a new wrapper is built on each read.
                Dim val As Entity.Grobplan.GrobplanApArtikelIntervallFa = _realObject.StuecklistenArtikelFa
                If val Is Nothing Then
                    Return Nothing
                Else
                    Return New GrobplanApArtikelIvFa(val)
                End If
            End Get
        End Property

        Public Shadows ReadOnly Property StuecklistenMenge() As Decimal Implements selveZo._GrobplApArtikelIvFa.StuecklistenMenge
            Get
                Return _realObject.StuecklistenMenge
            End Get
        End Property


        Public Shadows ReadOnly Property StuecklistenTyp() As OLAbfITool90.AbfStuecklistentyp Implements selveZo._GrobplApArtikelIvFa.StuecklistenTyp
            Get
                Return _realObject.StuecklistenTyp
            End Get
        End Property

        ''' <summary>
        ''' Gibt zurück, ob die FA gesperrt ist.
        ''' Diese Eigenschaft ist schreibgeschützt, das Setzen führt zu einem Laufzeitfehler.
        ''' </summary>
        Public Shadows Property IstGesperrt() As Boolean Implements selveZo._GrobplApArtikelIvFa.IstGesperrt
            Get
                Return _realObject.IstGesperrt
            End Get
            Set(ByVal value As Boolean)
                ' The assigned value is ignored, and the exception is raised before the entity is
                ' touched.
                Throw New NotSupportedException("Eigenschaft IstGesperrt ist schreibgeschützt.")
            End Set
        End Property

    End Class

End Namespace
