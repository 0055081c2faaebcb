' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: pallet numbering, NVE/SSCC (serial shipping
' container code) building and formatting, EAN check digits, document kinds with pallets.
' An NVE has 18 digits: extension digit, company prefix (Betriebsnummer), pallet number, check digit.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Partial Public Class BasicFunctions

        Public Const NveLaenge As Integer = 18

        ''' <summary>The company's GS1 company prefix (abaPalettenEinstellungen); 0 when not set.</summary>
        Public Shared Function Betriebsnummer(mandant As Mandant) As Integer
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(Wert(mandant, "SELECT Betriebsnummer FROM abaPalettenEinstellungen WHERE Mandant = @Mandant"))
        End Function

        Private Shared Function Reserveziffer(mandant As Mandant) As Integer
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(Wert(mandant, "SELECT Reserveziffer FROM abaPalettenEinstellungen WHERE Mandant = @Mandant"))
        End Function

        ''' <summary>Digits left for the pallet number next to a company prefix of that many digits.</summary>
        Private Shared Function NummernStellen(prefix As String) As Integer
            Return NveLaenge - 2 - prefix.Length
        End Function

        ''' <summary>The pallet number as the digits it takes in the NVE (zero-padded).</summary>
        Public Shared Function FormatPalettennummer(mandant As Mandant, palId As Integer) As String
            Return palId.ToString().PadLeft(NummernStellen(Betriebsnummer(mandant).ToString()), "0"c)
        End Function

        ''' <summary>The NVE of a pallet number: with externalILN as company prefix when given, else the own one.</summary>
        Public Shared Function PalettenID2Versandeinheit(mandant As Mandant, palId As Integer, externalILN As Integer) As String
            Dim prefix = If(externalILN <> 0, externalILN, Betriebsnummer(mandant)).ToString()
            Dim ohnePz = Reserveziffer(mandant).ToString() & prefix & palId.ToString().PadLeft(NummernStellen(prefix), "0"c)
            If ohnePz.Length <> NveLaenge - 1 Then Return ""
            Dim pz As String = ""
            EANPruefzifferCalc(ohnePz, pz)
            Return ohnePz & pz
        End Function

        ''' <summary>The NVE as printed under the bar code: (00) extension, company prefix, number, check digit.</summary>
        Public Shared Function FormatVersandeinheit(mandant As Mandant, nve As String) As String
            Dim prefix = Betriebsnummer(mandant).ToString()
            If nve Is Nothing OrElse nve.Length <> NveLaenge OrElse Not nve.StartsWith(nve.Substring(0, 1) & prefix) Then Return nve
            Return "(00) " & nve.Substring(0, 1) & " " & prefix & " " & nve.Substring(1 + prefix.Length, NummernStellen(prefix)) & " " & nve.Substring(NveLaenge - 1)
        End Function

        ''' <summary>The pallet number digits of an own NVE; "" for an NVE of another company or with a wrong check digit.</summary>
        Public Shared Function Versandeinheit2Palettennummer(mandant As Mandant, nve As String) As String
            Dim prefix = Betriebsnummer(mandant).ToString()
            If nve Is Nothing OrElse nve.Length <> NveLaenge OrElse nve.Substring(1, prefix.Length) <> prefix Then Return ""
            If Not EANPruefzifferCheck(nve, Nothing) Then Return ""
            Return nve.Substring(1 + prefix.Length, NummernStellen(prefix))
        End Function

        ''' <summary>
        ''' The GS1 check digit (modulo 10, weights 3 and 1 from the right) of a digit string without
        ''' it. pz receives the digit; when pz already holds one, the result tells whether it fits.
        ''' False for empty or non-digit input.
        ''' </summary>
        Public Shared Function EANPruefzifferCalc(eannumber As String, ByRef pz As String) As Boolean
            If String.IsNullOrEmpty(eannumber) OrElse Not eannumber.All(Function(c) Char.IsDigit(c)) Then Return False
            Dim summe = 0
            For i = 0 To eannumber.Length - 1
                Dim ziffer = AscW(eannumber(eannumber.Length - 1 - i)) - AscW("0"c)
                summe += ziffer * If(i Mod 2 = 0, 3, 1)
            Next
            Dim berechnet = ((10 - summe Mod 10) Mod 10).ToString()
            Dim passt = String.IsNullOrEmpty(pz) OrElse pz = berechnet
            pz = berechnet
            Return passt
        End Function

        ''' <summary>Checks the last digit of a number (EAN, NVE) as its check digit.</summary>
        Public Shared Function EANPruefzifferCheck(number As String, errors As ApplicationStateInfo) As Boolean
            Dim pz As String = ""
            If number IsNot Nothing AndAlso number.Length >= 2 Then pz = number.Substring(number.Length - 1)
            If pz <> "" AndAlso EANPruefzifferCalc(number.Substring(0, number.Length - 1), pz) Then Return True
            If errors IsNot Nothing Then errors.AppendError(2001, "Prüfziffer der Nummer " & number & " ist falsch")
            Return False
        End Function

        ''' <summary>
        ''' The next pallet number of the company (host number range abaPalettennummer). Without a
        ''' company prefix, or when the number no longer fits the NVE, 0 and an error.
        ''' </summary>
        Public Shared Function GetNextPalettennummer(mandant As Mandant, arbeitsplatzNummer As Short, addIn As Object, silentValidation As Boolean, errors As ApplicationStateInfo) As Integer
            Dim prefix = Betriebsnummer(mandant)
            If prefix = 0 Then
                errors.AppendError(2002, "Keine Betriebsnummer für Versandeinheiten hinterlegt")
                Return 0
            End If
            Dim nr = mandant.GetTan("abaPalettennummer")
            If nr.ToString().Length > NummernStellen(prefix.ToString()) Then
                errors.AppendError(2003, "Nummernkreis der Versandeinheiten ist erschöpft")
                Return 0
            End If
            Return nr
        End Function

        ''' <summary>Stock effect of a document kind for pallets: -1 issue, 1 receipt, 0 none (abaPalettenVerhalten).</summary>
        Public Function BelegartLagerbuchungWirkung(mandant As Mandant, belegKennzeichen As String, erfassungsart As OLAbfITool90.AbfErfassungsart) As Short
            Return BehaviourConfigurationDataProvider.Create(mandant, belnetor.OfficeLine.Integration.TrackingEventType.Senderbeleg, belegKennzeichen, Nothing, "").LagerWirkung
        End Function

        ''' <summary>Whether pallets are entered with documents of the kind (a behaviour row exists).</summary>
        Public Function BelegartMitPalettenErfassung(mandant As Mandant, belegKennzeichen As String, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
            Return BehaviourConfigurationDataProvider.Exists(mandant, belnetor.OfficeLine.Integration.TrackingEventType.Senderbeleg, belegKennzeichen)
        End Function

        ''' <summary>Load carriers go with documents that move pallets in or out of stock.</summary>
        Public Shared Function BelegartMitLadungstraeger(mandant As Mandant, belegKennzeichen As String, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
            Return New BasicFunctions().BelegartLagerbuchungWirkung(mandant, belegKennzeichen, erfassungsart) <> 0
        End Function

        ''' <summary>The release state of a pallet; 0 (open) for an unknown pallet.</summary>
        Public Shared Function GetFreigabeStatusPalette(mandant As Mandant, nve As String, belegjahr As Short, bereich As Integer) As Short
            Return Sagede.Core.Tools.ConversionHelper.ToInt16(Wert(mandant, "SELECT FreigabeStatus FROM abaPaletten WHERE Mandant = @Mandant AND Versandeinheit = @p0 AND Belegjahr = @p1", nve, belegjahr))
        End Function

        Public Shared Function GetPalettenManager(mandant As Mandant, beleg As Beleg) As PalettenManager
            Dim eventType = If(beleg.Erfassungsart = 4100, belnetor.OfficeLine.Integration.TrackingEventType.Inventur, belnetor.OfficeLine.Integration.TrackingEventType.Senderbeleg)
            Dim m As New PalettenManager(mandant, BehaviourConfigurationDataProvider.Create(mandant, eventType, beleg.Kennzeichen, Nothing, ""), False)
            m.Beleg = beleg
            Return m
        End Function

        Public Shared Function GetPalettenManager(mandant As Mandant, buchung As LagerplatzBuchung) As PalettenManager
            Dim m As New PalettenManager(mandant, BehaviourConfigurationDataProvider.Create(mandant, belnetor.OfficeLine.Integration.TrackingEventType.Lagerbuchung, buchung.Bewegungsart, Nothing, ""), False)
            m.LagerBuchung = buchung
            Return m
        End Function

        Private Shared ReadOnly _container As New Dictionary(Of Beleg, LadungstraegerContainer)

        ''' <summary>The load carriers of a document, read once from abaBelegLadungstraeger.</summary>
        Public Shared Function GetLadungstraegerContainer(beleg As Beleg) As LadungstraegerContainer
            SyncLock _container
                If Not _container.ContainsKey(beleg) Then RenewLadungstraegerContainer(beleg)
                Return _container(beleg)
            End SyncLock
        End Function

        Public Shared Sub ResetLadungstraegerContainer(beleg As Beleg)
            SyncLock _container
                _container.Remove(beleg)
            End SyncLock
        End Sub

        Public Shared Sub RenewLadungstraegerContainer(beleg As Beleg)
            Dim c As New LadungstraegerContainer(beleg)
            If beleg.Handle <> 0 Then
                Using r = Cmd(beleg.Mandant, "SELECT * FROM abaBelegLadungstraeger WHERE Mandant = @Mandant AND BelID = @p0 AND Erfassungsart = @p1", beleg.Handle, CShort(beleg.Erfassungsart)).ExecuteReader()
                    While r.Read()
                        Dim lt As New Ladungstraeger(beleg.Mandant, CType(r.GetInt16("Typ"), PalettenEnum.Ladungstraegertyp), Nothing)
                        lt.Kennzeichen = r.GetString("Kennzeichen")
                        lt.Anzahl = r.GetInt32("Anzahl")
                        c.Ladungstraeger.Add(lt)
                    End While
                End Using
            End If
            SyncLock _container
                _container(beleg) = c
            End SyncLock
        End Sub

    End Class

End Namespace
