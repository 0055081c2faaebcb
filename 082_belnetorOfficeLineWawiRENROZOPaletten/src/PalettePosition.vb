' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: a pallet line (article, quantity in the
' article's units, batches, serial numbers, sub-lines of a bill of materials).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Partial Public Class PalettePosition
        Implements IPalettePosition

        ''' <summary>
        ''' The Errors of the caller are shared when given; Load and Palette.AddPosition pass the
        ''' pallet's own. Factors of 1 keep Menge equal to MengeBasis until article data changes
        ''' them.
        ''' </summary>
        Public Sub New(mandant As Mandant, errors As ApplicationStateInfo)
            Me.Mandant = mandant
            Me.Errors = If(errors, New ApplicationStateInfo())
            SubPositionen = New PalettePositionenCollection()
            Chargen = New ChargenCollection()
            Seriennummern = New SeriennummernEintragCollection()
            MengeVKUmrechnung = 1D : MengeEKUmrechnung = 1D : MengeLagerUmrechnung = 1D : MengeVPUmrechnung = 1D
            MengeHandelseinheitUmrechnung = 1D : MengeVerbrauchereinheitUmrechnung = 1.0R
            MengeBasisNKS = 6 : MengeLagerNks = 6
            GUID = System.Guid.NewGuid().ToString()
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property Errors As ApplicationStateInfo
        Public Property ParentPalette As Palette
        Public Property ParentPosition As PalettePosition
        Public ReadOnly Property SubPositionen As PalettePositionenCollection
        Public ReadOnly Property Chargen As ChargenCollection
        Public ReadOnly Property Seriennummern As SeriennummernEintragCollection
        Public ReadOnly Property UserProperties As New UserDefinedFieldCollection
        Public Property StID As Integer Implements IPalettePosition.StID
        Public Property Artikelnummer As String = "" Implements IPalettePosition.Artikelnummer
        Public Property MengeBasis As Decimal Implements IPalettePosition.MengeBasis
        Public Property CollectionKey As String Implements IPalettePosition.CollectionKey

        Public ReadOnly Property Versandeinheit As String
            Get
                ' Without a parent pallet this is "", and references built from the line then get
                ' a key starting with "|".
                Return If(ParentPalette Is Nothing, "", ParentPalette.Versandeinheit)
            End Get
        End Property

        Public ReadOnly Property Belegjahr As Short
            Get
                Return If(ParentPalette Is Nothing, 0S, ParentPalette.Belegjahr)
            End Get
        End Property

        Public Property UserDefinedProperty(name As String) As Object
            Get
                Return UserProperties(name).Value
            End Get
            Set(value As Object)
                UserProperties(name).Value = value
            End Set
        End Property

        ''' <summary>Base units per unit of the quantity kind (0 base, 1 storage, 2 sales, 3 purchase).</summary>
        Private Function Faktor(mengeart As Short) As Decimal
            Dim f As Decimal
            Select Case mengeart
                Case 1 : f = MengeLagerUmrechnung
                Case 2 : f = MengeVKUmrechnung
                Case 3 : f = MengeEKUmrechnung
                Case Else : f = 1D
            End Select
            ' A factor of 0 counts as 1, so the divisions by Faktor elsewhere never divide by
            ' zero.
            Return If(f = 0D, 1D, f)
        End Function

        Private Function Einheit(mengeart As Short) As String
            Select Case mengeart
                Case 1 : Return MengeLagerEinheit
                Case 2 : Return MengeVKEinheit
                Case 3 : Return MengeEKEinheit
                Case Else : Return MengeBasisEinheit
            End Select
        End Function

        ''' <summary>Sets the quantity in the unit of the quantity kind; the base quantity follows.</summary>
        Public Sub SetMenge(menge As Decimal, mengeart As Short)
            Me.Menge = menge
            Me.Mengeart = mengeart
            Mengeneinheit = Einheit(mengeart)
            ' Example: Menge 3 in the sales unit with MengeVKUmrechnung 12 gives MengeBasis 36,
            ' rounded to MengeBasisNKS decimals.
            MengeBasis = Math.Round(menge * Faktor(mengeart), MengeBasisNKS)
            Recalc()
        End Sub

        ''' <summary>Sets the quantity in a purchase unit with its conversion to base units.</summary>
        Public Sub SetMenge(menge As Decimal, mengeneinheit As String, mengeEKUmrechnung As Decimal, mengeEKNKS As Short)
            ' A factor of 0 or an empty unit leaves the current value in place. The decimals are
            ' always overwritten.
            If mengeEKUmrechnung <> 0D Then Me.MengeEKUmrechnung = mengeEKUmrechnung
            If Not String.IsNullOrEmpty(mengeneinheit) Then MengeEKEinheit = mengeneinheit
            MengeEKNKS = mengeEKNKS
            SetMenge(menge, 3S)
        End Sub

        Public Sub SetMengeartHandelseinheit(mengeart As Short)
            MengeartHandelseinheit = mengeart
            MEHandelseinheit = Einheit(mengeart)
            ' The trade unit takes the conversion factor of the chosen quantity kind, with 0 read
            ' as 1.
            MengeHandelseinheitUmrechnung = Faktor(mengeart)
            Recalc()
        End Sub

        Public Sub SetMengeartVerbrauchereinheit(mengeart As Short, mengeneinheit As String, jeHandelseinheit As Decimal, umrechnung As Double)
            MengeartVerbrauchereinheit = mengeart
            MEVerbrauchereinheit = If(String.IsNullOrEmpty(mengeneinheit), Einheit(mengeart), mengeneinheit)
            If jeHandelseinheit <> 0D Then MengeVerbrauchereinheitenJeHandelseinheit = jeHandelseinheit
            If umrechnung <> 0R Then MengeVerbrauchereinheitUmrechnung = umrechnung
            Recalc()
        End Sub

        ''' <summary>Sets the quantity in consumer units; the base quantity follows.</summary>
        Public Sub SetMengeVerbrauchereinheit(menge As Decimal, mengeart As Short, mengeneinheit As String, jeHandelseinheit As Decimal, umrechnung As Double)
            SetMengeartVerbrauchereinheit(mengeart, mengeneinheit, jeHandelseinheit, umrechnung)
            ' Example: 24 consumer units at 0.5 give MengeBasis 12. With Mengeart storage and a
            ' factor of 6, Menge becomes 2.
            MengeBasis = Math.Round(menge * CDec(MengeVerbrauchereinheitUmrechnung), MengeBasisNKS)
            Me.Menge = Math.Round(MengeBasis / Faktor(Mengeart), 6)
            Recalc()
        End Sub

        ''' <summary>The quantities in the other units from the base quantity (ek: also from the purchase unit).</summary>
        Public Sub RefreshMengen(ek As Boolean)
            ' With ek, Menge is read as a purchase-unit quantity whatever Mengeart is, and
            ' MengeBasis follows from it. Without ek, Menge is derived back from MengeBasis.
            If ek Then MengeBasis = Math.Round(Menge * Faktor(3S), MengeBasisNKS) Else Menge = Math.Round(MengeBasis / Faktor(Mengeart), 6)
            Recalc()
        End Sub

        Public Sub RefreshMengen2(ek As Boolean)
            RefreshMengen(ek)
        End Sub

        ''' <summary>Trade units and consumer units from the base quantity.</summary>
        Public Sub Recalc()
            MengeHandelseinheiten = Math.Round(MengeBasis / If(MengeHandelseinheitUmrechnung = 0D, 1D, MengeHandelseinheitUmrechnung), 6)
            ' With a consumer unit factor of 0, MengeVerbrauchereinheiten keeps its last value.
            If MengeVerbrauchereinheitUmrechnung <> 0R Then MengeVerbrauchereinheiten = Math.Round(MengeBasis / CDec(MengeVerbrauchereinheitUmrechnung), 6)
        End Sub

        Public Sub RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit()
            If MengeVerbrauchereinheitUmrechnung <> 0R Then MengeVerbrauchereinheitenJeHandelseinheit = Math.Round(MengeHandelseinheitUmrechnung / CDec(MengeVerbrauchereinheitUmrechnung), 6)
        End Sub

        ''' <summary>Layers and cartons per layer give the base quantity of a full pallet.</summary>
        Public Sub RecalcPackschema(Optional refreshArtikel As Boolean = False)
            ' The article is set first when asked, so the trade unit factor read below is the one
            ' present after that call.
            If refreshArtikel Then PalettePositionDataProvider.SetArtikel(Mandant, Me, Artikelnummer, AuspraegungID, Nothing, Nothing, Nothing, Nothing)
            If AnzahlLagen > 0 AndAlso AnzahlIEKartonProLage > 0 Then
                ' Example: 4 layers × 10 cartons × 12 base units give 480. Unless both counts are
                ' above 0, no quantity changes.
                MengeBasis = AnzahlLagen * AnzahlIEKartonProLage * If(MengeHandelseinheitUmrechnung = 0D, 1D, MengeHandelseinheitUmrechnung)
                Menge = Math.Round(MengeBasis / Faktor(Mengeart), 6)
                Recalc()
            End If
        End Sub

        ''' <summary>A line needs an article and a quantity; a batch article its batches summing up to it.</summary>
        Public Function Validate(behavior As BehaviorConfiguration, errors As ApplicationStateInfo) As Boolean
            ' Errors go to the collection passed in, else to the line's own, and every failed
            ' check is reported rather than stopping at the first.
            Dim target = If(errors, Me.Errors)
            Dim ok = True
            If String.IsNullOrEmpty(Artikelnummer) Then target.AppendError(1001, "Palettenposition ohne Artikel") : ok = False
            ' A negative quantity passes only when a behavior is given and allows it. With
            ' behavior Nothing it is always rejected.
            If MengeBasis < 0D AndAlso (behavior Is Nothing OrElse Not behavior.PaletteNegativeMengeZulassig) Then target.AppendError(1002, "Negative Menge auf Palette " & Versandeinheit) : ok = False
            ' Batch quantities are in base units and must equal MengeBasis exactly; a line without
            ' batches skips this check.
            If Chargen.Count > 0 AndAlso Chargen.Sum(Function(c) c.Menge) <> MengeBasis Then target.AppendError(1003, "Chargenmengen passen nicht zur Menge der Position " & StID) : ok = False
            Return ok
        End Function

        ''' <summary>This line's stock as references (one per batch, else one).</summary>
        Public Function ToPalPosReferenceCollection(sort As Integer) As PalettePosReferenceCollection
            Dim col As New PalettePosReferenceCollection()
            If Chargen.Count = 0 Then
                ' A line without batches gives one reference with no batch for its whole
                ' MengeBasis. Otherwise each batch gives one reference with that batch's quantity.
                col.Add(New PalettePosReference(Me, "", MengeBasis))
            Else
                For Each c In Chargen
                    col.Add(New PalettePosReference(Me, c.Charge, c.Menge))
                Next
            End If
            col.Sort(sort)
            Return col
        End Function

        Public Function Clone() As PalettePosition
            ' StID and GUID stay the same, and ParentPalette still points at the source until the
            ' caller sets it, as Palette.Clone does. Sub-lines and user fields start empty.
            Dim c = DirectCast(MemberwiseClone(), PalettePosition)
            c._SubPositionen = New PalettePositionenCollection()
            c._Chargen = New ChargenCollection()
            For Each ch In Chargen
                c._Chargen.Add(New ChargenEintrag() With {.Charge = ch.Charge, .Menge = ch.Menge, .BestandsId = ch.BestandsId})
            Next
            c._Seriennummern = New SeriennummernEintragCollection()
            c._Seriennummern.AddRange(Seriennummern)
            c._UserProperties = New UserDefinedFieldCollection()
            Return c
        End Function

    End Class

End Namespace
