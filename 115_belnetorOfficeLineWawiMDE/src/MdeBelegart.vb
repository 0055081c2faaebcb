' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegart.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegart

        ''' <summary>
        ''' The kind of quantity for documents of this type, as an MdeEnum value.
        ''' </summary>
        Public Property MengeArt As MdeEnum.MDE_MENGEART
        ''' <summary>
        ''' A string key and a display name of the document type.
        ''' </summary>
        Public Property Kennzeichen As String
        Public Property Bezeichnung As String
        ''' <summary>
        ''' Boolean flags marking the business area a document type belongs to.
        ''' </summary>
        Public Property IstVKBeleg As Boolean
        Public Property IstEKBeleg As Boolean
        Public Property IstBestellDispo As Boolean
        Public Property IstLagerbewegung As Boolean
        Public Property IstInventur As Boolean
        Public Property IstPPS As Boolean
        Public Property IstPpsZeiterfassung As Boolean
        Public Property Aktiv As Boolean
        Public Property Referenzfeld As String
        Public Property Standardtext As String
        Public Property IstMultibeleg As Boolean
        Public Property IstOhneEmpfaenger As Boolean
        Public Property MitNachweispflicht As Boolean
        Public Property IstLagerumbuchung As Boolean
        Public Property BestandsWirkung As Short
        Public Property StandardBelegartKennzeichen As String
        Public Property StandardBelegartBezeichnung As String
        Public Property IstSammelbeleg As Boolean
        Public Property IstAutoverarbeiten As Boolean
        ''' <summary>
        ''' Typed String although the other switches here are Boolean, so callers compare text.
        ''' </summary>
        Public Property bMitTransporteinheit As String
        Public Property MaxAnzahlPositionen As Integer
        Public Property MengePalettenAenderbarModus As MdeEnum.MdeMengePalettenAenderbarModus
        Public Property IstDruckQuellPalettenetikett As Boolean
        Public Property IstDruckZielPalettenetikett As Boolean
        Public Property IstDruckPalettenProtokoll As Boolean
        Public Property IstSonderBeleg As Boolean
        Public Property IstKommissionierung As Boolean
        Public Property IstPpsRueckmeldung As Boolean
        Public Property IstNeuePaletteAnlegenZulaessig As Boolean
        Public Property IstSollBeleg As Boolean
        ''' <summary>
        ''' Mode settings for target documents, kept as MdeEnum values.
        ''' </summary>
        Public Property SollbelegSperrModus As MdeEnum.SollbelegSperrModus
        Public Property ZielbelegFortsetzenModus As MdeEnum.MdeZielbelegFortsetzenModus
        Public Property OnlineKommissionierungModus As MdeEnum.MdeOnlineKommissionierungModus
        Public Property MitPositionsReferenzen As Boolean
        Public Property IstPalettenLagerplatzAktualisieren As Boolean
        Public Property IstVerteiltePalettenZusammenfassen As Boolean
        Public Property IstSeriennummernInPalettenEinfuegen As Boolean
        Public Property MitUserFields As Boolean
        Public Property IstPpsVerladungVK As Boolean
        Public Property IstVerarbeitungNoOperation As Boolean
        Public Property MdeFolgeBelegart As String
        ''' <summary>
        ''' Typed Object, so it holds whatever value is assigned without conversion.
        ''' </summary>
        Public Property MdePruefModePalInBest As Object
        Public Property ExportDefinitioId As Integer
        Public Property SollChargenModus As Short
        Public Property PalInPalWirkung As MdeEnum.MDE_MODES_PAL_IN_PAL_WIRKUNG
        Public Property Command As String
        Public Property MitPalettenSplit As Boolean
        Public Property DefaultZiellagerplatzID As Integer
        Public Property OnlineProduktionModus As MdeEnum.MdeOnlineProduktionModus
        ''' <summary>
        ''' Separate bill-of-materials modes are kept for PSL, HSL and RL.
        ''' </summary>
        Public Property StuecklistenModusPSL As MdeEnum.MdeStuecklistenModes
        Public Property StuecklistenModusHSL As MdeEnum.MdeStuecklistenModes
        Public Property StuecklistenModusRL As MdeEnum.MdeStuecklistenModes
        Public Property IstVersandVK As Boolean
        ''' <summary>
        ''' A Short value, not a Boolean flag.
        ''' </summary>
        Public Property Reservierung As Short

    End Class

End Namespace
