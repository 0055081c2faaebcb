' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: the plain values of a label job.
Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

    Partial Public Class EtikettenJob
        ''' <summary>
        ''' Every property in this class part has a plain type. Werte therefore stores each one by
        ''' its name in abaEtikettenJobWerte (unless NichtGespeichert lists it), so renaming a
        ''' property loses its stored value on Read.
        ''' </summary>
        Public Property VarianteProduktion As String = ""
        ''' <summary>
        ''' A head-row column, set by InitJobForAdminFa and copied to each pallet as
        ''' ProdAuftragNummer.
        ''' </summary>
        Public Property FaId As Integer
        Public Property PpsVkVerursacherBelPosId As Integer
        Public Property PpsVkVerursacherVorId As Integer
        Public Property Periode As Integer
        ''' <summary>
        ''' The only stored trace of the carrier; Read rebuilds the carrier from it.
        ''' </summary>
        Public Property LadungstraegerKennzeichen As String = ""
        ''' <summary>
        ''' Menge is expressed in the unit chosen by Mengeart.
        ''' </summary>
        Public Property Menge As Decimal
        ''' <summary>
        ''' The base quantity of one full pallet. Recalc derives the storage, trade and consumer
        ''' quantities and the weights from it.
        ''' </summary>
        Public Property MengeBasis As Decimal
        Public Property MengeLager As Decimal
        Public Property Mengeneinheit As String = ""
        Public Property Mengeart As Short
        Public Property MengeNks As Short
        ''' <summary>
        ''' SollMenge is entered in SollmengeArt; RefreshSollmengen derives SollMengeBasis and
        ''' SollmengeLager from it.
        ''' </summary>
        Public Property SollMenge As Decimal
        Public Property SollMengeBasis As Decimal
        Public Property SollmengeLager As Decimal
        Public Property SollmengeEinheit As String = ""
        Public Property SollmengeUmrechnung As Decimal
        Public Property SollmengeNks As Short
        Public Property MengeHandelseinheiten As Decimal
        Public Property MengeartHandelseinheit As Short
        ''' <summary>
        ''' Base units per trade unit. Every calculation that uses it takes 0 as 1.
        ''' </summary>
        Public Property MengeHandelseinheitUmrechnung As Decimal
        Public Property MengeHandelseinheitNks As Short
        Public Property MengeVerbrauchereinheiten As Decimal
        Public Property MengeartVerbrauchereinheit As Short
        ''' <summary>
        ''' A Double, unlike the other factors. It is converted with CDec in calculations, and 0
        ''' leaves the consumer quantities untouched.
        ''' </summary>
        Public Property MengeVerbrauchereinheitUmrechnung As Double
        Public Property MengeVerbrauchereinheitNks As Short
        Public Property MengeVerbrauchereinheitenJeHandelseinheit As Decimal
        Public Property Nettogewicht As Decimal
        Public Property BruttogewichtOhneLt As Decimal
        Public Property BruttogewichtMitLt As Decimal
        ''' <summary>
        ''' The carrier weight times its count, with a count of at least 1.
        ''' </summary>
        Public Property Taragewicht As Decimal
        ''' <summary>
        ''' Weights per base unit. Recalc and CreatePalette multiply them by the quantity.
        ''' </summary>
        Public Property GewichtBasisNetto As Decimal
        Public Property GewichtBasisBrutto As Decimal
        Public Property GewichtLmeNetto As Decimal
        Public Property GewichtLmeBrutto As Decimal
        Public Property GewichtVkNetto As Decimal
        Public Property GewichtVkBrutto As Decimal
        Public Property GewichtVpNetto As Decimal
        Public Property GewichtVpBrutto As Decimal
        Public Property MengeBasisEinheit As String = ""
        Public Property MengeBasisNks As Short
        Public Property MengeVkUmrechnung As Decimal
        Public Property MengeVkEinheit As String = ""
        Public Property MengeVkNks As Short
        ''' <summary>
        ''' Base units per storage unit. Faktor uses it for every quantity kind other than base.
        ''' </summary>
        Public Property MengeLagerUmrechnung As Decimal
        Public Property MengeLagerEinheit As String = ""
        Public Property MengeLagerNks As Short
        Public Property MengeVpUmrechnung As Decimal
        Public Property MengeVpEinheit As String = ""
        Public Property MengeVpNks As Short
        Public Property IstBeendet As Boolean
        Public Property IstFreigegeben As Boolean
        Public Property IstTemporaer As Boolean
        Public Property MehrprodZulaessig As Boolean
        Public Property MitChargenTmp As Boolean
        Public Property MitLagerfuehrungTmp As Boolean
        Public Property MitSerienNummerTmp As Boolean
        ''' <summary>
        ''' 1900-01-01 stands for no date; Clear resets both dates to that value.
        ''' </summary>
        Public Property Freigabedatum As Date = #1/1/1900#
        Public Property StatusDatum As Date = #1/1/1900#
        ''' <summary>
        ''' Stored as its underlying number, like every other enum in the value table.
        ''' </summary>
        Public Property AdminModeTmp As belviMex.PAL_ETI_ASSIST_MODES
        Public Property AnzahlIEKartonProLage As Integer
        Public Property AnzahlLagen As Integer
        Public Property BelIdEk As Integer
        Public Property BelIdVk As Integer
        Public Property KundeAdressNummer As Integer
        Public Property LieferantAdressNummer As Integer
        Public Property VorIdEk As Integer
        Public Property VorIdVk As Integer
        Public Property ZielLagerplatzId As Integer
        Public Property Arbeitsplatz As String = ""
        ''' <summary>
        ''' Set on release with an applicator and emptied by Beenden.
        ''' </summary>
        Public Property ArbeitsplatzAktiv As String = ""
        Public Property BelegnummerEk As String = ""
        Public Property BelegnummerVk As String = ""
        Public Property Bezeichnung1 As String = ""
        Public Property Bezeichnung2 As String = ""
        Public Property EANHandelseinheit As String = ""
        Public Property EANHandelseinheitIndustrie As String = ""
        Public Property EANVerbrauchereinheit As String = ""
        Public Property FreigegebenVon As String = ""
        Public Property Kunde As String = ""
        Public Property KundeAnrede As String = ""
        Public Property KundeIln As String = ""
        Public Property KundeLand As String = ""
        Public Property KundeMatchcode As String = ""
        Public Property KundeName1 As String = ""
        Public Property KundeName2 As String = ""
        Public Property KundeOrt As String = ""
        Public Property KundePlz As String = ""
        Public Property KundeStrasse As String = ""
        Public Property KundeZusatz As String = ""
        Public Property Lieferant As String = ""
        Public Property LieferantAnrede As String = ""
        Public Property LieferantIln As String = ""
        Public Property LieferantLand As String = ""
        Public Property LieferantMatchcode As String = ""
        Public Property LieferantName1 As String = ""
        Public Property LieferantName2 As String = ""
        Public Property LieferantOrt As String = ""
        Public Property LieferantPlz As String = ""
        Public Property LieferantStrasse As String = ""
        Public Property LieferantZusatz As String = ""
        Public Property MEHandelseinheit As String = ""
        Public Property MEVerbrauchereinheit As String = ""
        Public Property NveNummernkreis As String = ""
        Public Property ReferenzArtikelnummer As String = ""
        ''' <summary>
        ''' A count of the pallets still to make, held as text. It is empty while MengeBasis is 0.
        ''' </summary>
        Public Property Restpaletten As String = ""
        Public Property StatusBearbeiter As String = ""
        Public Property Ziellager As String = ""
        Public Property MengenAufteilungManuell As Boolean
        ''' <summary>
        ''' Not stored. It survives Clear and comes from Initialize.
        ''' </summary>
        Public Property SilentMode As Boolean
        Public Property Mitarbeiter As String = ""
        ''' <summary>
        ''' The shift CreatePalette uses when no shift id is passed.
        ''' </summary>
        Public Property SchichtId As Integer
    End Class

End Namespace
