' Serial numbers: the current one of an article, new ones from the number range (example, generate,
' create with label spool, insert), release/lock/inactive/special release (also of the pallets holding
' them), pallet counts, machines passed, sample labels. The "2" variants ask the licence of the
' application first.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.RENROZO.Seriennummern

    Public Class MeterInitEventArgs
        Inherits EventArgs
        Public Property SText As String
        Public Property LCount As Integer
    End Class

    Public Class MeterUpdateEventArgs
        Inherits EventArgs
    End Class

    Public Class MeterRemoveEventArgs
        Inherits EventArgs
    End Class

    Public Class StatusInitEventArgs
        Inherits EventArgs
        Public Property SText As String
    End Class

    Public Class StatusRemoveEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Shared helpers over one Mandant; each failure goes through Fehler with a code: 1 no number
    ''' range, 2 no serial number given, 3 serial number already there, 4 unknown application index,
    ''' 5 serial number not there.
    ''' </summary>
    Public Class SeriennummernFunctions

        ''' <summary>
        ''' Values of FreigabeStatus on serial numbers and pallets. SeriennummerSperrgrundAendern
        ''' picks 1 or 2 from these, while the release and special-release setters write 1 as a
        ''' literal in their SQL.
        ''' </summary>
        Public Const STATUS_OFFEN As Short = 0
        Public Const STATUS_FREIGEGEBEN As Short = 1
        Public Const STATUS_GESPERRT As Short = 2

        Public Event MeterInit As EventHandler(Of MeterInitEventArgs)
        Public Event MeterUpdate As EventHandler(Of MeterUpdateEventArgs)
        Public Event MeterRemove As EventHandler(Of MeterRemoveEventArgs)
        Public Event StatusInit As EventHandler(Of StatusInitEventArgs)
        Public Event StatusRemove As EventHandler(Of StatusRemoveEventArgs)

        ''' <summary>
        ''' Records the error only when a state is given, and always returns Nothing, so a caller
        ''' can fail in one line with Return CType(Fehler(...), T). With a null state the error text
        ''' is dropped and only the return value shows the failure.
        ''' </summary>
        Private Shared Function Fehler(state As ApplicationStateInfo, nummer As Integer, text As String) As Object
            If state IsNot Nothing Then state.AppendError(nummer, text)
            Return Nothing
        End Function

        ''' <summary>The newest serial number of the article variant (on the machine, when one is given); fills in its order and shift.</summary>
        Public Shared Function CurrentSeriennummernItem(man As Mandant, artikel As String, auspraegungId As Integer, ByRef maschinennummer As String, ByRef faId As Integer, ByRef schichtId As Integer) As SeriennummernItem
            ' Inactive serial numbers (Aktiv = 0) are never returned.
            Dim where = "Artikelnummer = @Art AND AuspraegungID = @Ausp AND Aktiv <> 0"
            ' In VB a Nothing string also equals "", so a Nothing or empty machine number searches
            ' all machines.
            If maschinennummer <> "" Then where &= " AND Maschinennummer = @Masch"
            ' Ties on Erstelldatum go to the higher Seriennummer by string order; zero-padded
            ' numbers of one prefix, such as SN00010 and SN00009, therefore sort numerically.
            ' Lesen returns every matching row, and the first one after this ordering is the
            ' newest.
            Dim item = SeriennummernItem.Lesen(man, where & " ORDER BY Erstelldatum DESC, Seriennummer DESC", "Art", artikel, "Ausp", auspraegungId, "Masch", maschinennummer).FirstOrDefault()
            ' With no match the ByRef arguments keep the caller's values.
            If item Is Nothing Then Return Nothing
            ' The ByRef arguments are overwritten from the row found, so a caller that gave no
            ' machine learns the machine of the newest serial number.
            maschinennummer = item.Maschinennummer
            faId = item.FaBelID
            schichtId = item.SchichtID
            Return item
        End Function

        ''' <summary>
        ''' Returns the range row as an array: (0) the Artikelnummer of the row found, (1) prefix,
        ''' (2) digit count as Short, (3) last number used.
        ''' </summary>
        Private Shared Function Nummernkreis(man As Mandant, artikel As String) As Object()
            ' The row keyed by the article sorts before the row with an empty Artikelnummer under
            ' DESC. The article's own range therefore wins, and the empty-keyed row is used only
            ' when the article has none.
            Using r = SqlSn.Command(man, "SELECT TOP 1 Artikelnummer, Praefix, Stellen, LetzteNummer FROM abaSeriennummernNummernkreise WHERE Mandant = @Mandant AND Artikelnummer IN (@Art, '') ORDER BY Artikelnummer DESC", "Art", artikel).ExecuteReader()
                ' Nothing when neither row exists; callers then report error 1.
                If Not r.Read() Then Return Nothing
                Return {r.GetString("Artikelnummer"), r.GetString("Praefix"), r.GetInt16("Stellen"), r.GetInt32("LetzteNummer")}
            End Using
        End Function

        ''' <summary>
        ''' Prefix plus the number zero-padded by a custom format of Stellen zeros. Example: prefix
        ''' SN, Stellen 5, number 42 gives format 00000 and SN00042. More digits than Stellen are
        ''' not cut, so 123456 gives SN123456. With Stellen 0 the format is empty, and the number
        ''' comes out plainly as SN42.
        ''' </summary>
        Private Shared Function Formatieren(kreis As Object(), nummer As Integer) As String
            Return CStr(kreis(1)) & nummer.ToString(New String("0"c, CShort(kreis(2))))
        End Function

        ''' <summary>The serial number the article's next one would get; the number range stays as it is.</summary>
        Public Shared Function CreateSeriennummerExample(man As Mandant, item As SeriennummernItem, state As ApplicationStateInfo) As String
            Dim kreis = Nummernkreis(man, item.Artikelnummer)
            If kreis Is Nothing Then
                Fehler(state, 1, "Kein Nummernkreis für Seriennummern des Artikels " & item.Artikelnummer)
                Return ""
            End If
            ' Reads the range but writes nothing, so repeated calls give the same answer. Example:
            ' LetzteNummer 41 with prefix SN and 5 digits gives SN00042.
            Return Formatieren(kreis, CInt(kreis(3)) + 1)
        End Function

        ''' <summary>Takes the next number of the article's range (or the common one) into the item.</summary>
        Public Shared Function GenerateSeriennummer(man As Mandant, item As SeriennummernItem, state As ApplicationStateInfo) As SeriennummernItem
            Dim kreis = Nummernkreis(man, item.Artikelnummer)
            If kreis Is Nothing Then Return CType(Fehler(state, 1, "Kein Nummernkreis für Seriennummern des Artikels " & item.Artikelnummer), SeriennummernItem)
            ' The next number is the stored last number plus one; the range is read first and
            ' written back afterwards.
            Dim nummer = CInt(kreis(3)) + 1
            ' Writes back on the row actually found (kreis(0)). When that is the common range with
            ' the empty key, every article using it advances the same counter. The number counts
            ' as used from here on, even if the later insert is refused.
            SqlSn.Command(man, "UPDATE abaSeriennummernNummernkreise SET LetzteNummer = @Nr WHERE Mandant = @Mandant AND Artikelnummer = @Art", "Nr", nummer, "Art", kreis(0)).ExecuteNonQuery()
            item.Seriennummer = Formatieren(kreis, nummer)
            ' Overwrites any Erstelldatum already on the item, so InsertSeriennummer keeps this
            ' time.
            item.Erstelldatum = Date.Now
            ' The same instance comes back, changed in place.
            Return item
        End Function

        Public Shared Function GenerateSeriennummer2(man As Mandant, securityApp As Integer, item As SeriennummernItem, state As ApplicationStateInfo) As SeriennummernItem
            ' When Lizenz fails, the range is left untouched and the result is Nothing.
            If Not Lizenz(man, securityApp, state) Then Return Nothing
            Return GenerateSeriennummer(man, item, state)
        End Function

        ''' <summary>Keeps the item's serial number; refused when the article variant has it already.</summary>
        Public Shared Function InsertSeriennummer(man As Mandant, item As SeriennummernItem, state As ApplicationStateInfo) As Boolean
            ' Also catches Nothing, since a Nothing string compares equal to "" in VB.
            If item.Seriennummer = "" Then
                Fehler(state, 2, "Keine Seriennummer angegeben")
                Return False
            End If
            ' Uniqueness is per article, variant and number, so the same number may exist under
            ' another variant.
            If Basic.BasicFunctions.SeriennummerExist(man, item.Artikelnummer, item.AuspraegungID, item.Seriennummer) Then
                Fehler(state, 3, "Seriennummer " & item.Seriennummer & " des Artikels " & item.Artikelnummer & " ist bereits vorhanden")
                Return False
            End If
            ' Date.MinValue is the base item's default for an Erstelldatum never set, so only
            ' items without a date get the current time.
            If item.Erstelldatum = Date.MinValue Then item.Erstelldatum = Date.Now
            item.Einfuegen(man)
            Return True
        End Function

        Public Shared Function InsertSeriennummer2(man As Mandant, securityApp As Integer, item As SeriennummernItem, state As ApplicationStateInfo) As Boolean
            ' Gives False without any check of the item when the licence is missing.
            If Not Lizenz(man, securityApp, state) Then Return False
            Return InsertSeriennummer(man, item, state)
        End Function

        ''' <summary>The licence of the application (SECURITY_APPS: 0 pallets, 1 batches, 2 serial numbers, 3 pallet labels), asked of the host.</summary>
        Private Shared Function Lizenz(man As Mandant, securityApp As Integer, state As ApplicationStateInfo) As Boolean
            ' Choose is 1-based, hence securityApp + 1. Example: securityApp 2 selects the third
            ' entry, APP_SERIENNUMMERNVERWALTUNG. An index outside 0 to 3 makes Choose return
            ' Nothing, which stays Nothing through CStr.
            Dim app = CStr(Choose(securityApp + 1, Basic.BasicFunctions.APP_PALETTENVERWALTUNG, Basic.BasicFunctions.APP_CHARGENVERWALTUNG, Basic.BasicFunctions.APP_SERIENNUMMERNVERWALTUNG, Basic.BasicFunctions.APP_PALETTENETIKETTIERUNG))
            If app IsNot Nothing AndAlso man.IsLicensed(app, state) Then Return True
            ' Error 4 is added only for an unknown index. A denied licence leaves only what
            ' IsLicensed itself recorded in state.
            If app Is Nothing Then Fehler(state, 4, "Unbekannte Anwendung " & securityApp)
            Return False
        End Function

        ''' <summary>A new serial number (the item's own with noRecalc, else the next of the range), kept and, with etikettSpool, queued for its label.</summary>
        Public Shared Function CreateSeriennummer(man As Mandant, item As SeriennummernItem, noRecalc As Boolean, state As ApplicationStateInfo, etikettSpool As Boolean) As SeriennummernItem
            ' A new number is drawn unless noRecalc is set and the item already has one. Example:
            ' noRecalc True with X1 keeps X1, while noRecalc True with an empty number still draws
            ' from the range. AndAlso makes sure GenerateSeriennummer runs only when needed.
            If Not (noRecalc AndAlso item.Seriennummer <> "") AndAlso GenerateSeriennummer(man, item, state) Is Nothing Then Return Nothing
            ' A duplicate is refused here, after a number drawn above has already advanced the
            ' range.
            If Not InsertSeriennummer(man, item, state) Then Return Nothing
            ' Queued only after a successful insert: empty printer and report, one copy, no
            ' preview and no sample. The returned print request is not used.
            If etikettSpool Then Druckauftrag(man, item.Artikelnummer, item.AuspraegungID, item.Seriennummer, "", "", 1, False, False)
            Return item
        End Function

        ''' <summary>Gives the item a serial number: a new one when forced or when it has none, else its own, which must be kept.</summary>
        Public Shared Function ArtikelSetSeriennummer(man As Mandant, item As SeriennummernItem, forceNewSeriennummer As Boolean, state As ApplicationStateInfo) As Boolean
            ' Goes through CreateSeriennummer without a label spool, so a fresh number is both
            ' drawn and kept.
            If forceNewSeriennummer OrElse item.Seriennummer = "" Then Return CreateSeriennummer(man, item, False, state, False) IsNot Nothing
            ' A given number is accepted only if it already exists; nothing is written then.
            If Basic.BasicFunctions.SeriennummerExist(man, item.Artikelnummer, item.AuspraegungID, item.Seriennummer) Then Return True
            Fehler(state, 5, "Seriennummer " & item.Seriennummer & " des Artikels " & item.Artikelnummer & " ist nicht vorhanden")
            Return False
        End Function

        ''' <summary>
        ''' Builds the name/value pairs for SqlSn.Command, with Art, Ausp and SN first and the extra
        ''' pairs after them, so more must hold an even count.
        ''' </summary>
        Private Shared Function Schluessel(man As Mandant, art As String, ausp As Integer, sn As String, ParamArray more() As Object) As Object()
            Return {"Art", art, "Ausp", ausp, "SN", sn}.Concat(more).ToArray()
        End Function

        ''' <summary>Sets the release state of the pallets holding the serial number; returns how many.</summary>
        Private Shared Function PalettenStatus(man As Mandant, art As String, ausp As Integer, sn As String, setClause As String, ParamArray more() As Object) As Integer
            ' Changes every pallet of the Mandant that has a link row for this serial number,
            ' joined on Versandeinheit and Belegjahr. setClause is spliced into the SQL text and
            ' may name only parameters passed in more. The result is the number of pallets
            ' changed.
            Return SqlSn.Command(man, "UPDATE abaPaletten SET " & setClause & " WHERE Mandant = @Mandant AND EXISTS (SELECT 1 FROM abaPalettenSeriennummern s WHERE s.Mandant = abaPaletten.Mandant AND s.Versandeinheit = abaPaletten.Versandeinheit AND s.Belegjahr = abaPaletten.Belegjahr AND s.Artikelnummer = @Art AND s.AuspraegungID = @Ausp AND s.Seriennummer = @SN)",
                               Schluessel(man, art, ausp, sn, more)).ExecuteNonQuery()
        End Function

        Private Shared Function Aendern(man As Mandant, art As String, ausp As Integer, sn As String, setClause As String, state As ApplicationStateInfo, ParamArray more() As Object) As Integer
            ' Changes the one row keyed by Mandant, article, variant and number. The result is the
            ' rows changed, which callers test before they touch pallets.
            Dim n = SqlSn.Command(man, "UPDATE abaSeriennummern SET " & setClause & " WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp AND Seriennummer = @SN", Schluessel(man, art, ausp, sn, more)).ExecuteNonQuery()
            ' Zero rows means the serial number does not exist; error 5 is recorded and the 0 is
            ' returned.
            If n = 0 Then Fehler(state, 5, "Seriennummer " & sn & " des Artikels " & art & " ist nicht vorhanden")
            Return n
        End Function

        ''' <summary>Releases the serial number (with the date and user when asked) and, with mitPaletten, its pallets; countUpdated counts both.</summary>
        Public Shared Sub SeriennummerFreigeben(man As Mandant, art As String, ausp As Integer, sn As String, mitDatum As Boolean, mitBenutzer As Boolean, mitPaletten As Boolean, ByRef countUpdated As Integer, state As ApplicationStateInfo)
            ' Datum and Von are always passed as parameters, but the clause names them only when
            ' mitDatum or mitBenutzer is set. Releasing also clears Sperrgrund.
            countUpdated = Aendern(man, art, ausp, sn, "FreigabeStatus = 1, Sperrgrund = 0" & If(mitDatum, ", Freigabedatum = @Datum", "") & If(mitBenutzer, ", FreigegebenVon = @Von", ""), state, "Datum", Date.Now, "Von", man.Benutzer.Name)
            ' Pallets are touched only when the serial number itself changed, and their count is
            ' added. Example: one serial number on two pallets gives countUpdated 3.
            If countUpdated > 0 AndAlso mitPaletten Then countUpdated += PalettenStatus(man, art, ausp, sn, "FreigabeStatus = 1, Sperrgrund = 0")
        End Sub

        ''' <summary>Releases (freigabe) or locks the serial number with reason, measure and comment; nurOffene changes it only while open.</summary>
        Public Shared Sub SeriennummerSperrgrundAendern(man As Mandant, art As String, ausp As Integer, sn As String, freigabe As Boolean, sperrgrund As Integer, bezeichnung As String, massnahme As String, kommentar As String,
                                                        nurOffene As Boolean, mitDatum As Boolean, mitBenutzer As Boolean, mitPaletten As Boolean, ByRef countUpdated As Integer, state As ApplicationStateInfo)
            Dim status = If(freigabe, STATUS_FREIGEGEBEN, STATUS_GESPERRT)
            ' A release clears the reason whatever the caller passed.
            If freigabe Then sperrgrund = 0
            ' With nurOffene, a serial number that exists with a state other than open is skipped
            ' with countUpdated 0 and no error. A missing number finds nothing here and falls
            ' through to Aendern, which records error 5.
            If nurOffene AndAlso SeriennummernItem.Lesen(man, "Artikelnummer = @Art AND AuspraegungID = @Ausp AND Seriennummer = @SN AND FreigabeStatus <> 0", Schluessel(man, art, ausp, sn)).Any() Then
                countUpdated = 0
                Return
            End If
            ' Bezeichnung, Massnahme and Kommentar are written on release as well as on lock, so a
            ' release overwrites them with the values given.
            countUpdated = Aendern(man, art, ausp, sn, "FreigabeStatus = @Status, Sperrgrund = @Grund, Bezeichnung = @Bez, Massnahme = @Mass, Kommentar = @Komm" & If(mitDatum, ", Freigabedatum = @Datum", "") & If(mitBenutzer, ", FreigegebenVon = @Von", ""),
                                   state, "Status", status, "Grund", sperrgrund, "Bez", bezeichnung, "Mass", massnahme, "Komm", kommentar, "Datum", Date.Now, "Von", man.Benutzer.Name)
            ' Pallets get the same state and reason as the serial number, but not its texts.
            If countUpdated > 0 AndAlso mitPaletten Then countUpdated += PalettenStatus(man, art, ausp, sn, "FreigabeStatus = @Status, Sperrgrund = @Grund", "Status", status, "Grund", CShort(sperrgrund))
        End Sub

        ''' <summary>Sets the serial number inactive and, with mitPaletten, its pallets.</summary>
        Public Shared Function SeriennummerInaktivSetzen(man As Mandant, art As String, ausp As Integer, sn As String, state As ApplicationStateInfo, mitPaletten As Boolean, ByRef countUpdated As Integer) As Boolean
            ' A missing serial number gives 0 and error 5, and the pallets are skipped.
            countUpdated = Aendern(man, art, ausp, sn, "Aktiv = 0", state)
            If countUpdated > 0 AndAlso mitPaletten Then countUpdated += PalettenStatus(man, art, ausp, sn, "Aktiv = 0")
            ' True only when the serial number row itself changed.
            Return countUpdated > 0
        End Function

        ''' <summary>Sets (aktiv) or takes back a special release of the serial number.</summary>
        Public Shared Sub SeriennummerSonderfreigabeAendern(man As Mandant, art As String, ausp As Integer, sn As String, aktiv As Boolean, sonderfreigabe As Integer, bezeichnung As String,
                                                            mitDatum As Boolean, mitBenutzer As Boolean, mitPaletten As Boolean, ByRef countUpdated As Integer, state As ApplicationStateInfo)
            ' Taking the release back (aktiv False) writes 0 and an empty text, whatever was
            ' passed. Date and user are still stamped when asked.
            countUpdated = Aendern(man, art, ausp, sn, "Sonderfreigabe = @Sf, SonderfreigabeBezeichnung = @Bez" & If(mitDatum, ", Freigabedatum = @Datum", "") & If(mitBenutzer, ", FreigegebenVon = @Von", ""),
                                   state, "Sf", If(aktiv, sonderfreigabe, 0), "Bez", If(aktiv, bezeichnung, ""), "Datum", Date.Now, "Von", man.Benutzer.Name)
            ' Only setting a special release touches pallets, and they are marked released
            ' (FreigabeStatus 1) rather than given the special release. Taking it back leaves the
            ' pallets as they are.
            If countUpdated > 0 AndAlso mitPaletten AndAlso aktiv Then countUpdated += PalettenStatus(man, art, ausp, sn, "FreigabeStatus = 1")
        End Sub

        ''' <summary>The active pallets holding the serial number (only those in the release state, when asked).</summary>
        Public Shared Function SeriennummerCountPaletten(man As Mandant, art As String, ausp As Integer, sn As String, freigabeStatusPruefen As Boolean, freigabeStatus As Integer) As Integer
            ' Counts only active, undeleted pallets linked to the serial number.
            Dim sql = "SELECT COUNT(*) FROM abaPaletten p WHERE p.Mandant = @Mandant AND p.Aktiv <> 0 AND p.IstGeloescht = 0 AND EXISTS (SELECT 1 FROM abaPalettenSeriennummern s WHERE s.Mandant = p.Mandant AND s.Versandeinheit = p.Versandeinheit AND s.Belegjahr = p.Belegjahr AND s.Artikelnummer = @Art AND s.AuspraegungID = @Ausp AND s.Seriennummer = @SN)"
            ' ISNULL makes a pallet with no state count as open (0).
            If freigabeStatusPruefen Then sql &= " AND ISNULL(p.FreigabeStatus, 0) = @Status"
            ' The Status pair is always passed, even when the clause does not use it.
            Return CInt(SqlSn.Command(man, sql, Schluessel(man, art, ausp, sn, "Status", CShort(freigabeStatus))).ExecuteScalar())
        End Function

        ''' <summary>Notes that the serial number passed the machine; False when it is not kept.</summary>
        Public Shared Function SeriennummerAddArbeitsplatz(man As Mandant, art As String, ausp As Integer, sn As String, maschinennummer As String) As Boolean
            ' An unknown serial number gives False, and nothing is written.
            If Not Basic.BasicFunctions.SeriennummerExist(man, art, ausp, sn) Then Return False
            ' Each call inserts a new row stamped with the current time, so repeated passes of one
            ' machine give several rows.
            SqlSn.Command(man, "INSERT INTO abaSeriennummernArbeitsplaetze (Mandant, Artikelnummer, AuspraegungID, Seriennummer, Maschinennummer, Datum) VALUES (@Mandant, @Art, @Ausp, @SN, @Masch, @Datum)",
                        Schluessel(man, art, ausp, sn, "Masch", maschinennummer, "Datum", Date.Now)).ExecuteNonQuery()
            Return True
        End Function

        ''' <summary>
        ''' Queues a label print request. SCOPE_IDENTITY in the same batch returns the new DruckID.
        ''' Booleans are stored as -1 or 0.
        ''' </summary>
        Friend Shared Function Druckauftrag(man As Mandant, art As String, ausp As Integer, sn As String, drucker As String, bericht As String, anzahl As Short, vorschau As Boolean, probe As Boolean) As SerienNrDruck
            Dim id = SqlSn.Command(man, "INSERT INTO abaSerienNrDruck (Mandant, Artikelnummer, AuspraegungID, Seriennummer, Drucker, Bericht, Anzahl, Vorschau, IstProbe, Datum) VALUES (@Mandant, @Art, @Ausp, @SN, @Drucker, @Bericht, @Anzahl, @Vorschau, @Probe, @Datum); SELECT SCOPE_IDENTITY()",
                                 Schluessel(man, art, ausp, sn, "Drucker", drucker, "Bericht", bericht, "Anzahl", anzahl, "Vorschau", CShort(If(vorschau, -1, 0)), "Probe", CShort(If(probe, -1, 0)), "Datum", Date.Now)).ExecuteScalar()
            ' The returned object mirrors the inserted row but carries no sample flag.
            Return New SerienNrDruck With {.DruckID = CInt(id), .Artikelnummer = art, .AuspraegungID = ausp, .Seriennummer = sn, .Drucker = drucker, .Bericht = bericht, .Anzahl = anzahl, .Vorschau = vorschau}
        End Function

        ''' <summary>Queues sample labels of a kept serial number for the printer and report (preview only when asked).</summary>
        Public Shared Function ProbenEtikett(man As Mandant, art As String, ausp As Integer, sn As String, drucker As String, bericht As String, anzahl As Short, preview As Boolean, previewManuellGesetzt As Boolean, state As ApplicationStateInfo) As SerienNrDruck
            ' An unknown serial number gives Nothing with error 5, and no request is queued.
            If Not Basic.BasicFunctions.SeriennummerExist(man, art, ausp, sn) Then Return CType(Fehler(state, 5, "Seriennummer " & sn & " des Artikels " & art & " ist nicht vorhanden"), SerienNrDruck)
            ' Marked as a sample (probe True), so ProbenEtiketten will list it until IstGedruckt
            ' is set.
            Return Druckauftrag(man, art, ausp, sn, drucker, bericht, anzahl, preview, True)
        End Function

        ''' <summary>The sample labels not printed yet.</summary>
        Public Shared Function ProbenEtiketten(man As Mandant, state As ApplicationStateInfo) As SerienNrDruckCollection
            Dim liste As New SerienNrDruckCollection
            ' Only samples not yet printed, in DruckID order, so the oldest request comes first.
            Using r = SqlSn.Command(man, "SELECT * FROM abaSerienNrDruck WHERE Mandant = @Mandant AND IstProbe <> 0 AND IstGedruckt = 0 ORDER BY DruckID").ExecuteReader()
                While r.Read()
                    ' Vorschau is stored as -1 or 0 and turned back into a Boolean. An empty queue
                    ' gives an empty list.
                    liste.Add(New SerienNrDruck With {.DruckID = r.GetInt32("DruckID"), .Artikelnummer = r.GetString("Artikelnummer"), .AuspraegungID = r.GetInt32("AuspraegungID"), .Seriennummer = r.GetString("Seriennummer"),
                              .Drucker = r.GetString("Drucker"), .Bericht = r.GetString("Bericht"), .Anzahl = r.GetInt16("Anzahl"), .Vorschau = r.GetInt16("Vorschau") <> 0})
                End While
            End Using
            Return liste
        End Function

    End Class

    ''' <summary>A label print request of a serial number.</summary>
    Public Class SerienNrDruck
        ''' <summary>
        ''' The identity of the row in abaSerienNrDruck; it stays 0 on an object that was never
        ''' inserted.
        ''' </summary>
        Public Property DruckID As Integer
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungID As Integer
        Public Property Seriennummer As String = ""
        Public Property Drucker As String = ""
        Public Property Bericht As String = ""
        Public Property Anzahl As Short
        Public Property Vorschau As Boolean
    End Class

    ''' <summary>
    ''' A plain list; ProbenEtiketten fills it in DruckID order.
    ''' </summary>
    Public Class SerienNrDruckCollection
        Inherits List(Of SerienNrDruck)
    End Class

End Namespace
