Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.Stammdaten
Imports belnetor.OfficeLine.Wawi.UI.Basic
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

Namespace belnetor.OfficeLine.Wawi.UI.Adressen.BusinessLogic

    ''' <summary>
    ''' Imports addresses (and customer or supplier accounts) from a delimited text file through the
    ''' staging table abaUIImportAdressen. A record missing a mandatory field of abaUIMappingAdressen,
    ''' or naming an account that exists, is logged as an error and skipped.
    ''' </summary>
    Public Class AdressImporter
        Inherits ImporterBase

        ''' <summary>
        ''' ImportAdressen passes this name to ReadFile together with the import definition, so the
        ''' file is read into this table before any record is handled.
        ''' </summary>
        Public Const StagingTable As String = "abaUIImportAdressen"

        ''' <summary>
        ''' Every record is checked against these column names in every mode, so Kto must be filled
        ''' even when the mode ignores it; the missing names are joined into one error, e.g.
        ''' "Pflichtfeld PLZ, Ort fehlt".
        ''' </summary>
        Private Shared ReadOnly Felder As String() = {"Kto", "Matchcode", "Name1", "Name2", "Strasse", "PLZ", "PostfachPLZ", "Ort", "EMail"}

        ''' <summary>
        ''' Set by Initialize; it decides whether Kto is taken from the record and which KtoArt the
        ''' address gets.
        ''' </summary>
        Private _modus As UiAdressenEnum.UiAdressImportModes

        Protected Overrides ReadOnly Property ProgrammId As SecurityApp
            Get
                Return SecurityApp.UiAdressen
            End Get
        End Property

        ''' <summary>
        ''' Call this before ImportAdressen: ImportAdresse reads Mandant and the mode for every
        ''' record.
        ''' </summary>
        Public Sub Initialize(man As Mandant, modus As UiAdressenEnum.UiAdressImportModes)
            Mandant = man
            _modus = modus
        End Sub

        ''' <summary>
        ''' Returns False when ReadFile gives Nothing; otherwise each record goes through
        ''' ImportAdresse, and the result of FinishImport is returned with a count such as "3 von 5
        ''' Adressen importiert", where 3 is the number of keys collected in ImportedKeys.
        ''' </summary>
        Public Function ImportAdressen(def As UiImportDefinition) As Boolean
            Dim records = ReadFile(def, StagingTable)
            If records Is Nothing Then Return False
            ForEachRecord(records, "Adressen werden importiert", AddressOf ImportAdresse)
            Return FinishImport(ImportedKeys.Count & " von " & records.Count & " Adressen importiert")
        End Function

        Private Sub ImportAdresse(rec As StagedRecord)
            Dim zeile = CStr(rec.Zeile)
            Dim fehlend = FehlendePflichtfelder(rec, Felder)
            If fehlend.Count > 0 Then
                UiProtokoll.AddError(zeile, "Zeile " & zeile & ": Pflichtfeld " & String.Join(", ", fehlend) & " fehlt")
                Return
            End If
            ' In Adressen mode kto stays "", so the account check below is skipped and the address
            ' is saved with an empty Kto.
            Dim kto = If(_modus = UiAdressenEnum.UiAdressImportModes.Adressen, "", rec.Wert("Kto"))
            If kto <> "" AndAlso Adresse.KontoExistiert(Mandant, kto) Then
                UiProtokoll.AddError(zeile, "Zeile " & zeile & ": Konto " & kto & " existiert bereits")
                Return
            End If
            ' KtoArt is "D" only in Kunden mode; Lieferanten and Adressen both give "K".
            Dim adr As New Adresse(Mandant) With {
                .Matchcode = rec.Wert("Matchcode"), .Name1 = rec.Wert("Name1"), .Name2 = rec.Wert("Name2"), .Strasse = rec.Wert("Strasse"),
                .PLZ = rec.Wert("PLZ"), .PostfachPLZ = rec.Wert("PostfachPLZ"), .Ort = rec.Wert("Ort"), .EMail = rec.Wert("EMail"),
                .Kto = kto, .KtoArt = If(_modus = UiAdressenEnum.UiAdressImportModes.Kunden, "D", "K")}
            ' A failing save is logged with the exception message and the record is skipped, so
            ' the remaining records are still imported.
            Try
                adr.Save()
            Catch ex As Exception
                UiProtokoll.AddError(zeile, "Zeile " & zeile & ": " & ex.Message)
                Return
            End Try
            ' Reached only after a successful save, so ImportedKeys counts exactly the addresses
            ' created.
            ImportedKeys.Add(CStr(adr.Adresse))
            UiProtokoll.AddInfo(zeile, "Adresse " & adr.Adresse & " (" & adr.Name1 & ") angelegt" & If(kto = "", "", ", Konto " & kto))
        End Sub

    End Class

End Namespace
