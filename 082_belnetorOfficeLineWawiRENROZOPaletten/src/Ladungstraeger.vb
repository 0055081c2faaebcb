' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: load carriers (pallet boards, boxes) and
' layer separators booked with a pallet or a document; master data in abaLadungstraeger. A carrier
' made for a pallet is that pallet's carrier.
Imports Sagede.OfficeLine.Engine
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' Holds one load carrier or layer separator: its master data, a count, weight and count
    ''' factors, and the pallet it belongs to. The constructor starts counts and factors at 1 and
    ''' gives each instance its own RowGuid. A carrier created for a pallet registers itself as that
    ''' pallet's carrier, while a separator does not. Clone copies each field, gives the copy a new
    ''' RowGuid and, when asked, another pallet.
    ''' </summary>
    Public Class Ladungstraeger
        Implements ILadungstraeger

        Public Sub New(mandant As Mandant, typ As PalettenEnum.Ladungstraegertyp, palette As Palette)
            Me.Mandant = mandant
            Me.Typ = typ
            Me.Palette = palette
            Anzahl = 1
            AnzahlFaktor = 1
            GewichtsFaktor = 1D
            RowGuid = System.Guid.NewGuid().ToString()
            ' Only the carrier type replaces the pallet's carrier; a separator made with a pallet
            ' leaves that pallet's carrier unchanged.
            If palette IsNot Nothing AndAlso typ = PalettenEnum.Ladungstraegertyp.Ladungstraeger Then palette.Ladungstraeger = Me
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public Property Palette As Palette
        Public Property Kennzeichen As String = "" Implements ILadungstraeger.Kennzeichen
        Public Property Anzahl As Integer Implements ILadungstraeger.Anzahl
        Public Property Bezeichnung As String = ""
        Public Property Matchcode As String = ""
        Public Property Laenge As Decimal
        Public Property Breite As Decimal
        Public Property Hoehe As Decimal
        Public Property Gewicht As Decimal
        Public Property GewichtsFaktor As Decimal
        Public Property BuchungID As Integer
        Public Property Artikelnummer As String = ""
        Public Property RowGuid As String
        Public Property Verursacher As Integer
        Public Property PosType As Integer
        Public Property Typ As Integer
        Public Property AnzahlFaktor As Integer
        Public Property Berechnungsart As Integer
        Public Property IstMDE As Boolean
        Public ReadOnly Property UserProperties As New UserDefinedFieldCollection

        ''' <summary>Loading metres: length (mm) in metres times the count.</summary>
        Public ReadOnly Property Lademeter As Decimal
            Get
                ' Example: Laenge 1200 and Anzahl 2 give 1.2 × 2 = 2.4 loading metres, rounded to
                ' three decimals.
                Return Math.Round(Laenge / 1000D * Anzahl, 3)
            End Get
        End Property

        ''' <summary>
        ''' Resets master data, dimensions and weight, but keeps Typ, Palette, RowGuid, BuchungID,
        ''' Verursacher, PosType, Berechnungsart and IstMDE; counts and factors return to 1.
        ''' </summary>
        Public Sub Clear()
            Kennzeichen = "" : Bezeichnung = "" : Matchcode = "" : Artikelnummer = ""
            Laenge = 0D : Breite = 0D : Hoehe = 0D : Gewicht = 0D
            Anzahl = 1 : AnzahlFaktor = 1 : GewichtsFaktor = 1D
        End Sub

        ''' <summary>A copy belonging to the pallet given (the same pallet when none is given).</summary>
        Public Function Clone(Optional palette As Palette = Nothing) As Ladungstraeger
            ' MemberwiseClone is shallow, so the copy shares the original's UserProperties
            ' collection.
            Dim c = DirectCast(MemberwiseClone(), Ladungstraeger)
            c.RowGuid = System.Guid.NewGuid().ToString()
            ' Only the copy's Palette is set; the pallet itself does not take the copy as its
            ' carrier.
            If palette IsNot Nothing Then c.Palette = palette
            Return c
        End Function

        Public Overrides Function ToString() As String
            ' Example: Anzahl 2, Kennzeichen "EP" and Bezeichnung "Board" give "2 x EP Board".
            Return Anzahl & " x " & Kennzeichen & " " & Bezeichnung
        End Function

    End Class

    ''' <summary>The carriers booked with a document.</summary>
    Public Class LadungstraegerContainer
        Public Sub New(beleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg)
            Me.Beleg = beleg
        End Sub
        Public ReadOnly Property Beleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
        ''' <summary>
        ''' Starts as an empty collection rather than Nothing.
        ''' </summary>
        Public Property Ladungstraeger As New LadungstraegerCollection
    End Class

    ''' <summary>A picking document and the mixed pallet it fills.</summary>
    Public Class KomBeleg
        Public Property Beleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
        Public Property Mischpalette As Palette
    End Class

    Public Class PaletteDruck
        Implements IPaletteDruck
        Public Property Versandeinheit As String = "" Implements IPaletteDruck.Versandeinheit
        Public Property Belegjahr As Short Implements IPaletteDruck.Belegjahr
        Public Property CollectionKey As String Implements IPaletteDruck.CollectionKey
        Public Property DruckMitVorschau As Boolean
        Public Property IstMischpalette As Boolean
        Public Property DruckJobID As Integer
        Public Property DruckJobIDSubID As Integer
        Public Property BelID As Integer
        Public Property Erfassungsart As OLAbfITool90.AbfErfassungsart
        Public Property AnzahlEtiketten As Short
        Public Property Bericht As String = ""
        Public Property Drucker As String = ""
        Public Property IstGedruckt As Boolean
        Public Overrides Function ToString() As String
            Return Versandeinheit & "/" & Belegjahr & " " & Bericht & " @" & Drucker & " x" & AnzahlEtiketten
        End Function
    End Class

    Public NotInheritable Class PalettenEnum
        Public Enum Ladungstraegertyp
            ''' <summary>
            ''' Ladungstraeger.Typ keeps this value as an integer: 0 for a carrier, 1 for a layer
            ''' separator.
            ''' </summary>
            Ladungstraeger = 0
            Lagentrenner = 1
        End Enum
    End Class

    Public NotInheritable Class abaEnumPal
        Public Enum PalettenPosRefSortEnum
            NONE = 0
            FIFO = 1
            LIFO = 2
            MengeAufsteigend = 3
            MengeAbsteigend = 4
            ByPosition = 5
        End Enum
    End Class

End Namespace
