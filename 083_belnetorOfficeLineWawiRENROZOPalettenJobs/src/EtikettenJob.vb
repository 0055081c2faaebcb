' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: a label job. It is set up for an
' article (customer, quantities, load carrier, packing scheme from the label configuration), released
' to the label station, creates the pallets with their labels and is ended. Stored in
' abaEtikettenJobs (head) and abaEtikettenJobWerte (plain values).
Imports System.Globalization
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Integration
Imports belnetor.OfficeLine.Wawi.RENROZO.Basic
Imports Conv = Sagede.Core.Tools.ConversionHelper

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

    Partial Public Class EtikettenJob

        ''' <summary>
        ''' Raised at the end of CreatePalette with the new pallet's NVE and document year.
        ''' </summary>
        Public Event PaletteCreated(sender As Object, e As PaletteCreatedEventArgs)

        Public Property Mandant As Mandant
        ''' <summary>
        ''' Read-only, so the object is never replaced; Clear empties it instead.
        ''' </summary>
        Public ReadOnly Property Errors As New ApplicationStateInfo
        Public Property JobId As Integer
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungId As Integer
        Public Property SollmengeArt As OLSysIInterop90.AbfMengenEnum
        Public Property Ladungstraeger As Ladungstraeger
        Public Property Lagentrenner As LadungstraegerCollection
        Public Property Config As EtikettenConfig
        Public Property Beleg As Beleg
        Public Property Pos As BelegPosition
        Public Property LagerPos As LagerPosition
        Public Property VaterPalette As Palette
        ''' <summary>
        ''' Created by Initialize and kept across Clear.
        ''' </summary>
        Public Property PalettenManager As PalettenManager
        Public ReadOnly Property UserProperties As New UserDefinedFieldCollection
        ''' <summary>Pallets this job created since it was read.</summary>
        Public ReadOnly Property Paletten As New List(Of Palette)

        ''' <summary>
        ''' Computed on each read from today's calendar year; it is not stored.
        ''' </summary>
        Public ReadOnly Property Belegjahr As Short
            Get
                Return CShort(Date.Today.Year)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the Value of the named field in UserProperties.
        ''' </summary>
        Public Property UserDefinedProperty(name As String) As Object
            Get
                Return UserProperties(name).Value
            End Get
            Set(value As Object)
                UserProperties(name).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Must run before any other member, because they all use Mandant and PalettenManager. The
        ''' manager is created with the behaviour configuration for the labelling tracking event.
        ''' </summary>
        Public Sub Initialize(mandant As Mandant, silentMode As Boolean)
            Me.Mandant = mandant
            Me.SilentMode = silentMode
            PalettenManager = New PalettenManager(mandant, BehaviourConfigurationDataProvider.Create(mandant, TrackingEventType.Etikettierung, "", Nothing, ""), silentMode)
        End Sub

        Public Sub Clear()
            ' These three values are saved and restored because the reflection loop below would
            ' reset them as well.
            Dim man = Mandant, silent = SilentMode, manager = PalettenManager
            ' Every writable, non-indexed property is reset: strings to "", dates to 1900-01-01,
            ' value types to their default, and everything else to Nothing.
            For Each p In GetType(EtikettenJob).GetProperties().Where(Function(x) x.CanWrite AndAlso x.GetIndexParameters().Length = 0)
                If p.PropertyType Is GetType(String) Then
                    p.SetValue(Me, "", Nothing)
                ElseIf p.PropertyType Is GetType(Date) Then
                    p.SetValue(Me, #1/1/1900#, Nothing)
                ElseIf p.PropertyType.IsValueType Then
                    p.SetValue(Me, Activator.CreateInstance(p.PropertyType), Nothing)
                Else
                    p.SetValue(Me, Nothing, Nothing)
                End If
            Next
            Mandant = man : SilentMode = silent : PalettenManager = manager
            ' Read-only members are outside the loop, so they are emptied explicitly.
            Errors.Clear()
            Paletten.Clear()
        End Sub

        Public Sub SetTan()
            ' Only a job without an id draws one, so repeated Saves keep the same JobId.
            If JobId = 0 Then JobId = Mandant.GetTan("abaEtikettenJobs")
        End Sub

#Region "Stammdaten"
        ''' <summary>Sets the article and takes over its label configuration; False when it does not exist.</summary>
        Public Function SetArtikel(artikelnummer As String, auspraegungId As Integer) As Boolean
            ' Only the article number is checked; the variant id is taken as given.
            Using r = Cmd(Mandant, "SELECT Bezeichnung1, Lagermengeneinheit FROM KHKArtikel WHERE Mandant = @Mandant AND Artikelnummer = @p0", artikelnummer).ExecuteReader()
                If Not r.Read() Then
                    Errors.AppendError(7101, "Artikel " & artikelnummer & " nicht vorhanden")
                    Return False
                End If
                Me.Artikelnummer = artikelnummer
                Me.AuspraegungId = auspraegungId
                Bezeichnung1 = r.GetString("Bezeichnung1")
                MengeBasisEinheit = r.GetString("Lagermengeneinheit")
                ' The storage unit starts out as the base unit; the conversion factor comes from
                ' the configuration.
                MengeLagerEinheit = MengeBasisEinheit
            End Using
            ' The configuration lookup passes Kunde, so setting the customer first selects the
            ' customer's configuration.
            ConfigUebernehmen(EtikettenConfigDataProvider.GetConfig(Mandant, artikelnummer, auspraegungId, Kunde, True, True))
            Return True
        End Function

        Private Sub ConfigUebernehmen(c As EtikettenConfig)
            Config = c
            ' A missing configuration leaves every other value as it was.
            If c Is Nothing Then Return
            ' The article's description is kept unless the configuration brings its own.
            If c.Bezeichnung1 <> "" Then Bezeichnung1 = c.Bezeichnung1
            Bezeichnung2 = c.Bezeichnung2
            AnzahlLagen = c.Lagen
            AnzahlIEKartonProLage = c.StckLage
            ' A conversion factor of 0 from the configuration is stored as 1.
            MengeHandelseinheitUmrechnung = If(c.UmrechnungHandelseinheit = 0D, 1D, c.UmrechnungHandelseinheit)
            MengeLagerUmrechnung = If(c.MengeLagerUmrechnung = 0D, 1D, c.MengeLagerUmrechnung)
            MengeVkUmrechnung = c.MengeVKUmrechnung
            GewichtBasisNetto = c.GewichtBasisNetto
            GewichtBasisBrutto = c.GewichtBasisBrutto
            EANHandelseinheit = c.EANHandelseinheit
            NveNummernkreis = c.NVENummernkreis
            MehrprodZulaessig = c.MehrproduktionZulaessig <> 0
            MitChargenTmp = c.MitChargen
            MitSerienNummerTmp = c.MitSeriennummern
            MengenAufteilungManuell = c.IstMengenAufteilungManuell <> 0
            ' The carrier is set through SetLadungstraeger so its Kennzeichen and the tare weight
            ' are updated.
            If c.Ladungstraeger IsNot Nothing Then SetLadungstraeger(DirectCast(c.Ladungstraeger, Ladungstraeger))
            If c.Lagentrenner IsNot Nothing Then Lagentrenner = DirectCast(c.Lagentrenner, LadungstraegerCollection)
            ' Runs last, once layers, cartons and the trade unit are set. For example, 5 × 8 × 6
            ' gives a MengeBasis of 240.
            RecalcPackschema()
        End Sub

        Private Function Konto(kto As String, ByRef adresse As Integer) As Boolean
            Dim a = Wert(Mandant, "SELECT Adresse FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @p0", kto)
            ' A missing result only counts as an unknown account when the count is also 0. An
            ' existing account without an address goes on to Conv.ToInt32 with an empty value.
            If a Is Nothing AndAlso Wert(Mandant, "SELECT COUNT(*) FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @p0", kto).ToString() = "0" Then
                Errors.AppendError(7102, "Konto " & kto & " nicht vorhanden")
                Return False
            End If
            adresse = Conv.ToInt32(a)
            Return True
        End Function

        ''' <summary>Sets the customer; the label configuration of the account goes over the article's.</summary>
        Public Function SetKunde(kto As String) As Boolean
            Dim adresse As Integer
            If Not Konto(kto, adresse) Then Return False
            Kunde = kto
            KundeAdressNummer = adresse
            ' The account's configuration values are merged into the current configuration and
            ' applied again, so they override the article's.
            If Config IsNot Nothing Then
                EtikettenConfigDataProvider.RefreshConfigKonto(Mandant, Config, kto)
                ConfigUebernehmen(Config)
            End If
            Return True
        End Function

        Public Function SetLieferant(kto As String) As Boolean
            Dim adresse As Integer
            If Not Konto(kto, adresse) Then Return False
            Lieferant = kto
            LieferantAdressNummer = adresse
            Return True
        End Function

        ''' <summary>
        ''' Sets the address number without any check.
        ''' </summary>
        Public Function SetAdresse(adresse As Integer, kunde As Boolean) As Boolean
            If kunde Then KundeAdressNummer = adresse Else LieferantAdressNummer = adresse
            Return True
        End Function

        Public Function SetLadungstraeger(lt As Ladungstraeger) As Boolean
            Ladungstraeger = lt
            LadungstraegerKennzeichen = If(lt Is Nothing, "", lt.Kennzeichen)
            ' Recalc updates the tare weight and the gross weight with carrier.
            Recalc()
            Return True
        End Function

        ''' <summary>The carrier from its master data; False when it does not exist.</summary>
        Public Function SetLadungstraeger(kennzeichen As String) As Boolean
            ' An empty Kennzeichen removes the carrier.
            If String.IsNullOrEmpty(kennzeichen) Then Return SetLadungstraeger(CType(Nothing, Ladungstraeger))
            Dim lt As New Ladungstraeger(Mandant, PalettenEnum.Ladungstraegertyp.Ladungstraeger, Nothing)
            ' Only an InvalidOperationException is turned into error 7103; other exceptions
            ' propagate.
            Try
                LadungstraegerDataProvider.LoadLadungstraeger(Mandant, lt, kennzeichen)
            Catch ex As InvalidOperationException
                Errors.AppendError(7103, ex.Message)
                Return False
            End Try
            Return SetLadungstraeger(lt)
        End Function

        Public Function SetLagentrenner(col As LadungstraegerCollection) As Boolean
            Lagentrenner = col
            Return True
        End Function

        Public Function SetLagentrenner(kennzeichen As String) As Boolean
            If String.IsNullOrEmpty(kennzeichen) Then Return SetLagentrenner(CType(Nothing, LadungstraegerCollection))
            Dim lt As New Ladungstraeger(Mandant, PalettenEnum.Ladungstraegertyp.Lagentrenner, Nothing)
            Try
                LagentrennerDataProvider.LoadLagentrenner(Mandant, lt, kennzeichen)
            Catch ex As InvalidOperationException
                Errors.AppendError(7103, ex.Message)
                Return False
            End Try
            ' One separator per layer, at least one. For example, 5 layers give 5 separators and 0
            ' layers give 1, so AnzahlLagen must be set before this call.
            lt.Anzahl = Math.Max(1, AnzahlLagen)
            Return SetLagentrenner(New LadungstraegerCollection() From {lt})
        End Function

        ''' <summary>The customer of the sales line that caused the production order.</summary>
        Public Sub ReadFaVerursacherVkAdresse()
            ' Without a causing sales line, nothing is done.
            If PpsVkVerursacherBelPosId = 0 Then Return
            Dim kto = Wert(Mandant, "SELECT b.A0Empfaenger FROM KHKVKBelegePositionen p INNER JOIN KHKVKBelege b ON b.Mandant = p.Mandant AND b.BelID = p.BelID WHERE p.Mandant = @Mandant AND p.BelPosID = @p0", PpsVkVerursacherBelPosId)
            ' The recipient of that sales document becomes the customer, which also refreshes the
            ' configuration.
            If kto IsNot Nothing Then SetKunde(CStr(kto))
        End Sub

        Public Sub RefreshKundenArtikel(vk As Boolean, artikelnummer As String, auspraegungId As Integer, kunde As String)
            ' When vk is False, the kunde argument is used as the supplier account.
            If vk Then SetKunde(kunde) Else SetLieferant(kunde)
            ' The article is reloaded only when it changes. Because this runs after the customer
            ' is set, a reload picks the customer's configuration.
            If artikelnummer <> Me.Artikelnummer OrElse auspraegungId <> Me.AuspraegungId Then SetArtikel(artikelnummer, auspraegungId)
        End Sub
#End Region

#Region "Mengen"
        ''' <summary>Base units per unit of the quantity kind (entered quantities are storage units).</summary>
        Private Function Faktor(mengeart As OLSysIInterop90.AbfMengenEnum) As Decimal
            ' Base quantities count 1. Every other kind counts MengeLagerUmrechnung base units,
            ' with 0 taken as 1; at 24, for example, 2 units give 48 base units.
            If mengeart = OLSysIInterop90.AbfMengenEnum.olMengeBasis Then Return 1D
            Return If(MengeLagerUmrechnung = 0D, 1D, MengeLagerUmrechnung)
        End Function

        Public Sub SetSollmenge(menge As Decimal, mengeart As OLSysIInterop90.AbfMengenEnum)
            SollMenge = menge
            SollmengeArt = mengeart
            RefreshSollmengen()
        End Sub

        Public Sub SetSollmengeArt(mengeart As OLSysIInterop90.AbfMengenEnum)
            ' Keeps the base target and re-expresses it in the new kind, rounded to 6 decimals.
            SollMenge = Math.Round(SollMengeBasis / Faktor(mengeart), 6)
            SollmengeArt = mengeart
            RefreshSollmengen()
        End Sub

        ''' <summary>Target quantity in base and storage units and the pallets still to make.</summary>
        Public Sub RefreshSollmengen()
            SollmengeUmrechnung = Faktor(SollmengeArt)
            ' SollMenge times the factor of its kind gives the base target.
            SollMengeBasis = SollMenge * SollmengeUmrechnung
            SollmengeLager = Math.Round(SollMengeBasis / Faktor(OLSysIInterop90.AbfMengenEnum.olMengeErfassung), 6)
            SollmengeEinheit = If(SollmengeArt = OLSysIInterop90.AbfMengenEnum.olMengeBasis, MengeBasisEinheit, MengeLagerEinheit)
            ' Ceiling of (base target minus the base quantity on the job's pallets) divided by
            ' MengeBasis. For example, (1000 − 480) / 480 rounds up to 2. Once the target is met,
            ' the result is 0 or negative.
            Restpaletten = If(MengeBasis > 0D, CStr(Math.Ceiling((SollMengeBasis - Paletten.Sum(Function(p) p.Positionen.Sum(Function(x) x.MengeBasis))) / MengeBasis)), "")
        End Sub

        ''' <summary>
        ''' Has the same effect as RefreshSollmengen.
        ''' </summary>
        Public Sub RefreshSollmengen2()
            RefreshSollmengen()
        End Sub

        Public Sub SetMenge(menge As Decimal, mengeart As OLSysIInterop90.AbfMengenEnum)
            Me.Menge = menge
            Me.Mengeart = mengeart
            ' Derives the base quantity from the entered quantity and its kind, then recalculates.
            MengeBasis = menge * Faktor(mengeart)
            Recalc()
        End Sub

        Public Sub SetMengeArt(mengeart As OLSysIInterop90.AbfMengenEnum)
            Me.Mengeart = mengeart
            ' Keeps the base quantity and re-expresses Menge in the new kind.
            Menge = Math.Round(MengeBasis / Faktor(mengeart), 6)
            Recalc()
        End Sub

        Public Sub SetMengeartHandelseinheit(mengeart As OLSysIInterop90.AbfMengenEnum)
            MengeartHandelseinheit = mengeart
            Recalc()
        End Sub

        ''' <summary>
        ''' Empty or zero arguments keep the previous unit, count per trade unit and conversion.
        ''' </summary>
        Public Sub SetMengeartVerbrauchereinheit(mengeart As Short, mengeneinheit As String, jeHandelseinheit As Decimal, umrechnung As Double)
            MengeartVerbrauchereinheit = mengeart
            If Not String.IsNullOrEmpty(mengeneinheit) Then MEVerbrauchereinheit = mengeneinheit
            If jeHandelseinheit <> 0D Then MengeVerbrauchereinheitenJeHandelseinheit = jeHandelseinheit
            If umrechnung <> 0R Then MengeVerbrauchereinheitUmrechnung = umrechnung
            Recalc()
        End Sub

        Public Sub SetMengeVerbrauchereinheit(menge As Decimal, mengeart As Short, mengeneinheit As String, jeHandelseinheit As Decimal, umrechnung As Double)
            SetMengeartVerbrauchereinheit(mengeart, mengeneinheit, jeHandelseinheit, umrechnung)
            ' Consumer units times their conversion, with 0 taken as 1, give the base quantity.
            MengeBasis = menge * CDec(If(MengeVerbrauchereinheitUmrechnung = 0R, 1.0R, MengeVerbrauchereinheitUmrechnung))
            Menge = Math.Round(MengeBasis / Faktor(Mengeart), 6)
            Recalc()
        End Sub

        ''' <summary>Storage, trade and consumer units and the weights from the base quantity.</summary>
        Public Sub Recalc()
            ' All values derive from MengeBasis. Each division uses a factor of at least a nonzero
            ' value, because every 0 factor is taken as 1.
            MengeLager = Math.Round(MengeBasis / Faktor(OLSysIInterop90.AbfMengenEnum.olMengeErfassung), 6)
            MengeHandelseinheiten = Math.Round(MengeBasis / If(MengeHandelseinheitUmrechnung = 0D, 1D, MengeHandelseinheitUmrechnung), 6)
            ' Without a consumer conversion, the consumer quantity keeps its previous value.
            If MengeVerbrauchereinheitUmrechnung <> 0R Then MengeVerbrauchereinheiten = Math.Round(MengeBasis / CDec(MengeVerbrauchereinheitUmrechnung), 6)
            Nettogewicht = MengeBasis * GewichtBasisNetto
            BruttogewichtOhneLt = MengeBasis * GewichtBasisBrutto
            ' Without a carrier, the tare weight is 0. Otherwise it is the carrier weight times at
            ' least 1; for example, 25 × 1 gives 25.
            Taragewicht = If(Ladungstraeger Is Nothing, 0D, Ladungstraeger.Gewicht * Math.Max(1, Ladungstraeger.Anzahl))
            BruttogewichtMitLt = BruttogewichtOhneLt + Taragewicht
        End Sub

        Public Sub RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit()
            ' Divides the trade unit conversion by the consumer conversion; for example, 12 / 0.5
            ' gives 24. A consumer conversion of 0 leaves the value unchanged.
            If MengeVerbrauchereinheitUmrechnung <> 0R Then MengeVerbrauchereinheitenJeHandelseinheit = Math.Round(MengeHandelseinheitUmrechnung / CDec(MengeVerbrauchereinheitUmrechnung), 6)
        End Sub

        ''' <summary>A full pallet: layers x trade units per layer x base units per trade unit.</summary>
        Public Sub RecalcPackschema()
            ' Only a complete scheme replaces the pallet quantity. With 0 layers or 0 cartons,
            ' MengeBasis stays as it is.
            If AnzahlLagen > 0 AndAlso AnzahlIEKartonProLage > 0 Then
                MengeBasis = AnzahlLagen * AnzahlIEKartonProLage * If(MengeHandelseinheitUmrechnung = 0D, 1D, MengeHandelseinheitUmrechnung)
                Menge = Math.Round(MengeBasis / Faktor(Mengeart), 6)
            End If
            Recalc()
        End Sub
#End Region
    End Class

End Namespace
