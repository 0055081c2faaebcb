' Own package belnetor.OfficeLine.Wawi.RENROZO.Basic: the plain values of a label configuration.
Namespace belnetor.OfficeLine.Wawi.RENROZO.Basic

    Partial Public Class EtikettenConfig
        ''' <summary>
        ''' Every String property here starts as "" and not Nothing, so text such as Artikelnummer
        ''' can be concatenated, as ValidatePalettenEtikett does, without a null check; two new
        ''' configurations also come out Equal because every default matches.
        ''' </summary>
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungId As Integer
        Public Property Bezeichnung1 As String = ""
        Public Property Bezeichnung2 As String = ""
        Public Property ChargennummerManuelleEingabe As Short
        Public Property ChargennummerPraefix As String = ""
        Public Property ChargennummerRegel As Integer
        Public Property ChargennummerSuffix As String = ""
        ''' <summary>
        ''' MitChargen tests this value for &lt;&gt; 0 and not for = 1, so 2 or -1 switch batches on
        ''' just as 1 does.
        ''' </summary>
        Public Property Chargenpflicht As Short
        Public Property ChargenSonderregel As String = ""
        Public Property ChargenwechselJeFertigungsauftrag As Short
        Public Property ChargenwechselNachDatumswechsel As Short
        ''' <summary>
        ''' Decimal is not a .NET primitive type, so Werte lists it by name; without that the
        ''' Decimal amounts of this class would take no part in Equals.
        ''' </summary>
        Public Property ChargenwechselNachMenge As Decimal
        Public Property ChargenwechselNachMengeDiff As Decimal
        Public Property ChargenwechselNachSchicht As Short
        Public Property ChargenwechselNachZeit As Decimal
        Public Property ChargenwechselNachZeitME As String = ""
        Public Property CUinVKME As Decimal
        Public Property EANHandelseinheit As String = ""
        Public Property EANPalette As String = ""
        Public Property EANUnterVP As String = ""
        Public Property FAChargeOhneMHDWechsel As Boolean
        Public Property GewichtBasisBrutto As Decimal
        Public Property GewichtBasisNetto As Decimal
        Public Property GewichtLMEBrutto As Decimal
        Public Property GewichtLMENetto As Decimal
        Public Property GewichtVKBrutto As Decimal
        Public Property GewichtVKNetto As Decimal
        Public Property GewichtVPBrutto As Decimal
        Public Property GewichtVPNetto As Decimal
        Public Property HandelseinheitME As String = ""
        Public Property IstChargeOhneMHD As Boolean
        Public Property IstPalettenArtikel As Boolean
        Public Property IstScannerMHDAutovergabe As Boolean
        Public Property Kto As String = ""
        Public Property Lagen As Short
        Public Property Matchcode As String = ""
        Public Property MehrproduktionZulaessig As Boolean
        Public Property MengeartHandelseinheit As Short
        Public Property MengeArtHandelseinheitDefined As Boolean
        Public Property MengeartVerbrauchereinheit As Short
        Public Property MengeArtVerbrauchereinheitDefined As Boolean
        Public Property MengeBasisEinheit As String = ""
        Public Property MengeBasisNKS As Short
        Public Property MengeLagerEinheit As String = ""
        Public Property MengeLagerNKS As Short
        Public Property MengeLagerUmrechnung As Decimal
        Public Property MengeVKEinheit As String = ""
        Public Property MengeVKNKS As Short
        Public Property MengeVKUmrechnung As Decimal
        Public Property MengeVPEinheit As String = ""
        Public Property MengeVPNKS As Short
        Public Property MengeVPUmrechnung As Decimal
        Public Property MHD As Integer
        Public Property MHDaufTagImMonat As Short
        Public Property MHDaufWochentag As Short
        Public Property MHDManuelleEingabe As Short
        Public Property MHDmax As Integer
        Public Property MHDME As String = ""
        Public Property MHDSonderregel As String = ""
        ''' <summary>
        ''' MitSeriennummern is True for any value other than 0, the same rule Chargenpflicht
        ''' follows for batches.
        ''' </summary>
        Public Property Nachweispflicht As Short
        Public Property NVENummernkreis As String = ""
        Public Property PaletteMengeIstAenderbar As Boolean
        ''' <summary>
        ''' ValidatePalettenEtikett needs PalettenetikettName to be non-empty and this count to be
        ''' at least 1; the default 0 fails, and when an error collection is passed error 7001 is
        ''' added to it.
        ''' </summary>
        Public Property PalettenetikettAnzahl As Integer
        Public Property PalettenetikettAnzahlVk As Integer
        Public Property PalettenetikettDrucker As String = ""
        Public Property PalettenetikettDruckerVk As String = ""
        Public Property PalettenetikettMitChargendialog As Boolean
        Public Property PalettenetikettName As String = ""
        Public Property PalettenetikettNameVk As String = ""
        Public Property VaterPalettenEtikettDrucker As String = ""
        Public Property VaterPalettenEtikettName As String = ""
        ''' <summary>
        ''' The default 0 means no picking bin: PickPlatz then returns "" and does not query
        ''' KHKLagerplaetze.
        ''' </summary>
        Public Property PickPlatzID As Integer
        Public Property PreisHandelseinheit1 As Decimal
        Public Property ProbenetikettAnzahl As Short
        Public Property ProbenetikettBericht As String = ""
        Public Property ProbenetikettDrucker As String = ""
        Public Property StckLage As Short
        Public Property UmrechnungHandelseinheit As Decimal
        Public Property UmrechnungPaletteVerbraucherVP As Decimal
        ''' <summary>
        ''' Unlike the other conversion factors this one is a Double; Double counts as primitive, so
        ''' Werte still includes it and Equals compares the two values with Object.Equals.
        ''' </summary>
        Public Property UmrechnungVerbrauchereinheit As Double
        Public Property VerbraucherEinheitME As String = ""
        Public Property VerweildauerEndverbraucher As Integer
        Public Property VerweildauerHersteller As Integer
        Public Property VerweildauerVerkaufsstelle As Integer
        Public Property VerweildauerZentrallager As Integer
        Public Property VPVKUmrechnung As Decimal
        ''' <summary>
        ''' As a writable Boolean this flag is one of the values Werte returns, so two
        ''' configurations that differ only here are not Equal.
        ''' </summary>
        Public Property MengenDirty As Boolean
        Public Property LageHoehe As Decimal
        Public Property ChargenProbeJePalette As Short
        Public Property ChargenProbeJePaletteWdhTyp As String = ""
        Public Property ChargenwechselWEFortsetzen As Boolean
        Public Property ChargeSofortFreigeben As Boolean
        Public Property DruckModusAnalysezertifikat As Short
        Public Property IstMengenAufteilungManuell As Boolean
        ''' <summary>
        ''' Date is one of the types Werte lists, so this value takes part in Equals; its default is
        ''' 1 January 1900, not Date.MinValue.
        ''' </summary>
        Public Property MHDVorlageDatum As Date = #1/1/1900#
        Public Property MitChargenAnalysenEK As Boolean
        Public Property MitChargenAnalysenVK As Boolean
        Public Property MitQSPruefung As Boolean
        Public Property PalettenetikettAnzahl2 As Integer
        Public Property PalettenetikettDrucker2 As String = ""
        Public Property PalettenetikettName2 As String = ""
        Public Property PAO As Short
        Public Property PAOHinweis As String = ""
        Public Property PAOME As String = ""
        Public Property QSPruefungSperrgrund As String = ""
        Public Property VerweildauerModus As Short
        Public Property MitVaterPalettenEtikett As Boolean
        Public Property VaterPalettenEtikettAnzahl As Integer
        Public Property VaterPalettenEtikettLadungstraegerKz As String = ""
        ''' <summary>
        ''' Every property in this part is a value type or a string, so Clone's MemberwiseClone
        ''' gives a copy whose plain values change on their own; only the Ladungstraeger and
        ''' Lagentrenner references stay shared, and Werte leaves these two interface-typed
        ''' properties out of Equals.
        ''' </summary>
        Public Property VaterPalettenEtikettMitVorschau As Boolean
    End Class

End Namespace
