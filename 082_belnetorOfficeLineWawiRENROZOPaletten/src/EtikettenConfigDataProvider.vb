' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: reads and writes label configurations
' (abaEtikettenConfig): company defaults, article, account; the workstation's printers from the
' user settings (section Etiketten).
Imports System.Globalization
Imports Sagede.OfficeLine.Engine
Imports belnetor.OfficeLine.Wawi.RENROZO.Basic
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' Keeps label settings as name/value rows in abaEtikettenConfig, keyed by company, article,
    ''' variant id and account, and layers them onto an EtikettenConfig. Rows with an empty article,
    ''' variant 0 and an empty account are the company defaults. Rows with an empty account belong
    ''' to the article, and rows with an account override the article for that account. Reading
    ''' applies the levels in that order, so a later level wins for each name it stores. Writing
    ''' turns each property into invariant text and updates or inserts one row per name, while the
    ''' carrier and layer separator are stored by their Kennzeichen and rebuilt from master data on
    ''' reading.
    ''' </summary>
    Public Class EtikettenConfigDataProvider

        ''' <summary>
        ''' The eight weight property names that SaveGewicht writes; no other stored value is
        ''' touched by that save.
        ''' </summary>
        Private Shared ReadOnly Gewichte As String() = {"GewichtBasisBrutto", "GewichtBasisNetto", "GewichtLMEBrutto", "GewichtLMENetto", "GewichtVKBrutto", "GewichtVKNetto", "GewichtVPBrutto", "GewichtVPNetto"}

        ''' <summary>Applies the stored values of one level onto the configuration; False when none are stored.</summary>
        Private Shared Function Anwenden(mandant As Mandant, config As EtikettenConfig, artikelnummer As String, auspraegungId As Integer, kto As String) As Boolean
            ' Row names are matched to properties without regard to case, so a name stored in
            ' other letter case still finds its property.
            Dim props = EtikettenConfig.Werte().ToDictionary(Function(p) p.Name, StringComparer.OrdinalIgnoreCase)
            Dim zeilen As New List(Of KeyValuePair(Of String, String))
            ' All rows are read and the reader is closed before any value is applied, because
            ' applying the carrier and the separator loads their master data through further
            ' calls.
            Using r = Cmd(mandant, "SELECT Name, Wert FROM abaEtikettenConfig WHERE Mandant = @Mandant AND Artikelnummer = @p0 AND AuspraegungID = @p1 AND Kto = @p2", artikelnummer, auspraegungId, kto).ExecuteReader()
                While r.Read()
                    zeilen.Add(New KeyValuePair(Of String, String)(r.GetString("Name"), r.GetString("Wert")))
                End While
            End Using
            For Each z In zeilen
                Dim name = z.Key, wert = z.Value
                ' Carrier and separator are stored as a Kennzeichen and looked up rather than
                ' converted; an empty Kennzeichen clears them.
                If name = "Ladungstraeger" Then
                    SetLadungstraeger2(mandant, config, wert)
                ElseIf name = "Lagentrenner" Then
                    SetLagentrenner2(mandant, config, wert)
                ElseIf props.ContainsKey(name) Then
                    Dim p = props(name)
                    ' Convert.ChangeType cannot target an enum type, so for enum properties the
                    ' stored text is converted to the enum's underlying type and assigned as that.
                    Dim typ = If(p.PropertyType.IsEnum, [Enum].GetUnderlyingType(p.PropertyType), p.PropertyType)
                    p.SetValue(config, Convert.ChangeType(wert, typ, CultureInfo.InvariantCulture), Nothing)
                End If
            Next
            ' True as soon as the level has any row, even when every name in it was skipped.
            Return zeilen.Count > 0
        End Function

        Private Shared Sub Speichern(mandant As Mandant, config As EtikettenConfig, kto As String, namen As IEnumerable(Of String))
            ' With namen Nothing every value property is written; otherwise only the properties
            ' whose names are listed.
            For Each p In EtikettenConfig.Werte().Where(Function(x) namen Is Nothing OrElse namen.Contains(x.Name))
                ' These properties form the row key, not a stored value, so they are never written
                ' as rows.
                If p.Name = "Kto" OrElse p.Name = "Artikelnummer" OrElse p.Name = "AuspraegungId" OrElse p.Name = "Mandant" Then Continue For
                Schreiben(mandant, config, kto, p.Name, Convert.ToString(p.GetValue(config, Nothing), CultureInfo.InvariantCulture))
            Next
            ' Carrier and separator are written only on a full save, as their Kennzeichen or as
            ' empty text; of the separators only the first one's Kennzeichen is kept.
            If namen Is Nothing Then
                Schreiben(mandant, config, kto, "Ladungstraeger", If(config.Ladungstraeger Is Nothing, "", config.Ladungstraeger.Kennzeichen))
                Dim lt = TryCast(config.Lagentrenner, LadungstraegerCollection)
                Schreiben(mandant, config, kto, "Lagentrenner", If(lt Is Nothing OrElse lt.Count = 0, "", lt(0).Kennzeichen))
            End If
        End Sub

        Private Shared Sub Schreiben(mandant As Mandant, config As EtikettenConfig, kto As String, name As String, wert As String)
            ' Update first and insert only when no row matched, so saving again replaces the value
            ' instead of adding another row.
            If Ausfuehren(mandant, "UPDATE abaEtikettenConfig SET Wert = @p4 WHERE Mandant = @Mandant AND Artikelnummer = @p0 AND AuspraegungID = @p1 AND Kto = @p2 AND Name = @p3", config.Artikelnummer, config.AuspraegungId, kto, name, wert) = 0 Then
                Ausfuehren(mandant, "INSERT INTO abaEtikettenConfig (Mandant, Artikelnummer, AuspraegungID, Kto, Name, Wert) VALUES (@Mandant, @p0, @p1, @p2, @p3, @p4)", config.Artikelnummer, config.AuspraegungId, kto, name, wert)
            End If
        End Sub

        ''' <summary>The article's configuration, with the account's values over it when kto is given; Nothing when none is stored.</summary>
        Public Shared Function GetConfig(mandant As Mandant, artikelnummer As String, auspraegungId As Integer, kto As String, mitClientEinstellungen As Boolean) As EtikettenConfig
            ' Same lookup without the company defaults underneath.
            Return GetConfig(mandant, artikelnummer, auspraegungId, kto, False, mitClientEinstellungen)
        End Function

        ''' <summary>As GetConfig, starting from the company defaults (and never Nothing when those exist).</summary>
        Public Shared Function GetConfig(mandant As Mandant, artikelnummer As String, auspraegungId As Integer, kto As String, mitMandantDefaults As Boolean, mitClientEinstellungen As Boolean) As EtikettenConfig
            Dim config As New EtikettenConfig() With {.Mandant = mandant.Id}
            ' AndAlso reads the defaults only when they are asked for.
            Dim gefunden = mitMandantDefaults AndAlso Anwenden(mandant, config, "", 0, "")
            ' Anwenden stands before OrElse so it always runs; gefunden stays True once any level
            ' had rows. Example: defaults stored but no article rows still returns a configuration
            ' holding the defaults.
            gefunden = Anwenden(mandant, config, artikelnummer, auspraegungId, "") OrElse gefunden
            If Not String.IsNullOrEmpty(kto) Then gefunden = Anwenden(mandant, config, artikelnummer, auspraegungId, kto) OrElse gefunden
            ' Nothing only when none of the levels read had a single row.
            If Not gefunden Then Return Nothing
            config.Artikelnummer = artikelnummer
            config.AuspraegungId = auspraegungId
            ' A missing account becomes empty text, the key used by the article level.
            config.Kto = If(kto, "")
            If mitClientEinstellungen Then
                ' The printer from the current user's settings (section Etiketten) replaces the
                ' stored printer only when it is set there.
                Dim user = Sagede.Settings.OfficeLine.ConfigurationService.ConfigurationAccess.CurrentUserConfig
                Dim drucker = user.GetValue("Etiketten", "PalettenetikettDrucker")
                If Not String.IsNullOrEmpty(drucker) Then config.PalettenetikettDrucker = drucker
            End If
            ' Applying a stored carrier goes through SetLadungstraeger, which sets MengenDirty; a
            ' freshly read configuration is reset to clean.
            config.MengenDirty = False
            Return config
        End Function

        ''' <summary>Only the account's configuration of the article; Nothing when none is stored.</summary>
        Public Shared Function ReadConfigKonto(mandant As Mandant, artikelnummer As String, auspraegungId As Integer, kto As String) As EtikettenConfig
            Dim config As New EtikettenConfig() With {.Mandant = mandant.Id}
            ' Only the account rows are applied, with neither defaults nor article values beneath
            ' them.
            If Not Anwenden(mandant, config, artikelnummer, auspraegungId, kto) Then Return Nothing
            config.Artikelnummer = artikelnummer
            config.AuspraegungId = auspraegungId
            config.Kto = kto
            Return config
        End Function

        ''' <summary>Puts the account's values over the configuration.</summary>
        Public Shared Sub RefreshConfigKonto(mandant As Mandant, config As EtikettenConfig, kto As String)
            ' Names not stored for the account keep their current values; when the account has no
            ' rows only Kto changes.
            Anwenden(mandant, config, config.Artikelnummer, config.AuspraegungId, kto)
            config.Kto = kto
        End Sub

        Public Shared Sub SaveConfigArtikel(mandant As Mandant, config As EtikettenConfig)
            ' An empty account writes the article level; with an empty article and variant 0 the
            ' same call writes the company defaults.
            Speichern(mandant, config, "", Nothing)
        End Sub

        Public Shared Sub SaveConfigKonto(mandant As Mandant, config As EtikettenConfig)
            ' Writes under config.Kto; with Kto empty this is the article level.
            Speichern(mandant, config, config.Kto, Nothing)
        End Sub

        ''' <summary>Stores only the article's weights.</summary>
        Public Shared Sub SaveGewicht(mandant As Mandant, config As EtikettenConfig)
            ' Only the weight names are written, so carrier and separator rows stay as stored.
            Speichern(mandant, config, "", Gewichte)
        End Sub

        ''' <summary>
        ''' Any change of carrier marks the quantities dirty; the result is False when the carrier
        ''' is cleared.
        ''' </summary>
        Public Shared Function SetLadungstraeger(mandant As Mandant, config As EtikettenConfig, lt As Ladungstraeger) As Boolean
            config.Ladungstraeger = lt
            config.MengenDirty = True
            Return lt IsNot Nothing
        End Function

        ''' <summary>Sets the carrier from its master data; False when it does not exist.</summary>
        Public Shared Function SetLadungstraeger2(mandant As Mandant, config As EtikettenConfig, kennzeichen As String) As Boolean
            ' An empty Kennzeichen clears the carrier and returns False.
            If String.IsNullOrEmpty(kennzeichen) Then Return SetLadungstraeger(mandant, config, Nothing)
            ' Created without a pallet, so it does not register itself as any pallet's carrier.
            Dim lt As New Ladungstraeger(mandant, PalettenEnum.Ladungstraegertyp.Ladungstraeger, Nothing)
            Try
                LadungstraegerDataProvider.LoadLadungstraeger(mandant, lt, kennzeichen)
            Catch ex As InvalidOperationException
                Return False
            End Try
            Return SetLadungstraeger(mandant, config, lt)
        End Function

        Public Shared Function SetLagentrenner(mandant As Mandant, config As EtikettenConfig, col As LadungstraegerCollection) As Boolean
            config.Lagentrenner = col
            Return col IsNot Nothing
        End Function

        ''' <summary>One separator of the kind per layer.</summary>
        Public Shared Function SetLagentrenner2(mandant As Mandant, config As EtikettenConfig, kennzeichen As String) As Boolean
            If String.IsNullOrEmpty(kennzeichen) Then Return SetLagentrenner(mandant, config, Nothing)
            Dim lt As New Ladungstraeger(mandant, PalettenEnum.Ladungstraegertyp.Lagentrenner, Nothing)
            Try
                LagentrennerDataProvider.LoadLagentrenner(mandant, lt, kennzeichen)
            Catch ex As InvalidOperationException
                Return False
            End Try
            ' One separator per layer and at least one: Lagen 4 gives Anzahl 4, Lagen 0 gives 1.
            lt.Anzahl = Math.Max(1, CInt(config.Lagen))
            ' The separator always ends up as a one-element collection; unlike the carrier,
            ' MengenDirty is not touched.
            Return SetLagentrenner(mandant, config, New LadungstraegerCollection() From {lt})
        End Function

    End Class

End Namespace
