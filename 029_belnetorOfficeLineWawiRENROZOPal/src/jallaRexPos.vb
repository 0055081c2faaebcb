' Wraps a Ladungstraeger load carrier for COM clients and forwards each property to the wrapped
' object. The parent pallet, the user properties and clones are wrapped in fresh COM-facing
' objects on every call. A client created through the ProgId gets an empty wrapper and must call
' Initialize first, which builds the Ladungstraeger from a Mandant and an optional abaPalette.
' bInitFromStammdaten then fills that carrier from master data through the data providers. .NET
' code can instead pass an existing Ladungstraeger to the second constructor. Pallet-derived
' values fall back to 0 or an empty string when no pallet is attached.
Imports belnetor.OfficeLine.Integration.Paletten
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' COM clients find this class by this ProgId and Guid, so changing either breaks existing
''' registrations and late-bound CreateObject calls. With ClassInterfaceType.None, COM sees only the
''' members of lorroNix.jallaRexPos. Public members without an Implements clause stay
''' .NET-only.
''' </summary>
<Runtime.InteropServices.ProgId("lorroNix.jallaRexPos")> _
<Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._jallaRexPos))> _
<Runtime.InteropServices.Guid("cad334b1-e2b9-4db8-8f12-7a2115fa6df7")> _
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class jallaRexPos
    Implements lorroNix.jallaRexPos

    ''' <summary>
    ''' This is Nothing until Initialize runs or the second constructor supplies it. Initialize
    ''' replaces any earlier object, so a reference obtained earlier through GetRealObject no longer
    ''' matches this wrapper.
    ''' </summary>
    Private _realObject As Ladungstraeger

    ''' <summary>
    ''' COM activation uses this constructor and leaves the wrapper empty, so Initialize must run
    ''' before any member that touches _realObject.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal realObject As Ladungstraeger)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' This has no Implements clause, so only .NET code can unwrap the carrier this way.
    ''' </summary>
    Public Function GetRealObject() As Ladungstraeger
        Return _realObject
    End Function

    Public ReadOnly Property oParent() As lorroNix.abaPalette Implements lorroNix.jallaRexPos.oParent
        Get
            ' Every read builds a new wrapper, so two reads never return the same COM object. When
            ' the carrier has no pallet, this returns Nothing, as sVersandeinheit and nBelegjahr guard.
            If _realObject.Palette Is Nothing Then
                Return Nothing
            End If
            Return New abaPalette(_realObject.Palette)
        End Get
    End Property

    ''' <summary>
    ''' The year comes from the attached pallet rather than from the carrier itself, so a result of
    ''' 0 means no pallet is attached, not a real year.
    ''' </summary>
    Public ReadOnly Property nBelegjahr() As Short Implements lorroNix.jallaRexPos.nBelegjahr
        Get
            If Not _realObject.Palette Is Nothing Then
                Return _realObject.Palette.Belegjahr
            End If
            Return 0
        End Get
    End Property

    Public Property sKennzeichen() As String Implements lorroNix.jallaRexPos.sKennzeichen
        Get
            Return _realObject.Kennzeichen
        End Get
        Set(ByVal value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Kennzeichen = value
        End Set
    End Property

    Public ReadOnly Property sBezeichnung() As String Implements lorroNix.jallaRexPos.sBezeichnung
        Get
            Return _realObject.Bezeichnung
        End Get
    End Property

    Public ReadOnly Property sMatchcode() As String Implements lorroNix.jallaRexPos.sMatchcode
        Get
            Return _realObject.Matchcode
        End Get
    End Property

    Public Property cLaenge() As Decimal Implements lorroNix.jallaRexPos.cLaenge
        Get
            Return _realObject.Laenge
        End Get
        Set(ByVal value As Decimal)
            _realObject.Laenge = value
        End Set
    End Property


    Public Property cBreite() As Decimal Implements lorroNix.jallaRexPos.cBreite
        Get
            Return _realObject.Breite
        End Get
        Set(ByVal value As Decimal)
            _realObject.Breite = value
        End Set
    End Property

    Public Property cHoehe() As Decimal Implements lorroNix.jallaRexPos.cHoehe
        Get
            Return _realObject.Hoehe
        End Get
        Set(ByVal value As Decimal)
            _realObject.Hoehe = value
        End Set
    End Property

    Public Property cGewicht() As Decimal Implements lorroNix.jallaRexPos.cGewicht
        Get
            Return _realObject.Gewicht
        End Get
        Set(ByVal value As Decimal)
            _realObject.Gewicht = value
        End Set
    End Property
    Public Property cGewichtsFaktor() As Decimal Implements lorroNix.jallaRexPos.cGewichtsFaktor
        Get
            Return _realObject.GewichtsFaktor
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtsFaktor = value
        End Set
    End Property

    Public Property lBuchungID() As Integer Implements lorroNix.jallaRexPos.lBuchungID
        Get
            Return _realObject.BuchungID
        End Get
        Set(ByVal value As Integer)
            _realObject.BuchungID = value
        End Set
    End Property

    Public ReadOnly Property sArtikelnummer() As String Implements lorroNix.jallaRexPos.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property


    Public ReadOnly Property cLademeter() As Decimal Implements lorroNix.jallaRexPos.cLademeter
        Get
            Return _realObject.Lademeter
        End Get
    End Property

    Public ReadOnly Property sRowGuid() As String Implements lorroNix.jallaRexPos.sRowGuid
        Get
            Return _realObject.RowGuid
        End Get
    End Property

    ''' <summary>
    ''' Each read builds a new interop collection over whatever _realObject.UserProperties returns
    ''' at that moment, so two reads are never the same COM object.
    ''' </summary>
    Public ReadOnly Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements lorroNix.jallaRexPos.UserProperties
        Get
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
    End Property

    ''' <summary>
    ''' man must be this assembly's Mandant wrapper, and pal, when given, must be an abaPalette,
    ''' because both are DirectCast back to their .NET objects. Any other COM implementation throws
    ''' InvalidCastException. The carrier type is fixed to Ladungstraeger here, and lTyp can change
    ''' it afterwards.
    ''' </summary>
    Public Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal pal As lorroNix.abaPalette) Implements lorroNix.jallaRexPos.Initialize
        ' Passing Nothing for pal skips the cast and unwrap, and the carrier is built with no
        ' parent pallet.
        If Not pal Is Nothing Then
            _realObject = New Ladungstraeger(DirectCast(man, Mandant).GetRealObject(),
                                             PalettenEnum.Ladungstraegertyp.Ladungstraeger, (DirectCast(pal, abaPalette)).GetRealObject())
        Else
            _realObject = New Ladungstraeger(DirectCast(man, Mandant).GetRealObject(),
                                             PalettenEnum.Ladungstraegertyp.Ladungstraeger, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads master data for the given key into the existing _realObject using its Mandant, so
    ''' Initialize or the second constructor must have run first. Every typ value other than
    ''' Ladungstraeger goes to LagentrennerDataProvider. Success returns a boxed True. A loader
    ''' failure is rethrown unchanged by Catch and Throw, so False is never returned.
    ''' </summary>
    Public Function bInitFromStammdaten(ByVal ladungstraeger As String,
                                        ByVal typ As lorroNix.Ladungstraegertyp) As Object Implements lorroNix.jallaRexPos.bInitFromStammdaten
        COMInteropHelper.HandleString(ladungstraeger)
        Try
            If (typ = lorroNix.Ladungstraegertyp.Ladungstraeger) Then
                LadungstraegerDataProvider.LoadLadungstraeger(_realObject.Mandant, _realObject, ladungstraeger)
            Else
                LagentrennerDataProvider.LoadLagentrenner(_realObject.Mandant, _realObject, ladungstraeger)
            End If
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function bInitFromArtikelstamm(ByVal sArtikelnummer As String,
                                          ByVal lAuspraegungId As Integer) As Object Implements lorroNix.jallaRexPos.bInitFromArtikelstamm
        Throw New NotImplementedException
    End Function

    Public Sub Clear() Implements lorroNix.jallaRexPos.Clear
        _realObject.Clear()

    End Sub


    Public Property lVerursacher() As lorroNix.aoAbfLadungstraegerVerursacher Implements lorroNix.jallaRexPos.lVerursacher
        Get
            Return _realObject.Verursacher
        End Get
        Set(ByVal value As lorroNix.aoAbfLadungstraegerVerursacher)
            _realObject.Verursacher = value
        End Set
    End Property



    Public Property PosType() As Integer Implements lorroNix.jallaRexPos.PosType
        Get
            Return _realObject.PosType
        End Get
        Set(ByVal value As Integer)
            _realObject.PosType = value
        End Set
    End Property

    ''' <summary>
    ''' The result is an empty string rather than Nothing when no pallet is attached, so COM callers
    ''' receive an empty BSTR instead of a null one.
    ''' </summary>
    Public ReadOnly Property sVersandeinheit() As String Implements lorroNix.jallaRexPos.sVersandeinheit
        Get
            If Not _realObject.Palette Is Nothing Then
                Return _realObject.Palette.Versandeinheit
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The parameterless Clone passes no pallet, whereas CloneWithParent hands the new parent's
    ''' real object to Ladungstraeger.Clone.
    ''' </summary>
    Public Function Clone() As lorroNix.jallaRexPos Implements lorroNix.jallaRexPos.Clone
        Return New jallaRexPos(_realObject.Clone)
    End Function

    Public Property lTyp() As lorroNix.Ladungstraegertyp Implements lorroNix.jallaRexPos.lTyp
        Get
            Return _realObject.Typ
        End Get
        Set(ByVal value As lorroNix.Ladungstraegertyp)
            _realObject.Typ = value
        End Set
    End Property

    Public Property lAnzahl() As Integer Implements lorroNix.jallaRexPos.lAnzahl
        Get
            Return _realObject.Anzahl
        End Get
        Set(ByVal value As Integer)
            _realObject.Anzahl = value
        End Set
    End Property

    Public Property lAnzahlFaktor() As Integer Implements lorroNix.jallaRexPos.lAnzahlFaktor
        Get
            Return _realObject.AnzahlFaktor
        End Get
        Set(ByVal value As Integer)
            _realObject.AnzahlFaktor = value
        End Set
    End Property

    Public Property lBerechnungsart() As lorroNix.LadungstraegerBerechnungsart Implements lorroNix.jallaRexPos.lBerechnungsart
        Get
            Return _realObject.Berechnungsart
        End Get
        Set(ByVal value As lorroNix.LadungstraegerBerechnungsart)
            _realObject.Berechnungsart = value
        End Set
    End Property

    ''' <summary>
    ''' oParentPal must be a non-null abaPalette instance. DirectCast throws InvalidCastException
    ''' for any other implementation, and Nothing leads to a NullReferenceException on
    ''' GetRealObject, unlike Initialize, which accepts Nothing.
    ''' </summary>
    Public Function CloneWithParent(ByVal oParentPal As lorroNix.abaPalette) As lorroNix.jallaRexPos Implements lorroNix.jallaRexPos.CloneWithParent
        Return New jallaRexPos(_realObject.Clone(DirectCast(oParentPal, abaPalette).GetRealObject))
    End Function

    Public Property bIstMDE() As Boolean Implements lorroNix.jallaRexPos.bIstMDE
        Get
            Return _realObject.IstMDE
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstMDE = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the carrier's own text. This class does not override ToString, so calling ToString
    ''' on the wrapper from .NET gives the default type name instead.
    ''' </summary>
    Public Function gsToString() As String Implements lorroNix.jallaRexPos.gsToString
        Return _realObject.ToString()
    End Function
End Class
