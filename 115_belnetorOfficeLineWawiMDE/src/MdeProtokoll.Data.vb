' MDE protocol rows (abaMdeProtokoll): the next JobID of a run and the insert of one row.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeProtokoll

        ''' <summary>
        ''' Reads and writes the protocol table abaMdeProtokoll per client (Mandant) through the
        ''' main device's generic connection. NeueJobID returns the next run number: the highest
        ''' JobID of the client plus one, or 1 when the client has no rows yet, because ISNULL turns
        ''' the empty MAX into 0. Schreiben inserts one row under a given JobID and returns the
        ''' identity the database assigned to it. MdeProtokollItem.Save calls NeueJobID only when no
        ''' JobID is known, and then calls Schreiben for the item.
        ''' </summary>
        Friend Shared Function NeueJobID(man As Mandant) As Integer
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT ISNULL(MAX(JobID), 0) + 1 FROM abaMdeProtokoll WHERE Mandant = @Mandant")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            Return CInt(cmd.ExecuteScalar())
        End Function

        ''' <summary>Inserts one row and gives its ID.</summary>
        Friend Shared Function Schreiben(man As Mandant, jobID As Integer, typ As MdeEnum.MDE_PROTOKOLL_TYPEN, machineID As String, sessionID As Integer, mdeBelID As Object,
                                         mdeKennzeichen As String, mdeBelegart As String, belegkennzeichen As String, belegart As String, belID As Integer, belegnummer As String,
                                         belegdatum As Date, belegjahr As Short, empfaenger As String, matchcode As String, anzahl1 As Integer, anzahl2 As Integer,
                                         betrag1 As Decimal, betrag2 As Decimal, wkz As String, fehlerText As String) As Integer
            ' The trailing SELECT SCOPE_IDENTITY() returns the new row's identity from the same
            ' batch, so ExecuteScalar yields the ID, which CInt converts.
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("INSERT INTO abaMdeProtokoll (Mandant, JobID, ProtokollTyp, MdeMachineID, MdeSessionID, MdeBelID, MdeBelegKennzeichen, MdeBelegart, Belegkennzeichen, Belegart, BelID, Belegnummer, Belegdatum, Belegjahr, Empfaenger, Matchcode, Anzahl1, Anzahl2, Betrag1, Betrag2, Wkz, FehlerText, Bearbeiter) VALUES (@Mandant, @JobID, @Typ, @MachineID, @SessionID, @MdeBelID, @MdeKz, @MdeArt, @Kz, @Art, @BelID, @Nr, @Datum, @Jahr, @Empf, @Matchcode, @Anzahl1, @Anzahl2, @Betrag1, @Betrag2, @Wkz, @Fehler, @Bearbeiter); SELECT SCOPE_IDENTITY()")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("JobID", GetType(Integer), jobID)
            cmd.AppendInParameter("Typ", GetType(Short), CShort(typ))
            cmd.AppendInParameter("MachineID", GetType(String), machineID)
            cmd.AppendInParameter("SessionID", GetType(Integer), sessionID)
            ' Nothing, DBNull and an empty string all become Nothing; anything else is converted
            ' to Long, e.g. the string "42" becomes 42L.
            cmd.AppendInParameter("MdeBelID", GetType(Long), If(mdeBelID Is Nothing OrElse IsDBNull(mdeBelID) OrElse CStr(mdeBelID) = "", Nothing, CObj(CLng(mdeBelID))))
            cmd.AppendInParameter("MdeKz", GetType(String), mdeKennzeichen)
            cmd.AppendInParameter("MdeArt", GetType(String), mdeBelegart)
            cmd.AppendInParameter("Kz", GetType(String), belegkennzeichen)
            cmd.AppendInParameter("Art", GetType(String), belegart)
            cmd.AppendInParameter("BelID", GetType(Integer), belID)
            cmd.AppendInParameter("Nr", GetType(String), belegnummer)
            ' Date.MinValue marks an unset date and is passed as Nothing instead of the date
            ' itself.
            cmd.AppendInParameter("Datum", GetType(Date), If(belegdatum = Date.MinValue, Nothing, CObj(belegdatum)))
            cmd.AppendInParameter("Jahr", GetType(Short), belegjahr)
            cmd.AppendInParameter("Empf", GetType(String), empfaenger)
            cmd.AppendInParameter("Matchcode", GetType(String), matchcode)
            cmd.AppendInParameter("Anzahl1", GetType(Integer), anzahl1)
            cmd.AppendInParameter("Anzahl2", GetType(Integer), anzahl2)
            cmd.AppendInParameter("Betrag1", GetType(Decimal), betrag1)
            cmd.AppendInParameter("Betrag2", GetType(Decimal), betrag2)
            cmd.AppendInParameter("Wkz", GetType(String), wkz)
            cmd.AppendInParameter("Fehler", GetType(String), fehlerText)
            ' The editor is not a parameter of Schreiben; it is always the name of the client's
            ' current user.
            cmd.AppendInParameter("Bearbeiter", GetType(String), man.Benutzer.Name)
            Return CInt(cmd.ExecuteScalar())
        End Function

    End Class

End Namespace
