' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: a pallet (shipping unit) with its lines,
' child pallets, load carrier and user fields.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Partial Public Class Palette
        Implements IPalette

        Public Sub New(mandant As Mandant)
            Me.Mandant = mandant
            Positionen = New PalettePositionenCollection()
            ChildPaletten = New PalettenCollection(mandant, Nothing, Errors)
            Aktiv = True
            GUID = System.Guid.NewGuid().ToString()
        End Sub

        Public Sub New(mandant As Mandant, versandeinheit As String, belegjahr As Short)
            Me.New(mandant)
            Me.Versandeinheit = versandeinheit
            Me.Belegjahr = belegjahr
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public Property Versandeinheit As String = "" Implements IPalette.Versandeinheit
        Public Property Belegjahr As Short Implements IPalette.Belegjahr
        Public Property CollectionKey As String Implements IPalette.CollectionKey
        Public Property RFID As String = ""
        Public ReadOnly Property Errors As New ApplicationStateInfo
        Public ReadOnly Property Positionen As PalettePositionenCollection
        Public ReadOnly Property ChildPaletten As PalettenCollection
        Public Property VaterPalette As Palette
        Public Property Ladungstraeger As Ladungstraeger
        Public Property Lagentrenner As LadungstraegerCollection
        Public ReadOnly Property UserProperties As New UserDefinedFieldCollection
        ''' <summary>True once the pallet was read from or written to the database.</summary>
        Public Property IstGespeichert As Boolean

        Public Property UserDefinedProperty(name As String) As Object
            Get
                Return UserProperties(name).Value
            End Get
            Set(value As Object)
                UserProperties(name).Value = value
            End Set
        End Property

        ''' <summary>The top pallet of the parent chain; Nothing for a pallet without parent.</summary>
        Public ReadOnly Property HauptPalette As Palette
            Get
                Dim p = VaterPalette
                While p IsNot Nothing AndAlso p.VaterPalette IsNot Nothing
                    p = p.VaterPalette
                End While
                Return p
            End Get
        End Property

        ''' <summary>Adds an empty line; the next line number follows the highest one held.</summary>
        Public Function AddPosition(stuecklistenTyp As Short) As PalettePosition
            Dim pos As New PalettePosition(Mandant, Errors)
            pos.ParentPalette = Me
            pos.StID = If(Positionen.Count = 0, 1, Positionen.Max(Function(p) p.StID) + 1)
            pos.StuecklistenTyp = stuecklistenTyp
            Positionen.Add(pos)
            Return pos
        End Function

        ''' <summary>A copy with the same values and copied lines, not yet saved.</summary>
        Public Function Clone() As Palette
            Dim c = DirectCast(MemberwiseClone(), Palette)
            c._Positionen = New PalettePositionenCollection()
            For Each p As PalettePosition In Positionen
                Dim cp = p.Clone()
                cp.ParentPalette = c
                c._Positionen.Add(cp)
            Next
            c._Errors = New ApplicationStateInfo()
            c._UserProperties = New UserDefinedFieldCollection()
            For Each f As UserDefinedField In UserProperties
                c._UserProperties(f.Name).Value = f.Value
            Next
            c.IstGespeichert = False
            Return c
        End Function

        ''' <summary>Sets RFID to the SSCC-96 tag of this pallet's number.</summary>
        Public Sub RFIDGenerate()
            RFID = New RFID().GetRFID_SSCC96(Mandant, PalId, Errors)
        End Sub

        ''' <summary>Net and gross weight of the lines; the carrier's weight is the tare, counted into the gross weight.</summary>
        Public Sub RecalcGewichte()
            If Ladungstraeger IsNot Nothing Then Taragewicht = Ladungstraeger.Gewicht * Math.Max(1, Ladungstraeger.Anzahl)
            Nettogewicht = Positionen.OfType(Of PalettePosition)().Sum(Function(p) p.Nettogewicht)
            Bruttogewicht = Positionen.OfType(Of PalettePosition)().Sum(Function(p) p.Bruttogewicht) + Taragewicht
        End Sub

        Public Overrides Function ToString() As String
            Return Versandeinheit & "/" & Belegjahr
        End Function

    End Class

End Namespace
