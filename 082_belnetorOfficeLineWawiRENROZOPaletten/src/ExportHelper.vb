' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: writes the pallets of a document or a
' transport unit to a semicolon-separated file in the company's export folder
' (abaPalettenEinstellungen.ExportVerzeichnis), one line per pallet line and batch.
Imports System.Globalization
Imports System.IO
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' Writes pallets as a semicolon-separated CSV file into the folder set in
    ''' abaPalettenEinstellungen. Three entry points collect the pallets: those of a document, those
    ''' of a document after putting them onto a transport unit, or the active pallets on one
    ''' transport unit. All of them hand the pallets to Schreiben, which draws an export id, names
    ''' the file after it and writes one line per pallet line and batch. The transport unit path
    ''' records the export id and file on the abaTransporteinheiten row and can then close the unit.
    ''' Transport unit rows are created on demand by an update followed, when nothing matched, by an
    ''' insert.
    ''' </summary>
    Public Class ExportHelper

        ''' <summary>
        ''' The column order of each data line: 11 columns, matching the String.Join in Schreiben.
        ''' </summary>
        Public Const Kopfzeile As String = "Versandeinheit;Belegjahr;Transporteinheit;Artikelnummer;Bezeichnung;Charge;Menge;Mengeneinheit;MengeBasis;Bruttogewicht;Ladungstraeger"

        ''' <summary>Writes the file; its name (export id) goes to dateiname. False and an error when there is no export folder.</summary>
        Private Shared Function Schreiben(mandant As Mandant, paletten As IEnumerable(Of Palette), name As String, cultureInvariant As Boolean, ByRef exportBelegId As Integer, ByRef dateiname As String, errors As ApplicationStateInfo) As Boolean
            ' A missing settings row and an empty folder both end here with error 6001 and no
            ' file.
            Dim ordner = CStr(Wert(mandant, "SELECT ExportVerzeichnis FROM abaPalettenEinstellungen WHERE Mandant = @Mandant"))
            If String.IsNullOrEmpty(ordner) Then
                If errors IsNot Nothing Then errors.AppendError(6001, "Kein Exportverzeichnis für Paletten hinterlegt")
                Return False
            End If
            ' Creates the folder when it is missing; an existing folder is left as it is.
            Directory.CreateDirectory(ordner)
            ' The number drawn here is returned as the export id and is part of the file name,
            ' e.g. name "Paletten_17" and id 5 give "Paletten_17_5.csv".
            exportBelegId = mandant.GetTan("abaPalettenExport")
            dateiname = Path.Combine(ordner, name & "_" & exportBelegId & ".csv")
            ' Invariant culture writes decimals with a point whatever the workstation's settings;
            ' otherwise the current culture's separators are used.
            Dim kultur = If(cultureInvariant, CultureInfo.InvariantCulture, CultureInfo.CurrentCulture)
            ' False overwrites a file of the same name; the file is written as UTF-8.
            Using w As New StreamWriter(dateiname, False, Text.Encoding.UTF8)
                w.WriteLine(Kopfzeile)
                For Each p In paletten
                    For Each pos As PalettePosition In p.Positionen
                        ' A line without batches is written once, with an empty batch and the
                        ' line's MengeBasis; a line with batches gets one row per batch.
                        Dim chargen = If(pos.Chargen.Count = 0, {Tuple.Create("", pos.MengeBasis)}, pos.Chargen.Select(Function(c) Tuple.Create(c.Charge, c.Menge)).ToArray())
                        For Each c In chargen
                            ' Example: batches A 3 and B 2 give two rows, carrying 3 and 2 as both
                            ' Menge and MengeBasis; without batches Menge and MengeBasis come from
                            ' the line itself.
                            Dim menge = If(pos.Chargen.Count = 0, pos.Menge, c.Item2)
                            w.WriteLine(String.Join(";", p.Versandeinheit, p.Belegjahr.ToString(kultur), p.Transporteinheit, pos.Artikelnummer, pos.Bezeichnung1, c.Item1,
                                                    menge.ToString(kultur), pos.Mengeneinheit, c.Item2.ToString(kultur), p.Bruttogewicht.ToString(kultur),
                                                    If(p.Ladungstraeger Is Nothing, "", p.Ladungstraeger.Kennzeichen)))
                        Next
                    Next
                Next
            End Using
            Return True
        End Function

        Public Shared Sub ExportBelegPaletten(mandant As Mandant, beleg As Beleg, Optional cultureInvariant As Boolean = True)
            Dim id As Integer, datei As String = ""
            ' The file is named after the document's handle; when writing fails the summary of the
            ' document's errors, where Schreiben put error 6001, is thrown.
            If Not Schreiben(mandant, PalettenDataProvider.GetPaletten(mandant, beleg, True).Paletten, "Paletten_" & beleg.Handle, cultureInvariant, id, datei, beleg.Errors) Then
                Throw New OfficeLineException(beleg.Errors.GetDescriptionSummary())
            End If
        End Sub

        ''' <summary>Exports the document's pallets; with a transport unit given they are loaded onto it first.</summary>
        Public Shared Function ExportBelegPaletten2(mandant As Mandant, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, ByRef exportBelegId As Integer, ByRef exportDateiname As String, transporteinheit As String, transporteinheitKennzeichen As String, transporteinheitFahrer As String, cultureInvariant As Boolean, errors As ApplicationStateInfo) As Boolean
            Dim beleg As New Beleg(mandant, erfassungsart)
            ' An unknown document id ends with error 6002 and no file.
            If Not beleg.Load(belId) Then
                If errors IsNot Nothing Then errors.AppendError(6002, "Beleg " & belId & " nicht vorhanden")
                Return False
            End If
            Dim paletten = PalettenDataProvider.GetPaletten(mandant, beleg, True).Paletten.ToList()
            ' With a transport unit given, its row is created or updated and each pallet is
            ' assigned and saved before the file is written, so the file's Transporteinheit column
            ' shows the new unit.
            If Not String.IsNullOrEmpty(transporteinheit) Then
                TransporteinheitAnlegen(mandant, transporteinheit, transporteinheitKennzeichen, transporteinheitFahrer)
                For Each p In paletten
                    p.Transporteinheit = transporteinheit
                    PalettenDataProvider.Save(p)
                Next
            End If
            Return Schreiben(mandant, paletten, "Paletten_" & belId, cultureInvariant, exportBelegId, exportDateiname, errors)
        End Function

        ''' <summary>One file per transport unit the document's pallets are on.</summary>
        Public Shared Sub ExportBelegTransporteinheiten(mandant As Mandant, beleg As Beleg, cultureInvariant As Boolean)
            ' Each distinct non-empty transport unit of the document's pallets is exported once;
            ' pallets without one are left out.
            For Each te In PalettenDataProvider.GetPaletten(mandant, beleg, False).Paletten.Select(Function(p) p.Transporteinheit).Where(Function(t) t <> "").Distinct().ToList()
                Dim id As Integer, datei As String = ""
                ' Exported without closing and without a bin or storage filter; errors go to the
                ' document and the result is not checked, so one failing unit does not stop the
                ' others.
                TransporteinheitExport(mandant, te, False, id, datei, 0, "", cultureInvariant, beleg.Errors, Nothing)
            Next
        End Sub

        Private Shared Sub TransporteinheitAnlegen(mandant As Mandant, transporteinheit As String, kennzeichen As String, fahrer As String)
            ' Update first; a new unit is inserted open (IstGeschlossen 0), and Nothing for
            ' Kennzeichen or Fahrer is written as empty text.
            If Ausfuehren(mandant, "UPDATE abaTransporteinheiten SET Kennzeichen = @p1, Fahrer = @p2 WHERE Mandant = @Mandant AND Transporteinheit = @p0", transporteinheit, If(kennzeichen, ""), If(fahrer, "")) = 0 Then
                Ausfuehren(mandant, "INSERT INTO abaTransporteinheiten (Mandant, Transporteinheit, Kennzeichen, Fahrer, IstGeschlossen) VALUES (@Mandant, @p0, @p1, @p2, 0)", transporteinheit, If(kennzeichen, ""), If(fahrer, ""))
            End If
        End Sub

        ''' <summary>Exports the active pallets on the transport unit (only on the bin and in the storage when given), closing it when schliessen.</summary>
        Public Shared Function TransporteinheitExport(mandant As Mandant, transporteinheit As String, schliessen As Boolean, ByRef exportBelegId As Integer, ByRef exportDateiname As String, platzId As Integer, lagerkennung As String, cultureInvariant As Boolean, errors As ApplicationStateInfo, verursacher As Object) As Boolean
            Dim keys As New List(Of Tuple(Of String, Short))
            ' Only active pallets; the bin and storage filters are appended only when platzId is
            ' non-zero or lagerkennung non-empty, while all three parameters are always passed.
            ' The order by Versandeinheit is the order of the pallets in the file.
            Using r = Cmd(mandant, "SELECT Versandeinheit, Belegjahr FROM abaPaletten WHERE Mandant = @Mandant AND Transporteinheit = @p0 AND Aktiv <> 0" & If(platzId <> 0, " AND LagerplatzID = @p1", "") & If(lagerkennung <> "", " AND LagerplatzID IN (SELECT PlatzID FROM KHKLagerplaetze WHERE Mandant = @Mandant AND Lagerkennung = @p2)", "") & " ORDER BY Versandeinheit", transporteinheit, platzId, lagerkennung).ExecuteReader()
                While r.Read()
                    ' Nve gives back the leading zero an 18-digit NVE loses in a number column, so
                    ' the key matches the pallet's Versandeinheit.
                    keys.Add(Tuple.Create(Nve(r("Versandeinheit")), r.GetInt16("Belegjahr")))
                End While
            End Using
            ' No matching pallet ends with error 6003 and no file, and the unit row is not
            ' touched.
            If keys.Count = 0 Then
                If errors IsNot Nothing Then errors.AppendError(6003, "Keine Paletten auf Transporteinheit " & transporteinheit)
                Return False
            End If
            Dim paletten = keys.Select(Function(k) PalettenDataProvider.Load(mandant, k.Item1, k.Item2)).ToList()
            If Not Schreiben(mandant, paletten, "Transporteinheit_" & transporteinheit, cultureInvariant, exportBelegId, exportDateiname, errors) Then Return False
            ' Makes sure the unit has a row before the export id and file name are recorded on it.
            TransporteinheitAnlegen(mandant, transporteinheit, Nothing, Nothing)
            Ausfuehren(mandant, "UPDATE abaTransporteinheiten SET ExportBelegID = @p1, ExportDatei = @p2 WHERE Mandant = @Mandant AND Transporteinheit = @p0", transporteinheit, exportBelegId, exportDateiname)
            ' The unit is closed only after the file has been written and recorded.
            If schliessen Then TransporteinheitSchliessen(mandant, transporteinheit)
            Return True
        End Function

        ''' <summary>Closes the transport unit: no further pallets go onto it. False when it is unknown.</summary>
        Public Shared Function TransporteinheitSchliessen(mandant As Mandant, transporteinheit As String) As Boolean
            ' -1 is the true value written for flags (see Db.Flag); the result is False when no
            ' row exists for the unit.
            Return Ausfuehren(mandant, "UPDATE abaTransporteinheiten SET IstGeschlossen = -1 WHERE Mandant = @Mandant AND Transporteinheit = @p0", transporteinheit) > 0
        End Function

    End Class

    ''' <summary>
    ''' A document made from a pre-picking document takes over the pre-picked pallets: the pallets
    ''' referenced by the source document are referenced by the new one too.
    ''' </summary>
    Public Class BelegTransformVorkommisionierungHandler

        Public Sub New(mandant As Mandant)
            Me.Mandant = mandant
        End Sub

        Public ReadOnly Property Mandant As Mandant

        ''' <summary>
        ''' Does nothing when the document has no reference document or when that document cannot be
        ''' loaded.
        ''' </summary>
        Public Sub SynchMitPalettenVonVorkommissionierung(beleg As Beleg)
            If beleg.HandleReferenzbeleg = 0 Then Return
            Dim quelle As New Beleg(Mandant, beleg.Erfassungsart)
            If Not quelle.Load(beleg.HandleReferenzbeleg) Then Return
            Dim manager = BasicFunctions.GetPalettenManager(Mandant, beleg)
            ' Each pallet of the source is added to the new document through the pallet manager,
            ' and ExecuteAfterOL runs once after all of them have been added.
            For Each p In PalettenDataProvider.GetPaletten(Mandant, quelle, True).Paletten
                manager.AddPalette2Beleg(p, beleg)
            Next
            manager.ExecuteAfterOL()
        End Sub

    End Class

End Namespace
