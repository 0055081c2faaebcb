' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegarten.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegarten

        Public Shared Function MdeBelegArt(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeBelegart
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartBezeichnung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartStandardtext(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstVK(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstEK(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstBestellDispo(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstInventur(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstLagerbewegung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstSonderbeleg(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstMultibeleg(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstKommissionierung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstPPS(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstPpsZeiterfassung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstPpsRueckmeldung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstPpsVerladungVK(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstSollBeleg(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstOhneEmpfaenger(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartMitNachweisPflicht(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartMengePalettenAenderbarModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MdeMengePalettenAenderbarModus
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstDruckQuellPalettenetikett(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstDruckZielPalettenetikett(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstDruckPalettenProtokoll(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartZielbelegFortsetzenModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MdeZielbelegFortsetzenModus
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartOnlineKommissionierungModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MdeOnlineKommissionierungModus
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartMitPositionsReferenzen(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartMitUserFields(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeFolgeBelegart(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As String
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdePruefModePalInBest(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Integer
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartSollChargenModus(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Short
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartPalInPalWirkung(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeEnum.MDE_MODES_PAL_IN_PAL_WIRKUNG
            Throw New NotImplementedException()
        End Function
        Public Shared Function glMdeBelegartMengeArt(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As Short
            Throw New NotImplementedException()
        End Function
        Public Shared Function MdeBelegartIstVersandVK(oMan As Sagede.OfficeLine.Engine.Mandant, sBelegkennzeichen As String) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
