' MDE document: load, save, delete and lock one document of the handhelds' tables (abaMdeBelege with
' positions abaMdeBelegePositionen and references abaMdeBelegePositionenReferenz).
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBeleg

        Public Property Mandant As Mandant

        Public Function Initialize(man As Mandant, belegjahr As Short, mdeBelegKennzeichen As String) As Boolean
            Mandant = man
            Me.Belegjahr = belegjahr
            Me.MdeBelegKennzeichen = mdeBelegKennzeichen
            Errors = New ApplicationStateInfo()
            MdePositionen = New MdePositionen()
            Return True
        End Function

        ''' <summary>
        ''' The four keys are read from the current properties each time a command is built, so
        ''' MachineID, SessionId and MdeBelID must be set first; Load assigns them before its first
        ''' query.
        ''' </summary>
        Private Function Command(sql As String) As IGenericCommand
            Return Schluessel(Mandant, sql, MachineID, SessionId, MdeBelID)
        End Function

        ''' <summary>A command with the company and the keys of an MDE document (@Mandant, @MachineID, @SessionID, @MdeBelID) as parameters.</summary>
        Friend Shared Function Schluessel(man As Mandant, sql As String, machineID As String, sessionID As Integer, mdeBelID As Long) As IGenericCommand
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("MachineID", GetType(String), machineID)
            cmd.AppendInParameter("SessionID", GetType(Integer), sessionID)
            cmd.AppendInParameter("MdeBelID", GetType(Long), mdeBelID)
            Return cmd
        End Function

        ''' <summary>
        ''' The leading space lets the clause be appended straight after a table name, and
        ''' LockSemaphore appends a further AND condition after it.
        ''' </summary>
        Private Const KeyClause As String = " WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID"

        ''' <summary>
        ''' A NULL column reads as "", so the string properties filled by Load never receive Nothing
        ''' from the database.
        ''' </summary>
        Friend Shared Function Text(r As IGenericReader, name As String) As String
            Return If(r.IsDBNull(name), "", r.GetString(name))
        End Function

        ''' <summary>
        ''' lSaveMode is not used here. On a missing header row the method reports error 1 and
        ''' returns False before the positions are touched, so positions from an earlier load stay
        ''' in place.
        ''' </summary>
        Public Function Load(machId As String, sessionID As Integer, belId As Long, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            MachineID = machId
            Me.SessionId = sessionID
            MdeBelID = belId
            Me.AenderungsNummer = aenderungsNummer
            Using r = Command("SELECT * FROM abaMdeBelege" & KeyClause).ExecuteReader()
                If Not r.Read() Then
                    Errors.AppendError(1, "MDE-Beleg " & machId & "/" & sessionID & "/" & belId & " nicht gefunden")
                    Return False
                End If
                MdeBelegKennzeichen = Text(r, "MdeBelegKennzeichen")
                MdeBelegArt = Text(r, "MdeBelegart")
                Belegkennzeichen = Text(r, "BelegKennzeichen")
                Belegart = Text(r, "Belegart")
                Empfaenger = Text(r, "Empfaenger")
                EmpfaengerILN = Text(r, "EmpfaengerILN")
                ' For nullable columns a NULL leaves the property unchanged, e.g. Belegjahr keeps
                ' the year given to Initialize.
                If Not r.IsDBNull("Belegdatum") Then Belegdatum = r.GetDateTime("Belegdatum")
                If Not r.IsDBNull("Belegjahr") Then Belegjahr = r.GetInt16("Belegjahr")
                MdeErfasser = Text(r, "MdeErfasser")
                Referenznummer = Text(r, "Referenznummer")
                ' The column is read as Decimal and narrowed with CInt, which throws for values
                ' outside the Integer range.
                If Not r.IsDBNull("ReferenzBelID") Then ReferenzBelId = CInt(r.GetDecimal("ReferenzBelID"))
                ReferenzTyp = Text(r, "ReferenzTyp")
                Bestellnummer = Text(r, "Bestellnummer")
                Memo = Text(r, "Memo")
                Kostenstelle = Text(r, "Kostenstelle")
                Kostentraeger = Text(r, "Kostentraeger")
                Matchcode = Text(r, "Matchcode")
                If Not r.IsDBNull("BelIdKHK") Then BelIdKHK = r.GetInt32("BelIdKHK")
                BelegnummerKHK = Text(r, "BelegnummerKHK")
                InBearbeitung = Text(r, "InBearbeitung")
                ' Flags are stored as Short and any nonzero value counts as True; Save writes True
                ' as -1.
                IstVerarbeitet = r.GetInt16("IstVerarbeitet") <> 0
                IstBearbeitet = r.GetInt16("IstBearbeitet") <> 0
                IstSollBeleg = r.GetInt16("IstSollBeleg") <> 0
                IstSammelbeleg = r.GetInt16("IstSammelbeleg") <> 0
            End Using
            ' Both collections are reset first so that calling Load again does not append the
            ' positions a second time.
            MdePositionen = New MdePositionen()
            MdePositionenAll.Clear()
            ' Ordering by PosIndex, then MdeBelPosID, gives a stable position order even when two
            ' positions share a PosIndex.
            Using r = Command("SELECT * FROM abaMdeBelegePositionen" & KeyClause & " ORDER BY PosIndex, MdeBelPosID").ExecuteReader()
                While r.Read()
                    ' Each position gets its parent, the document keys, an empty reference
                    ' collection and its own error list before Lesen fills in the row.
                    Dim p As New MdeBelegPosition With {.Parent = Me, .MachineID = MachineID, .SessionId = SessionId, .MdeBelID = MdeBelID,
                        .MdePosReferenzen = New MdePosReferenzen(), .Errors = New ApplicationStateInfo()}
                    p.Lesen(r)
                    MdePositionen.Add(p)
                    MdePositionenAll.Add(p)
                End While
            End Using
            ' References are attached by MdeBelPosID with a linear search through
            ' MdePositionenAll; a reference whose position was not loaded is skipped.
            Using r = Command("SELECT * FROM abaMdeBelegePositionenReferenz" & KeyClause).ExecuteReader()
                While r.Read()
                    Dim posId = r.GetInt32("MdeBelPosID")
                    Dim p = MdePositionenAll.FirstOrDefault(Function(x) x.MdeBelPosId = posId)
                    If p IsNot Nothing Then p.ReferenzLesen(r)
                End While
            End Using
            Return True
        End Function

        ''' <summary>
        ''' MDE_SAVE_MODE_NEU inserts and every other mode updates by key. useOwnTrans is not used,
        ''' and the result is True whatever the number of affected rows. Only the columns bound in
        ''' AppendValues are written, so on update, columns such as EmpfaengerILN, Bestellnummer or
        ''' Kostenstelle keep their stored values.
        ''' </summary>
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, useOwnTrans As Boolean) As Boolean
            If lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU Then
                Dim ins = Command("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, MdeBelegart, BelegKennzeichen, Belegart, Empfaenger, Belegdatum, Belegjahr, MdeErfasser, Referenznummer, ReferenzBelID, Memo, IstVerarbeitet, BelIdKHK, BelegnummerKHK) VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @Kz, @Art, @BelKz, @BelArt, @Empf, @Datum, @Jahr, @Erf, @RefNr, @RefBelID, @Memo, @Verarb, @BelIdKHK, @BelNrKHK)")
                AppendValues(ins)
                ins.ExecuteNonQuery()
            Else
                Dim upd = Command("UPDATE abaMdeBelege SET MdeBelegKennzeichen = @Kz, MdeBelegart = @Art, BelegKennzeichen = @BelKz, Belegart = @BelArt, Empfaenger = @Empf, Belegdatum = @Datum, Belegjahr = @Jahr, MdeErfasser = @Erf, Referenznummer = @RefNr, ReferenzBelID = @RefBelID, Memo = @Memo, IstVerarbeitet = @Verarb, BelIdKHK = @BelIdKHK, BelegnummerKHK = @BelNrKHK" & KeyClause)
                AppendValues(upd)
                upd.ExecuteNonQuery()
            End If
            Return True
        End Function

        ''' <summary>
        ''' The INSERT and the UPDATE share these parameter names, so a column added to one
        ''' statement needs its parameter here for both.
        ''' </summary>
        Private Sub AppendValues(cmd As IGenericCommand)
            cmd.AppendInParameter("Kz", GetType(String), MdeBelegKennzeichen)
            cmd.AppendInParameter("Art", GetType(String), MdeBelegArt)
            cmd.AppendInParameter("BelKz", GetType(String), Belegkennzeichen)
            cmd.AppendInParameter("BelArt", GetType(String), Belegart)
            cmd.AppendInParameter("Empf", GetType(String), Empfaenger)
            cmd.AppendInParameter("Datum", GetType(Date), Belegdatum)
            cmd.AppendInParameter("Jahr", GetType(Short), Belegjahr)
            cmd.AppendInParameter("Erf", GetType(String), MdeErfasser)
            cmd.AppendInParameter("RefNr", GetType(String), Referenznummer)
            ' The Integer is widened to Long to match the parameter's declared type.
            cmd.AppendInParameter("RefBelID", GetType(Long), CLng(ReferenzBelId))
            cmd.AppendInParameter("Memo", GetType(String), Memo)
            cmd.AppendInParameter("Verarb", GetType(Short), CShort(If(IstVerarbeitet, -1, 0)))
            ' A BelIdKHK of 0 is written as NULL. Because Load leaves the property unchanged on
            ' NULL, a reload restores 0 only if the property already held 0.
            cmd.AppendInParameter("BelIdKHK", GetType(Integer), If(BelIdKHK = 0, Nothing, CObj(BelIdKHK)))
            cmd.AppendInParameter("BelNrKHK", GetType(String), BelegnummerKHK)
        End Sub

        ''' <summary>
        ''' Rows are deleted child tables first (references, then positions, then the header), each
        ''' as its own statement; useOwnTrans is not used and the result is always True.
        ''' </summary>
        Public Function Delete(useOwnTrans As Boolean) As Boolean
            For Each table In {"abaMdeBelegePositionenReferenz", "abaMdeBelegePositionen", "abaMdeBelege"}
                Command("DELETE FROM " & table & KeyClause).ExecuteNonQuery()
            Next
            Return True
        End Function

        ''' <summary>Marks the document as being worked on by this user; refused while another user holds it.</summary>
        Public Function LockSemaphore(errors As ApplicationStateInfo) As Boolean
            ' The UPDATE matches only when the document is free or already held by the same user,
            ' so the same user can lock it again. For example, if user A holds it and B calls this
            ' method, no row matches and B gets error 2. A document that does not exist also gives
            ' zero rows and the same error.
            Dim user = Mandant.Benutzer.Name
            Dim cmd = Command("UPDATE abaMdeBelege SET InBearbeitung = @User" & KeyClause & " AND (InBearbeitung IS NULL OR InBearbeitung = '' OR InBearbeitung = @User)")
            cmd.AppendInParameter("User", GetType(String), user)
            If cmd.ExecuteNonQuery() = 0 Then
                errors.AppendError(2, "MDE-Beleg " & MdeBelID & " wird bearbeitet")
                Return False
            End If
            ' The in-memory holder is set only after the database accepted the lock.
            InBearbeitung = user
            Return True
        End Function

    End Class

End Namespace
