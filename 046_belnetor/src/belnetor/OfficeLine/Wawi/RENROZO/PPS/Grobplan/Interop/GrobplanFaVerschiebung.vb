' Wraps one GrobplanFaVerschiebung entity for COM clients by forwarding reads and writes to the
' object held in _realObject. Initialize builds a new entity from its arguments and the unwrapped
' parent, and replaces the one the wrapper held until then. The interval values are read from the
' entity's Intervall object. SetIntervall builds a GrobplanIntervall from a date and a duration
' and hands it to the entity. GetRealObject gives GrobplanFaVerschiebungCollection the entity to
' store or remove, so which entity a collection holds depends on when Add was called relative to
' Initialize.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>
    ''' Stellt eine Klasse zum Aufruf der belnetor.OfficeLine.Wawi.RENROZO.PPS.Entity.Grobplan.GrobplanFaVerschiebung 
    ''' aus den COM-Anwendungen zur Verfügung.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("80d590d9-c74a-4c64-9195-6406ef04c4b6")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._GrobplFaVerschiebung))> _
    <System.Runtime.InteropServices.ProgId("selveZo.GrobplFaVerschiebung")> _
    Public Class GrobplanFaVerschiebung
        Implements selveZo.GrobplFaVerschiebung


        ''' <summary>
        ''' Entity behind every member. It is replaced whenever Initialize runs, not only in the
        ''' constructors.
        ''' </summary>
        Private _realObject As Entity.Grobplan.GrobplanFaVerschiebung

        Public Function GetRealObject() As Entity.Grobplan.GrobplanFaVerschiebung
            Return _realObject
        End Function

        Public Sub New()
            ' Starts with a default entity so that a COM client can create the object by ProgId
            ' and then call Initialize.
            _realObject = New Entity.Grobplan.GrobplanFaVerschiebung()
        End Sub

        Public Sub New(ByVal realObject As Entity.Grobplan.GrobplanFaVerschiebung)
            ' Shares the given entity, so a wrapper handed out by a collection shows and changes
            ' that collection's item.
            _realObject = realObject
        End Sub

        Public Shadows ReadOnly Property FaBelID() As Integer Implements selveZo._GrobplFaVerschiebung.FaBelID
            Get
                Return _realObject.FaBelId
            End Get
        End Property

        Public Shadows ReadOnly Property ID() As Integer Implements selveZo._GrobplFaVerschiebung.ID
            Get
                Return _realObject.Id
            End Get
        End Property

        Public Shadows Sub Initialize(ByVal FaBelID As Integer, ByVal Istmenge As Decimal, ByVal IstNeuerFa As Boolean, ByVal Parent As selveZo.GrobplApArtikelIv) Implements selveZo._GrobplFaVerschiebung.Initialize
            ' Replaces _realObject with a newly constructed entity. A collection that received the
            ' earlier entity through Add keeps that earlier entity, so Initialize has to run
            ' before Add for the collection to see these values. Parent must be a
            ' GrobplanApArtikelIv wrapper, or CType throws InvalidCastException.
            _realObject = New Entity.Grobplan.GrobplanFaVerschiebung(FaBelID, Istmenge, IstNeuerFa, CType(Parent, GrobplanApArtikelIv).GetRealObject)
        End Sub

        Public Shadows ReadOnly Property IstNeuerFa() As Boolean Implements selveZo._GrobplFaVerschiebung.IstNeuerFa
            Get
                Return _realObject.IstNeuerFa
            End Get
        End Property

        Public Overloads ReadOnly Property intervall() As System.DateTime Implements selveZo._GrobplFaVerschiebung.intervall
            Get
                ' Reads the date through the entity's Intervall object, so it changes when
                ' SetIntervall installs a new interval.
                Return _realObject.Intervall.Intervall
            End Get
        End Property

        Public Overloads ReadOnly Property intervallDauer() As selveZo.GrobplanIntervallDauer Implements selveZo._GrobplFaVerschiebung.intervallDauer
            Get
                Return _realObject.Intervall.IntervallDauer
            End Get
        End Property

        Public Overloads ReadOnly Property Kalenderwoche() As Integer Implements selveZo._GrobplFaVerschiebung.Kalenderwoche
            Get
                ' Kalenderwoche comes from the same Intervall object as intervall and
                ' intervallDauer, so the three values always describe one interval.
                Return _realObject.Intervall.Kalenderwoche
            End Get
        End Property

        Public Shadows Property Fertigungsmenge() As Decimal Implements selveZo._GrobplFaVerschiebung.Fertigungsmenge
            Get
                Return _realObject.Fertigungsmenge
            End Get
            Set(ByVal value As Decimal)
                ' Passed to the entity unchanged. Any effect on AnzahlPaletten or
                ' FertigungsmengeFaMengeneinheit is up to the entity.
                _realObject.Fertigungsmenge = value
            End Set
        End Property

        Public Shadows Property AnzahlPaletten() As Decimal Implements selveZo._GrobplFaVerschiebung.AnzahlPaletten
            Get
                Return _realObject.AnzahlPaletten
            End Get
            Set(ByVal value As Decimal)
                _realObject.AnzahlPaletten = value
            End Set
        End Property


        Public Shadows ReadOnly Property FertigungsmengeFaMengeneinheit() As Decimal Implements selveZo._GrobplFaVerschiebung.FertigungsmengeFaMengeneinheit
            Get
                Return _realObject.FertigungsmengeFaMengeneinheit
            End Get
        End Property

        Public Shadows ReadOnly Property Parent() As selveZo.GrobplApArtikelIv Implements selveZo._GrobplFaVerschiebung.Parent
            Get
                ' A new GrobplanApArtikelIv is built on every read, so two reads give objects that
                ' differ under Is, though both wrap the entity's Parent.
                Return New GrobplanApArtikelIv(_realObject.Parent)
            End Get
        End Property

        Public Shadows ReadOnly Property Sollstarttermin() As Date Implements selveZo._GrobplFaVerschiebung.Sollstarttermin
            Get
                Return _realObject.Sollstarttermin
            End Get
        End Property

        Public Shadows ReadOnly Property Istmenge() As Decimal Implements selveZo._GrobplFaVerschiebung.Istmenge
            Get
                Return _realObject.IstMenge
            End Get
        End Property

        Public Shadows ReadOnly Property Dirty() As Boolean Implements selveZo._GrobplFaVerschiebung.Dirty
            Get
                Return _realObject.Dirty
            End Get
        End Property

        Public Shadows ReadOnly Property PosType() As Integer Implements selveZo._GrobplFaVerschiebung.PosType
            Get
                Return _realObject.PosType
            End Get
        End Property

        Public Shadows Function ToString() As String Implements selveZo._GrobplFaVerschiebung.ToString
            ' Shadows does not override Object.ToString. Only calls made through this class or its
            ' COM interface return the entity's text, while a call through an Object reference
            ' gets the default type name.
            Return _realObject.ToString
        End Function

        Public Shadows Property Einlasten() As Boolean Implements selveZo._GrobplFaVerschiebung.Einlasten
            Get
                ' Here Einlasten is a Boolean flag stored on the entity, not the method of the
                ' same name on GrobplanApArtikelIvFa.
                Return _realObject.Einlasten
            End Get
            Set(ByVal Value As Boolean)
                _realObject.Einlasten = Value
            End Set
        End Property

        Public Shadows ReadOnly Property FarbeID() As Integer Implements selveZo._GrobplFaVerschiebung.FarbeID
            Get
                Return _realObject.FarbeId
            End Get
        End Property

        Public Shadows Property MitMengenkorrektur() As Boolean Implements selveZo._GrobplFaVerschiebung.MitMengenkorrektur
            Get
                Return _realObject.MitMengenkorrektur
            End Get
            Set(ByVal Value As Boolean)
                ' Stored on the entity as it is. MitMengenkorrekturText is a separate property
                ' that this wrapper does not tie to the flag.
                _realObject.MitMengenkorrektur = Value
            End Set
        End Property


        Public Shadows Property MitMengenkorrekturText() As String Implements selveZo._GrobplFaVerschiebung.MitMengenkorrekturText
            Get
                Return _realObject.MitMengenkorrekturText
            End Get
            Set(ByVal value As String)
                _realObject.MitMengenkorrekturText = value
            End Set
        End Property

        Public Shadows Sub SetIntervall(ByVal intervall As System.DateTime, ByVal intervallDauer As selveZo.GrobplanIntervallDauer) Implements selveZo._GrobplFaVerschiebung.SetIntervall
            ' Builds a new GrobplanIntervall from the date and duration for each call and lets the
            ' entity take it over. The intervall, intervallDauer and Kalenderwoche reads then
            ' report that interval.
            Dim gpi As New Grobplan.GrobplanIntervall(intervall, intervallDauer)
            _realObject.SetIntervall(gpi)
        End Sub

    End Class

End Namespace
