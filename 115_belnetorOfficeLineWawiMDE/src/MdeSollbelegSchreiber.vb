' MDE target documents (Sollbelege) the host's jobs hand to the handhelds: head in abaMdeBelege (IstSollBeleg),
' lines in abaMdeBelegePositionen with source and target bin. Written under this machine's name and the job's
' connection as session; the next free MdeBelID of that key.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.MDE

    ''' <summary>One line of a target document: article, base quantity, source bin and target bin.</summary>
    Friend Class SollPosition
        ''' <summary>
        ''' Public fields with no checks; Schreiben stores a zero LagerplatzID or ZielLagerplatzID
        ''' as NULL and writes Menge into both Menge and MengeBasis.
        ''' </summary>
        Public Artikelnummer As String
        Public AuspraegungID As Integer
        Public Menge As Decimal
        Public LagerplatzID As Integer
        Public ZielLagerplatzID As Integer
    End Class

    ''' <summary>
    ''' Shared-only helpers for target documents: Schreiben inserts a head and its lines and then
    ''' reloads the head as an MdeBeleg, OffeneLoeschen removes unprocessed ones of one type, and
    ''' Bestand reads bin stock.
    ''' </summary>
    Friend NotInheritable Class MdeSollbelegSchreiber

        ''' <summary>Writes one target document, adds it loaded to sollBelege and logs it in the protocol.</summary>
        Public Shared Sub Schreiben(man As Mandant, sessionID As Integer, mdeBelegart As String, belegkennzeichen As String, matchcode As String,
                                    zielLagerplatzID As Integer, positionen As IList(Of SollPosition), protokoll As MdeProtokoll, sollBelege As MdeBelege)
            ' Every statement below runs on this one connection, one command at a time.
            Dim con = man.MainDevice.GenericConnection
            ' The machine name becomes MachineID and is part of the key, so documents written from
            ' different computers get separate MdeBelID sequences.
            Dim machineID = Environment.MachineName
            ' The next key within Mandant, MachineID and SessionID is the maximum plus one, or 1
            ' when the key has no rows yet because ISNULL turns the empty MAX into 0; existing IDs
            ' 3 and 7 give 8.
            Dim cmd = con.CreateSqlStringCommand("SELECT ISNULL(MAX(MdeBelID), 0) + 1 FROM abaMdeBelege WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("MachineID", GetType(String), machineID)
            cmd.AppendInParameter("SessionID", GetType(Integer), sessionID)
            ' The value is held as Long here; OffeneLoeschen reads the same column back with
            ' GetDecimal.
            Dim belId = CLng(cmd.ExecuteScalar())
            ' IstSollBeleg is written as -1, which OffeneLoeschen later matches with <> 0;
            ' AnzahlPositionen is the list's count, so an empty list gives a head with 0 and no
            ' line rows.
            cmd = con.CreateSqlStringCommand("INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, MdeBelegart, BelegKennzeichen, Belegdatum, Belegjahr, MdeErfasser, IstSollBeleg, Matchcode, DefaultZiellagerplatzID, AnzahlPositionen) VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @Kz, @Art, @BelKz, @Datum, @Jahr, @Erfasser, -1, @Matchcode, @Ziel, @Anzahl)")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("MachineID", GetType(String), machineID)
            cmd.AppendInParameter("SessionID", GetType(Integer), sessionID)
            cmd.AppendInParameter("MdeBelID", GetType(Long), belId)
            cmd.AppendInParameter("Kz", GetType(String), mdeBelegart)
            ' MdeBelegKennzeichen takes the type code, while the MdeBelegart column takes the
            ' description looked up for that code.
            cmd.AppendInParameter("Art", GetType(String), MdeBelegarten.MdeBelegartBezeichnung(man, mdeBelegart))
            cmd.AppendInParameter("BelKz", GetType(String), belegkennzeichen)
            ' The document date and year come from Date.Today, not from the caller.
            cmd.AppendInParameter("Datum", GetType(Date), Date.Today)
            cmd.AppendInParameter("Jahr", GetType(Short), CShort(Date.Today.Year))
            cmd.AppendInParameter("Erfasser", GetType(String), man.Benutzer.Name)
            cmd.AppendInParameter("Matchcode", GetType(String), matchcode)
            ' A zero target bin is stored as NULL rather than 0; CObj gives both branches of If
            ' the type Object, so Nothing stays a null value.
            cmd.AppendInParameter("Ziel", GetType(Integer), If(zielLagerplatzID = 0, Nothing, CObj(zielLagerplatzID)))
            cmd.AppendInParameter("Anzahl", GetType(Integer), positionen.Count)
            cmd.ExecuteNonQuery()
            ' Lines are numbered from 1 in list order, and the same number goes into MdeBelPosID
            ' and PosIndex; the third entry gets 3 for both.
            For i = 0 To positionen.Count - 1
                Dim p = positionen(i)
                ' @PosID and @Menge each appear twice but are bound once, so MengeBasis always
                ' equals Menge and no unit conversion takes place.
                cmd = con.CreateSqlStringCommand("INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, AuspraegungID, Menge, MengeBasis, LagerplatzID, ZielLPKennung) VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @PosID, @PosID, @Artikel, @Auspraegung, @Menge, @Menge, @Platz, @Ziel)")
                cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
                cmd.AppendInParameter("MachineID", GetType(String), machineID)
                cmd.AppendInParameter("SessionID", GetType(Integer), sessionID)
                cmd.AppendInParameter("MdeBelID", GetType(Long), belId)
                cmd.AppendInParameter("PosID", GetType(Integer), i + 1)
                cmd.AppendInParameter("Artikel", GetType(String), p.Artikelnummer)
                cmd.AppendInParameter("Auspraegung", GetType(Integer), p.AuspraegungID)
                cmd.AppendInParameter("Menge", GetType(Decimal), p.Menge)
                cmd.AppendInParameter("Platz", GetType(Integer), If(p.LagerplatzID = 0, Nothing, CObj(p.LagerplatzID)))
                cmd.AppendInParameter("Ziel", GetType(Integer), If(p.ZielLagerplatzID = 0, Nothing, CObj(p.ZielLagerplatzID)))
                cmd.ExecuteNonQuery()
            Next
            ' The document is read back through Load in change mode after Initialize with today's
            ' year and the type code, so the caller gets the stored rows rather than an object
            ' built from the inputs.
            Dim beleg As New MdeBeleg()
            beleg.Initialize(man, CShort(Date.Today.Year), mdeBelegart)
            beleg.Load(machineID, sessionID, belId, MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0)
            sollBelege.Add(beleg)
            ' The protocol type is set to document entries before AddItem; the logged quantity is
            ' the sum of the line quantities, so lines of 2 and 3.5 log 5.5.
            protokoll.lProtokollTyp = MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_BELEG
            protokoll.AddItem(machineID, sessionID, belId, beleg.MdeBelegArt, mdeBelegart, "", positionen.Sum(Function(p) p.Menge), 0, positionen.Count, 0,
                              "", matchcode, beleg.Belegjahr, beleg.Belegdatum, 0, "", belegkennzeichen, "", "")
        End Sub

        ''' <summary>Deletes the open target documents of one MDE document type.</summary>
        Public Shared Sub OffeneLoeschen(man As Mandant, mdeBelegart As String)
            ' Open target documents are those with IstSollBeleg non-zero and IstVerarbeitet 0,
            ' across every machine and session of the company, for one MDE type code.
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT MachineID, SessionID, MdeBelID FROM abaMdeBelege WHERE Mandant = @Mandant AND MdeBelegKennzeichen = @Kz AND IstSollBeleg <> 0 AND IstVerarbeitet = 0")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Kz", GetType(String), mdeBelegart)
            ' Keys are gathered into stub objects, and the reader is disposed before any Delete
            ' runs.
            Dim belege As New List(Of MdeBeleg)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' MdeBelID comes back as Decimal and is narrowed to Long.
                    belege.Add(New MdeBeleg With {.MachineID = r.GetString("MachineID"), .SessionId = r.GetInt32("SessionID"), .MdeBelID = CLng(r.GetDecimal("MdeBelID"))})
                End While
            End Using
            For Each beleg In belege
                ' Each stub carries only its keys and is initialized with year 0 and the type code
                ' before Delete(True).
                beleg.Initialize(man, 0, mdeBelegart)
                beleg.Delete(True)
            Next
        End Sub

        ''' <summary>Stock of an article on one bin.</summary>
        Public Shared Function Bestand(man As Mandant, artikel As String, auspraegung As Integer, platzID As Integer) As Decimal
            ' Sums every stock row of the article, variant and bin; with no rows ISNULL yields 0,
            ' so an unknown article or bin reads as zero stock.
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT ISNULL(SUM(Bestand), 0) FROM KHKLagerplatzbestaende WHERE Mandant = @Mandant AND Artikelnummer = @Artikel AND AuspraegungID = @Auspraegung AND PlatzID = @Platz")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Artikel", GetType(String), artikel)
            cmd.AppendInParameter("Auspraegung", GetType(Integer), auspraegung)
            cmd.AppendInParameter("Platz", GetType(Integer), platzID)
            Return CDec(cmd.ExecuteScalar())
        End Function

    End Class

End Namespace
