' Batch release of MDE documents into sales/purchase documents: picks the open MDE documents of one MDE
' document type (not processed, no target documents; optionally by ID list, device and filter fields), builds
' one ERP document per MDE document and writes the run's protocol.
Imports System.Data.SqlClient
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegConverterAbfBelege

        Public Property Mandant As Mandant
        Public Property Message As Sagede.OfficeLine.Wawi.Basic.Message

        ''' <summary>Returns the licence answer of the host (the stand-in refuses).</summary>
        Public Function Initialize(man As Mandant, belegjahr As Short, mdeBelegart As String, lErfassungsart As Sagede.OfficeLine.Wawi.Tools.Erfassungsart, lModeAutoFreigabe As MdeEnum.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES, suppressMessages As Boolean, oMsg As Sagede.OfficeLine.Wawi.Basic.Message, oErrors As ApplicationStateInfo) As Boolean
            ' The order matters: Errors must exist before SetMdeBelegart, which may append error
            ' 10, and before the licence check writes into it.
            Mandant = man
            Me.Belegjahr = belegjahr
            Erfassungsart = lErfassungsart
            ModeAutoFreigabe = lModeAutoFreigabe
            Me.SuppressMessages = suppressMessages
            Message = oMsg
            ' When the caller passes an error object, every error of the run lands in that same
            ' object.
            Errors = If(oErrors, New ApplicationStateInfo())
            MdeProtokoll = New MdeProtokoll()
            ' One protocol collects the entries of every document in the run. BelegeFreigeben
            ' saves it once at the end.
            MdeProtokoll.Initialize(man)
            PrintAbfBelege = New List(Of Sagede.OfficeLine.Wawi.BelegEngine.Beleg)
            PrintMdeBelege = New MdeBelege()
            Filter = New belnetor.OfficeLine.Shared.FilterCollection()
            ' The result is ignored here. An unknown type leaves MdeBelegart as Nothing and error
            ' 10 in Errors, while Initialize still returns the licence answer.
            SetMdeBelegart(mdeBelegart, True)
            _Lizenz = LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, suppressMessages, Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it the release refuses with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        ''' <summary>
        ''' This looks up the type by its code for the company. When it is not found, MdeBelegart
        ''' becomes Nothing and the function returns False.
        ''' </summary>
        Public Function SetMdeBelegart(mdeBelegart As String, arg1 As Object) As Boolean
            Me.MdeBelegart = MdeBelegarten.Laden(Mandant, mdeBelegart)
            If Me.MdeBelegart Is Nothing Then Errors.AppendError(10, "MDE-Belegart " & mdeBelegart & " nicht gefunden")
            Return Me.MdeBelegart IsNot Nothing
        End Function

        ''' <summary>Keys (MachineID, SessionID, MdeBelID) of the MDE documents a release picks.</summary>
        Public Function Auswahl(sBelIdList As String, bAllBelege As Boolean, sMachineID4Beleg As String) As List(Of Tuple(Of String, Integer, Long))
            ' The command runs on the device's connection and its current transaction, so it reads
            ' within the same transaction.
            Dim con = Mandant.MainDevice.GenericConnection
            Dim cmd As New SqlCommand("", con.Connection, con.Transaction)
            ' Only documents of this type that are not processed and are not Soll documents are
            ' picked.
            Dim sql = "SELECT MachineID, SessionID, MdeBelID FROM abaMdeBelege WHERE Mandant = @Mandant AND MdeBelegKennzeichen = @Kz AND IstVerarbeitet = 0 AND IstSollBeleg = 0"
            cmd.Parameters.AddWithValue("@Mandant", Mandant.Id)
            cmd.Parameters.AddWithValue("@Kz", MdeBelegart.Kennzeichen)
            ' An empty or Nothing device ID leaves the devices unrestricted.
            If Not String.IsNullOrEmpty(sMachineID4Beleg) Then
                sql &= " AND MachineID = @MachineID"
                cmd.Parameters.AddWithValue("@MachineID", sMachineID4Beleg)
            End If
            ' For example, sBelIdList "4; 7,9" gives IDs 4, 7 and 9 and the clause "MdeBelID IN
            ' (@B0, @B1, @B2)". An empty list returns no keys without querying at all.
            If Not bAllBelege Then
                Dim ids = Liste(sBelIdList)
                If ids.Count = 0 Then Return New List(Of Tuple(Of String, Integer, Long))
                sql &= " AND MdeBelID IN (" & String.Join(", ", ids.Select(Function(id, i) "@B" & i)) & ")"
                For i = 0 To ids.Count - 1
                    cmd.Parameters.AddWithValue("@B" & i, ids(i))
                Next
            End If
            Dim n = 0
            For Each f In Filter
                ' Each filter entry adds an equality test on the column named by its key. A "]" in
                ' the key is doubled, so the name stays inside the brackets, and the value goes in
                ' as a parameter.
                sql &= " AND [" & f.Key.Replace("]", "]]") & "] = @F" & n
                ' A Nothing value is bound as DBNull.
                cmd.Parameters.AddWithValue("@F" & n, If(f.Value, DBNull.Value))
                n += 1
            Next
            ' Documents are released in this order: by date, then by ID.
            cmd.CommandText = sql & " ORDER BY Belegdatum, MdeBelID"
            Dim result As New List(Of Tuple(Of String, Integer, Long))
            Using r = cmd.ExecuteReader()
                While r.Read()
                    result.Add(Tuple.Create(CStr(r("MachineID")), CInt(r("SessionID")), CLng(r("MdeBelID"))))
                End While
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Splits on commas and semicolons, drops empty pieces and trims each one, so "1;;2" gives
        ''' 1 and 2. Nothing gives an empty list, and a non-numeric piece makes CLng throw.
        ''' </summary>
        Private Shared Function Liste(text As String) As List(Of Long)
            Return (If(text, "")).Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) CLng(t.Trim())).ToList()
        End Function

        Public Function BelegFreigabeAbf(sBelIdList As String, lPosMode As MdeEnum.MDE_BELEGFREIGABE_POS_MODES, sPosIdList As String, bAllBelege As Boolean, sMachineID4Beleg As String) As Boolean
            ' AndAlso means no document is picked when Lizenziert returns False.
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso BelegeFreigeben(sBelIdList, lPosMode, sPosIdList, bAllBelege, sMachineID4Beleg)
        End Function

        ''' <summary>
        ''' Builds one ERP document per picked MDE document; with POS_AUSWAHL only the positions whose MdeBelPosID
        ''' stands in sPosIdList. An MDE document another user holds, or one the build refuses, is left open and
        ''' logged as an error. True when every picked document was built.
        ''' </summary>
        Public Function BelegeFreigeben(sBelIdList As String, lPosMode As MdeEnum.MDE_BELEGFREIGABE_POS_MODES, sPosIdList As String, bAllBelege As Boolean, sMachineID4Beleg As String) As Boolean
            ' Without a found type, this returns False before any meter event and without saving
            ' the protocol.
            If MdeBelegart Is Nothing Then Return False
            Dim belege = Auswahl(sBelIdList, bAllBelege, sMachineID4Beleg)
            ' The position IDs are parsed once and serve every document, but only in POS_AUSWAHL
            ' mode.
            Dim posIds = Liste(sPosIdList)
            Dim alleOk = True
            ' The meter total is the number of picked documents, and each step below adds 1.
            RaiseEvent MeterInit(Me, New TaskMeterInitEventArgs("MDE-Belegfreigabe " & MdeBelegart.Kennzeichen, belege.Count))
            For Each key In belege
                RaiseEvent MeterUpdate(Me, New TaskMeterUpdateEventArgs(1))
                ' A failure does not stop the loop: the remaining documents are still built, but
                ' the result becomes False.
                If Not Freigeben(key, lPosMode, posIds) Then alleOk = False
            Next
            RaiseEvent MeterRemove(Me, EventArgs.Empty)
            ' The run's success and error entries are saved together, once, after all documents.
            MdeProtokoll.Save()
            Return alleOk
        End Function

        Private Function Freigeben(key As Tuple(Of String, Integer, Long), lPosMode As MdeEnum.MDE_BELEGFREIGABE_POS_MODES, posIds As List(Of Long)) As Boolean
            Dim beleg As New MdeBeleg()
            beleg.Initialize(Mandant, Belegjahr, MdeBelegart.Kennzeichen)
            ' MdeBeleg always points to the latest document tried, including one that failed.
            MdeBeleg = beleg
            Dim fehler As New ApplicationStateInfo()
            ' The lock is tried only after Load succeeds. Lock errors go into fehler.
            Dim ok = beleg.Load(key.Item1, key.Item2, key.Item3, MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0) AndAlso beleg.LockSemaphore(fehler)
            If ok AndAlso lPosMode = MdeEnum.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_AUSWAHL Then
                ' Only MdePositionen shrinks: with posIds 2 and 3, positions 1, 2 and 3 leave 2
                ' and 3. An empty sPosIdList removes every position.
                beleg.MdePositionen.RemoveAll(Function(p) Not posIds.Contains(p.MdeBelPosId))
            End If
            If ok Then
                ' auto is True only in the AUTO import mode.
                Dim engine = Bauen(Mandant, Belegjahr, beleg, fehler, ModeAutoFreigabe = MdeEnum.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES.MDE_BELEGFREIGABE_AUTO_IMPORT_AUTO, SuppressMessages)
                If engine IsNot Nothing Then
                    ' Only a sales/purchase engine yields a Beleg to print.
                    If TypeOf engine.Engine Is MdeBuildAbfBelege Then PrintAbfBelege.Add(CType(engine.Engine, MdeBuildAbfBelege).Beleg)
                    PrintMdeBelege.Add(beleg)
                    ' The engine's protocol entries move into the run's protocol, stamped with the
                    ' company, the device and the MDE type.
                    For Each eintrag In engine.MdeProtokoll
                        eintrag.Parent = MdeProtokoll
                        eintrag.Mandant = Mandant
                        eintrag.MdeMachineID = beleg.MachineID
                        eintrag.MdeBelegKennzeichen = beleg.MdeBelegKennzeichen
                        MdeProtokoll.Add(eintrag)
                    Next
                    Return True
                End If
            End If
            ' The text is the lock and build errors followed by the document's own errors.
            Dim text = fehler.GetDescriptionSummary() & beleg.Errors.GetDescriptionSummary()
            Errors.AppendError(11, "MDE-Beleg " & key.Item3 & ": " & text)
            ' The protocol type is set to error before the entry is added.
            MdeProtokoll.lProtokollTyp = MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER
            MdeProtokoll.AddItem(key.Item1, key.Item2, key.Item3, beleg.MdeBelegArt, MdeBelegart.Kennzeichen, "", 0, 0, 0, 0, beleg.Empfaenger, beleg.Matchcode,
                                 Belegjahr, beleg.Belegdatum, 0, "", beleg.Belegkennzeichen, beleg.Belegart, text)
            Return False
        End Function

        ''' <summary>
        ''' Builds the target of one MDE document by the build engine the factory picks for its type; Nothing when
        ''' nothing was built. A sales/purchase document is built here step by step behind the engine's licence check:
        ''' the host's licence answer of this run is the one the converter's Initialize gave. The other engines run by
        ''' Prepare/Execute.
        ''' </summary>
        Friend Shared Function Bauen(man As Mandant, belegjahr As Short, beleg As MdeBeleg, fehler As ApplicationStateInfo, auto As Boolean, silent As Boolean) As MdeBuildEngine
            ' The factory's errors are kept apart and are copied into fehler only on the
            ' Prepare/Execute path.
            Dim engineFehler As New ApplicationStateInfo()
            Dim engine = CType(MdeBuildEngineFactory.CreateBuildEngine(man, belegjahr, beleg, engineFehler, auto), MdeBuildEngine)
            ' Whether the engine is a MdeBuildAbfBelege decides the path.
            Dim build = TryCast(engine.Engine, MdeBuildAbfBelege)
            If build Is Nothing Then
                engine.Prepare()
                engine.Execute()
                For Each eintrag In engineFehler
                    fehler.AppendError(eintrag.Number, eintrag.Description)
                Next
                ' Even after Execute, the result is Nothing when no result was produced.
                Return If(engine.BelegResults.Count > 0, engine, Nothing)
            End If
            ' The build writes into the caller's fehler, so Freigeben's text includes its errors.
            build.Errors = fehler
            ' Preparing and creating the document must both succeed before any position is taken
            ' over.
            If Not MdeBuildBase.Vorbereiten(beleg, fehler) OrElse Not build.BelegAnlegen() Then Return Nothing
            ' Only the selected positions in MdePositionen go into the document.
            For Each pos In beleg.MdePositionen
                build.PositionUebernehmen(pos, False)
            Next
            If Not build.BelegSpeichern() Then Return Nothing
            ' The status is set only after a successful save. The result key is the document's
            ' Handle as a string.
            build.BelegStatusSetzen(True)
            engine.BelegResults.Add(New MdeBelegResult With {.Key = CStr(build.Beleg.Handle), .Type = MdeEnum.MdeResultTyp.Beleg})
            Return engine
        End Function

        ''' <summary>Deletes the MDE documents of this type that refer to the given document (ReferenzBelID).</summary>
        Public Function BelegFreigabeAbfDelete(referenzBelId As Integer) As Boolean
            If Not MdeBuildBase.Lizenziert(Lizenz, Errors) Then Return False
            ' MdeBelID is read as a Decimal and converted to Long.
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT MachineID, SessionID, MdeBelID FROM abaMdeBelege WHERE Mandant = @Mandant AND MdeBelegKennzeichen = @Kz AND ReferenzBelID = @RefBelID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("Kz", GetType(String), MdeBelegart.Kennzeichen)
            cmd.AppendInParameter("RefBelID", GetType(Long), CLng(referenzBelId))
            Dim keys As New List(Of Tuple(Of String, Integer, Long))
            Using r = cmd.ExecuteReader()
                While r.Read()
                    keys.Add(Tuple.Create(r.GetString("MachineID"), r.GetInt32("SessionID"), CLng(r.GetDecimal("MdeBelID"))))
                End While
            End Using
            ' All keys are read first, so the reader is closed before the deletes run on the same
            ' connection.
            For Each key In keys
                ' Each document gets only its key and Initialize before Delete. The function
                ' returns True whatever the deletes return.
                Dim beleg As New MdeBeleg With {.MachineID = key.Item1, .SessionId = key.Item2, .MdeBelID = key.Item3}
                beleg.Initialize(Mandant, Belegjahr, MdeBelegart.Kennzeichen)
                beleg.Delete(True)
            Next
            Return True
        End Function

        ''' <summary>
        ''' This only drops the references to the last document and to the print lists.
        ''' </summary>
        Public Sub Dispose()
            MdeBeleg = Nothing
            PrintAbfBelege = Nothing
            PrintMdeBelege = Nothing
        End Sub

    End Class

End Namespace
