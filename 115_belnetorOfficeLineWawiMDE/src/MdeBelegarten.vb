' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegarten, lookups of one MDE document type
' (abaMDEBelegarten) by its Kennzeichen; an unknown type answers Nothing/False/0.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegarten

        ''' <summary>
        ''' Each lookup in this class runs Laden, and so one query. A caller needing several values
        ''' of one type can call this once and read the properties.
        ''' </summary>
        Public Shared Function MdeBelegArt(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeBelegart
            Return Laden(man, belegkennzeichen)
        End Function
        ''' <summary>
        ''' Nothing for an unknown Kennzeichen. A NULL Bezeichnung column leaves whatever a new
        ''' MdeBelegart holds, because Laden skips NULL cells.
        ''' </summary>
        Public Shared Function MdeBelegartBezeichnung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As String
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.Bezeichnung)
        End Function
        ''' <summary>
        ''' Same rule as the Bezeichnung lookup: Nothing when the type is unknown.
        ''' </summary>
        Public Shared Function MdeBelegartStandardtext(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As String
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.Standardtext)
        End Function
        ''' <summary>
        ''' With a Boolean result, Nothing turns into False, so an unknown type and a stored 0 both
        ''' answer False. Every Boolean lookup below follows this rule.
        ''' </summary>
        Public Shared Function MdeBelegartIstVK(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstVKBeleg)
        End Function
        ''' <summary>
        ''' BelegAnlegen in MdeBuildAbfBelege reads the same IstEKBeleg column directly to choose
        ''' purchase over sales.
        ''' </summary>
        Public Shared Function MdeBelegartIstEK(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstEKBeleg)
        End Function
        Public Shared Function MdeBelegartIstBestellDispo(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstBestellDispo)
        End Function
        ''' <summary>
        ''' CreateBuildEngine tests this flag first, so a type that also sets IstKommissionierung or
        ''' IstLagerbewegung still gets the stock-take engine.
        ''' </summary>
        Public Shared Function MdeBelegartIstInventur(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstInventur)
        End Function
        Public Shared Function MdeBelegartIstLagerbewegung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstLagerbewegung)
        End Function
        Public Shared Function MdeBelegartIstSonderbeleg(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstSonderBeleg)
        End Function
        ''' <summary>
        ''' Filled from the column MultiBelegModus through Umbenannt. Any nonzero mode, for example
        ''' 2, reads as True.
        ''' </summary>
        Public Shared Function MdeBelegartIstMultibeleg(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstMultibeleg)
        End Function
        ''' <summary>
        ''' Second in the factory's order: it wins over the PPS, pallet-in-pallet and stock flags,
        ''' but not over IstInventur.
        ''' </summary>
        Public Shared Function MdeBelegartIstKommissionierung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstKommissionierung)
        End Function
        ''' <summary>
        ''' The factory sends both IstPPS and IstPpsRueckmeldung to the same production engine.
        ''' </summary>
        Public Shared Function MdeBelegartIstPPS(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstPPS)
        End Function
        Public Shared Function MdeBelegartIstPpsZeiterfassung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstPpsZeiterfassung)
        End Function
        Public Shared Function MdeBelegartIstPpsRueckmeldung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstPpsRueckmeldung)
        End Function
        Public Shared Function MdeBelegartIstPpsVerladungVK(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstPpsVerladungVK)
        End Function
        Public Shared Function MdeBelegartIstSollBeleg(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstSollBeleg)
        End Function
        Public Shared Function MdeBelegartIstOhneEmpfaenger(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstOhneEmpfaenger)
        End Function
        Public Shared Function MdeBelegartMitNachweisPflicht(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.MitNachweispflicht)
        End Function
        ''' <summary>
        ''' For an enum result, Nothing becomes the member with value 0, whatever its name. An
        ''' unknown type therefore reads like a stored 0. The same holds for
        ''' ZielbelegFortsetzenModus, OnlineKommissionierungModus and PalInPalWirkung below.
        ''' </summary>
        Public Shared Function MdeBelegartMengePalettenAenderbarModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MdeMengePalettenAenderbarModus
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.MengePalettenAenderbarModus)
        End Function
        Public Shared Function MdeBelegartIstDruckQuellPalettenetikett(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstDruckQuellPalettenetikett)
        End Function
        Public Shared Function MdeBelegartIstDruckZielPalettenetikett(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstDruckZielPalettenetikett)
        End Function
        Public Shared Function MdeBelegartIstDruckPalettenProtokoll(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstDruckPalettenProtokoll)
        End Function
        Public Shared Function MdeBelegartZielbelegFortsetzenModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MdeZielbelegFortsetzenModus
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.ZielbelegFortsetzenModus)
        End Function
        Public Shared Function MdeBelegartOnlineKommissionierungModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MdeOnlineKommissionierungModus
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.OnlineKommissionierungModus)
        End Function
        Public Shared Function MdeBelegartMitPositionsReferenzen(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.MitPositionsReferenzen)
        End Function
        Public Shared Function MdeBelegartMitUserFields(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.MitUserFields)
        End Function
        ''' <summary>
        ''' A String result, so an unknown type gives Nothing rather than an empty string.
        ''' </summary>
        Public Shared Function MdeFolgeBelegart(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As String
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.MdeFolgeBelegart)
        End Function
        ''' <summary>
        ''' The column PruefPalInBest reaches this property through the Umbenannt map in Laden. CInt
        ''' gives its number, and an unknown type gives 0.
        ''' </summary>
        Public Shared Function MdePruefModePalInBest(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Integer
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, CInt(art.MdePruefModePalInBest))
        End Function
        ''' <summary>
        ''' Short result: an unknown type answers 0, the same as a stored 0.
        ''' </summary>
        Public Shared Function MdeBelegartSollChargenModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Short
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.SollChargenModus)
        End Function
        ''' <summary>
        ''' When no earlier flag matched, the factory chooses the pallet-in-pallet engine for any
        ''' value other than MDE_PAL_IN_PAL_KEINE.
        ''' </summary>
        Public Shared Function MdeBelegartPalInPalWirkung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MDE_MODES_PAL_IN_PAL_WIRKUNG
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, art.PalInPalWirkung)
        End Function
        ''' <summary>
        ''' CShort turns MengeArt into a Short. A value outside -32768 to 32767 throws
        ''' OverflowException instead of answering.
        ''' </summary>
        Public Shared Function glMdeBelegartMengeArt(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Short
            Dim art = Laden(man, belegkennzeichen)
            Return If(art Is Nothing, Nothing, CShort(art.MengeArt))
        End Function
        ''' <summary>
        ''' Same pattern as the lookups above; only the parameter names differ.
        ''' </summary>
        Public Shared Function MdeBelegartIstVersandVK(oMan As Sagede.OfficeLine.Engine.Mandant, sBelegkennzeichen As String) As Boolean
            Dim art = Laden(oMan, sBelegkennzeichen)
            Return If(art Is Nothing, Nothing, art.IstVersandVK)
        End Function

    End Class

End Namespace
