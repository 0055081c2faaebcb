' Data access of the production extensions: the own tables (Sql/*.sql) and the host's production order table.
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine

Public Module SqlPps

    ''' <summary>
    ''' Every command gets the company as parameter Mandant first. The remaining arguments are
    ''' name/value pairs: even positions are names, odd positions are values. A Nothing value is
    ''' declared as a String parameter. Pairs that the SQL does not use are still appended, as
    ''' Bestand does with Platz.
    ''' </summary>
    Friend Function Command(man As Mandant, sql As String, ParamArray values() As Object) As IGenericCommand
        Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
        cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
        For i = 0 To values.Length - 1 Step 2
            cmd.AppendInParameter(CStr(values(i)), If(values(i + 1) Is Nothing, GetType(String), values(i + 1).GetType()), values(i + 1))
        Next
        Return cmd
    End Function

    ''' <summary>The stock-history booking of a feedback (material issue): one row per feedback.</summary>
    Public Function LagerbestaendeHistorischBuchungSaveCommand(man As Mandant, rm As Rueckmeldung) As IGenericCommand
        ' The feedback's Handle is stored as RueckmeldungID. Datum is the moment of booking, not
        ' the count date. The booking collection's date filter relies on this timestamp to decide
        ' which count a booking follows.
        Return Command(man, "INSERT INTO abaLagerbestaendeHistorieBuchungen (Mandant, RueckmeldungID, RueckmeldungTyp, FaBelID, Artikelnummer, AuspraegungID, MengeBasis, Datum) VALUES (@Mandant, @ID, @Typ, @FaBelID, @Art, @Ausp, @Menge, @Datum)",
                       "ID", rm.Handle, "Typ", rm.RueckmeldungTyp, "FaBelID", rm.FaBelID, "Art", rm.Artikelnummer, "Ausp", rm.AuspraegungId, "Menge", rm.Menge, "Datum", Date.Now)
    End Function

    ''' <summary>Adds the quantity reported by a complete finish report to the order and marks the order as completely reported.</summary>
    Public Sub UpdateFaIstMengeGesamtFM(man As Mandant, faBelId As Integer, menge As Decimal)
        ' Adds to the stored actual quantity rather than setting it, so each call adds its
        ' quantity again.
        Command(man, "UPDATE KHKPpsFertigungsauftraege SET Istmenge = Istmenge + @Menge WHERE Mandant = @Mandant AND FaBelID = @FaBelID", "Menge", menge, "FaBelID", faBelId).ExecuteNonQuery()
        SetGesamtFmKennzeichen(man, faBelId, True)
    End Sub

    Public Sub SetGesamtFmKennzeichen(man As Mandant, faBelId As Integer, gesamtFm As Boolean)
        ' Delete-then-insert keeps at most one mark row per order. Passing False only removes the
        ' mark.
        Command(man, "DELETE FROM abaPpsGesamtFm WHERE Mandant = @Mandant AND FaBelID = @FaBelID", "FaBelID", faBelId).ExecuteNonQuery()
        If gesamtFm Then Command(man, "INSERT INTO abaPpsGesamtFm (Mandant, FaBelID, Datum) VALUES (@Mandant, @FaBelID, @Datum)", "FaBelID", faBelId, "Datum", Date.Now).ExecuteNonQuery()
    End Sub

    Public Function HatGesamtFmKennzeichen(man As Mandant, faBelId As Integer) As Boolean
        ' Any mark row, even a duplicate, counts as marked.
        Return CInt(Command(man, "SELECT COUNT(*) FROM abaPpsGesamtFm WHERE Mandant = @Mandant AND FaBelID = @FaBelID", "FaBelID", faBelId).ExecuteScalar()) > 0
    End Function

    ''' <summary>The open production orders (state 0) in the id range.</summary>
    Public Function OffeneFaBelIds(man As Mandant, von As Integer, bis As Integer) As List(Of Integer)
        Dim ids As New List(Of Integer)
        ' The id range is inclusive at both ends. Only open orders (state 0) are returned, in
        ' ascending id order.
        Using r = Command(man, "SELECT FaBelID FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID >= @Von AND FaBelID <= @Bis AND Status = 0 ORDER BY FaBelID", "Von", von, "Bis", bis).ExecuteReader()
            While r.Read()
                ids.Add(r.GetInt32("FaBelID"))
            End While
        End Using
        Return ids
    End Function

    Public Function Bestand(man As Mandant, artikel As String, auspraegungId As Integer, platzId As Integer) As Decimal
        ' ISNULL(SUM, 0) returns 0 when no stock rows match, so CDec never receives DBNull.
        Dim sql = "SELECT ISNULL(SUM(Bestand), 0) FROM KHKLagerplatzbestaende WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp"
        ' A bin id of 0 sums the stock over all bins of the article and variant.
        If platzId <> 0 Then sql &= " AND PlatzID = @Platz"
        Return CDec(Command(man, sql, "Art", artikel, "Ausp", auspraegungId, "Platz", platzId).ExecuteScalar())
    End Function

End Module
