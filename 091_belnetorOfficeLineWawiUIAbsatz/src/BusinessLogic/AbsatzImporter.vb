' Imports planned quantities into ImportPlan. ReadFile loads the file into the staging table, the
' header titles are kept when the definition has them, and ImportWert runs for each record. After
' that the plan gets its Mengeart back and is saved, and FinishImport reports how many entries
' were imported out of how many records. Initialize must run first, because Import uses ImportPlan
' and the plan's Mengeart.
Imports System.Globalization
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.Absatzplanung
Imports belnetor.OfficeLine.Wawi.UI.Basic
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic
Imports belnetor.OfficeLine.Wawi.UI.Basic.Helper

Namespace belnetor.OfficeLine.Wawi.UI.Absatz.BusinessLogic

    ''' <summary>
    ''' Imports planned quantities (article, period, quantity) from a delimited text file into a
    ''' sales plan through the staging table abaUIImportAbsatz. A figure already planned for the
    ''' article and period is replaced; faulty records are logged and skipped.
    ''' </summary>
    Public Class AbsatzImporter
        Inherits ImporterBase

        Public Const StagingTable As String = "abaUIImportAbsatz"

        Private Shared ReadOnly Felder As String() = {"Artikelnummer", "Periode", "Menge"}
        ''' <summary>
        ''' Tried in order with the invariant culture: "3.2024" matches M.yyyy and "2024-03-15"
        ''' matches yyyy-MM-dd; the day is discarded later.
        ''' </summary>
        Private Shared ReadOnly PeriodenFormate As String() = {"MM.yyyy", "M.yyyy", "dd.MM.yyyy", "d.M.yyyy", "yyyy-MM", "yyyy-MM-dd"}

        Private _definition As UiImportDefinition

        Public Property ImportPlan As AbsPlan
        ''' <summary>The titles of the file's header row (when the definition has one).</summary>
        Public Property SpaltenTitelCollection As UiStringCollection
        ''' <summary>
        ''' Copied from the plan in Initialize and written back just before the plan is saved.
        ''' </summary>
        Public Property Mengeart As OLSysIInterop90.AbfMengenEnum

        Protected Overrides ReadOnly Property ProgrammId As SecurityApp
            Get
                Return SecurityApp.UiAbsatz
            End Get
        End Property

        Public Sub Initialize(man As Mandant, plan As AbsPlan)
            Mandant = man
            ImportPlan = plan
            Mengeart = plan.Mengeart
        End Sub

        Public Function Import(def As UiImportDefinition) As Boolean
            _definition = def
            Dim fileImporter As New FileImporter
            Dim records = ReadFile(def, StagingTable, fileImporter)
            ' When reading fails, the import ends with False and the plan is left untouched.
            If records Is Nothing Then Return False
            If def.HasColumnTitles Then
                SpaltenTitelCollection = New UiStringCollection
                For Each titel In fileImporter.ColumnTitles
                    SpaltenTitelCollection.Add(New UiStringCollectionItem With {.Item = titel})
                Next
            End If
            ForEachRecord(records, "Planzahlen werden importiert", AddressOf ImportWert)
            ImportPlan.Mengeart = Mengeart
            ImportPlan.Save()
            Return FinishImport(ImportedKeys.Count & " von " & records.Count & " Planzahlen in Plan " & ImportPlan.PlanId & " importiert")
        End Function

        Private Sub ImportWert(rec As StagedRecord)
            ' The record's row number serves both as the log key and in the message text.
            Dim zeile = CStr(rec.Zeile)
            Dim fehlend = FehlendePflichtfelder(rec, Felder)
            ' Each check logs one error and returns, so a record is skipped at its first fault.
            If fehlend.Count > 0 Then
                UiProtokoll.AddError(zeile, "Zeile " & zeile & ": Pflichtfeld " & String.Join(", ", fehlend) & " fehlt")
                Return
            End If
            Dim periode As Date
            If Not Date.TryParseExact(rec.Wert("Periode"), PeriodenFormate, CultureInfo.InvariantCulture, DateTimeStyles.None, periode) Then
                UiProtokoll.AddError(zeile, "Zeile " & zeile & ": Periode '" & rec.Wert("Periode") & "' ist kein Datum")
                Return
            End If
            ' Normalised to the first of the month, so "15.03.2024" and "03.2024" hit the same
            ' plan value.
            periode = New Date(periode.Year, periode.Month, 1)
            Dim menge As Decimal
            Try
                ' The number format comes from the definition; only FormatException is logged and
                ' skipped, and other exceptions pass up.
                menge = _definition.ConvertDecimal(rec.Wert("Menge"))
            Catch ex As FormatException
                UiProtokoll.AddError(zeile, "Zeile " & zeile & ": Menge '" & rec.Wert("Menge") & "' ist keine Zahl")
                Return
            End Try
            Dim artikel = rec.Wert("Artikelnummer")
            ' Matched on article and normalised period, so a second record for the same pair
            ' replaces the first one and logs a warning.
            Dim wert = ImportPlan.Werte.Find(Function(w) w.Artikelnummer = artikel AndAlso w.Periode = periode)
            If wert Is Nothing Then
                ImportPlan.Werte.Add(New AbsPlanWert With {.Artikelnummer = artikel, .Periode = periode, .Menge = menge})
            Else
                UiProtokoll.AddWarning(zeile, "Zeile " & zeile & ": Planzahl " & artikel & " " & periode.ToString("MM.yyyy") & " ersetzt (bisher " & wert.Menge & ")")
                wert.Menge = menge
            End If
            ' Entries have the form "article MM.yyyy", e.g. "4711 03.2024".
            ImportedKeys.Add(artikel & " " & periode.ToString("MM.yyyy"))
        End Sub

    End Class

End Namespace
