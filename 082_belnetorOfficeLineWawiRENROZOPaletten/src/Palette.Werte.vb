' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: the plain values of a pallet.
Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Partial Public Class Palette
        ''' <summary>
        ''' Sequence number in FA. Neither Save nor Load in PalettenDataProvider writes or reads it.
        ''' </summary>
        Public Property LfdNummerInFA As Integer
        Public Property FreigabeStatus As Short
        ''' <summary>
        ''' Bin of the pallet. PalettePosReference copies it as PlatzId, so stock positions built by
        ''' FillLagerPositionenMitBestand are booked on this bin.
        ''' </summary>
        Public Property LagerplatzID As Integer
        Public Property IstInBestand As Boolean
        ''' <summary>
        ''' Overwritten by RecalcGewichte with the sum of the lines' net weights. Save calls
        ''' RecalcGewichte first, so a value set by hand is not stored.
        ''' </summary>
        Public Property Nettogewicht As Decimal
        ''' <summary>
        ''' RecalcGewichte sets this to the sum of the line gross weights plus Taragewicht. Example:
        ''' lines of 400 and 300 with a tare of 25 give 725.
        ''' </summary>
        Public Property Bruttogewicht As Decimal
        ''' <summary>
        ''' Set only while a Ladungstraeger is attached, to its weight times Max(1, Anzahl). A
        ''' carrier weight of 25 with Anzahl 0 therefore still gives a tare of 25.
        ''' </summary>
        Public Property Taragewicht As Decimal
        ''' <summary>
        ''' The Palette constructor sets this to True. Save writes it through Flag, and Load reads
        ''' it back as an Int16 compared with 0.
        ''' </summary>
        Public Property Aktiv As Boolean
        Public Property IstAnbruchPalette As Boolean
        Public Property IstGeloescht As Boolean
        Public Property IstScanVerarbeitet As Boolean
        Public Property IstVerarbeitet2Fertigmeldung As Boolean
        ''' <summary>
        ''' All dates start at 1 January 1900 rather than at the minimum Date value.
        ''' </summary>
        Public Property Freigabedatum As Date = #1/1/1900#
        Public Property GedrucktDatum As Date = #1/1/1900#
        Public Property GescanntDatum As Date = #1/1/1900#
        ''' <summary>
        ''' PalettePosReference copies this date, and the FIFO and LIFO sorts of
        ''' PalettePosReferenceCollection order by it.
        ''' </summary>
        Public Property Herstellungsdatum As Date = #1/1/1900#
        Public Property StatusDatum As Date = #1/1/1900#
        Public Property BelIdEk As Integer
        Public Property BelIdVk As Integer
        Public Property KundeAdressNummer As Integer
        Public Property LetzteInventurBelegId As Integer
        Public Property LieferantAdressNummer As Integer
        Public Property PalettenEtikettenJob As Integer
        ''' <summary>
        ''' Save writes this into the abaPaletten row and into every abaPalettenPos row.
        ''' RFIDGenerate builds the RFID from it.
        ''' </summary>
        Public Property PalId As Integer
        Public Property ProdAuftragNummer As Integer
        Public Property SchichtId As Integer
        Public Property VorIdEk As Integer
        Public Property VorIdVk As Integer
        Public Property ZielLagerplatzId As Integer
        Public Property Schichtart As Short
        Public Property Schichtnummer As Short
        Public Property SperrGrund As Short
        ''' <summary>
        ''' Save stores this year only when VaterPalette is Nothing. Otherwise the parent object's
        ''' Belegjahr is stored.
        ''' </summary>
        Public Property VaterBelegJahr As Short
        Public Property BelegnummerEk As String = ""
        Public Property BelegnummerVk As String = ""
        Public Property Bestellnummer As String = ""
        Public Property FreigegebenVon As String = ""
        ''' <summary>
        ''' Replaced by a new Guid in the constructor. Palette.Clone keeps it, so a clone carries
        ''' the same GUID as its source.
        ''' </summary>
        Public Property GUID As String = ""
        Public Property HergestelltVon As String = ""
        Public Property Kunde As String = ""
        Public Property KundeAnrede As String = ""
        Public Property KundeILN As String = ""
        Public Property KundeLand As String = ""
        Public Property KundeMatchcode As String = ""
        Public Property KundeName1 As String = ""
        Public Property KundeName2 As String = ""
        Public Property KundeOrt As String = ""
        Public Property KundePlz As String = ""
        Public Property KundeStrasse As String = ""
        Public Property KundeZusatz As String = ""
        Public Property Langtext As String = ""
        Public Property Lieferant As String = ""
        Public Property LieferantAnrede As String = ""
        Public Property LieferantILN As String = ""
        Public Property LieferantLand As String = ""
        Public Property LieferantMatchcode As String = ""
        Public Property LieferantName1 As String = ""
        Public Property LieferantName2 As String = ""
        Public Property LieferantOrt As String = ""
        Public Property LieferantPlz As String = ""
        Public Property LieferantStrasse As String = ""
        Public Property LieferantZusatz As String = ""
        Public Property MaschinenNummer As String = ""
        Public Property StatusBearbeiter As String = ""
        Public Property Transporteinheit As String = ""
        ''' <summary>
        ''' Save writes this only when no VaterPalette object is set, and writes an empty value as
        ''' Nothing. Load reads it back through Nve.
        ''' </summary>
        Public Property VaterVersandeinheit As String = ""
    End Class

End Namespace
