' Own package belnetor.OfficeLine.Integration.Paletten: the pallet object model as other add-ons see it.
Namespace belnetor.OfficeLine.Integration.Paletten

    ''' <summary>A pallet (shipping unit), identified by its NVE and year.</summary>
    Public Interface IPalette
        ReadOnly Property Versandeinheit As String
        ReadOnly Property Belegjahr As Short
        Property CollectionKey As String
    End Interface

    ''' <summary>A line of a pallet: article and quantity.</summary>
    Public Interface IPalettePosition
        ReadOnly Property StID As Integer
        ReadOnly Property Artikelnummer As String
        ReadOnly Property MengeBasis As Decimal
        Property CollectionKey As String
    End Interface

    ''' <summary>A label print request for a pallet.</summary>
    Public Interface IPaletteDruck
        ReadOnly Property Versandeinheit As String
        ReadOnly Property Belegjahr As Short
        Property CollectionKey As String
    End Interface

    ''' <summary>Stock of a pallet line on a bin that a booking or document may draw from.</summary>
    Public Interface IPalettePosReference
        ReadOnly Property Versandeinheit As String
        ReadOnly Property BelegJahr As Short
        ReadOnly Property MengeBasisBestand As Decimal
        ReadOnly Property CollectionKey As String
    End Interface

    ''' <summary>A load carrier or layer separator.</summary>
    Public Interface ILadungstraeger
        Property Kennzeichen As String
        Property Anzahl As Integer
    End Interface

End Namespace
