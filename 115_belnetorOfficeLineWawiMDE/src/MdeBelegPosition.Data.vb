' MDE document position: load, save and delete one row of abaMdeBelegePositionen (with its references), its
' quantity by kind, and the copy and comparison of its recorded values.
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegPosition

        ''' <summary>
        ''' The company given to Initialize. While it is Nothing, Mandant falls back to the parent
        ''' document's company.
        ''' </summary>
        Private _mandant As Mandant

        ''' <summary>The company given to Initialize, else that of the document.</summary>
        Public ReadOnly Property Mandant As Mandant
            Get
                Return If(_mandant, Parent?.Mandant)
            End Get
        End Property

        ''' <summary>
        ''' Replaces Errors and the references with new, empty instances, so any loaded references
        ''' are dropped. Always returns True.
        ''' </summary>
        Public Function Initialize(man As Mandant) As Boolean
            _mandant = man
            Errors = New ApplicationStateInfo()
            MdePosReferenzen = New MdePosReferenzen()
            Return True
        End Function

        ''' <summary>
        ''' Shared by Load, Delete and the update in Save: the four document keys plus MdeBelPosID
        ''' pick out one position row.
        ''' </summary>
        Private Const KeyClause As String = " WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND MdeBelPosID = @MdeBelPosID"

        ''' <summary>
        ''' MdeBeleg.Schluessel supplies the document keys from this position's MachineID, SessionId
        ''' and MdeBelID, and the position id is added here. So these keys must be set first, by
        ''' Load or SetParentMdeBeleg, before any command is built.
        ''' </summary>
        Private Function Command(sql As String) As IGenericCommand
            Dim cmd = MdeBeleg.Schluessel(Mandant, sql, MachineID, SessionId, MdeBelID)
            cmd.AppendInParameter("MdeBelPosID", GetType(Integer), MdeBelPosId)
            Return cmd
        End Function

        ''' <summary>The values of a row of abaMdeBelegePositionen.</summary>
        Friend Sub Lesen(r As IGenericReader)
            ' Columns read without an IsDBNull check are expected never to be NULL.
            MdeBelPosId = r.GetInt32("MdeBelPosID")
            Artikelnummer = MdeBeleg.Text(r, "Artikelnummer")
            EANNummer = MdeBeleg.Text(r, "EANNummer")
            Bezeichnung1 = MdeBeleg.Text(r, "Bezeichnung1")
            Bezeichnung2 = MdeBeleg.Text(r, "Bezeichnung2")
            AuspraegungID = r.GetInt32("AuspraegungID")
            Menge = r.GetDecimal("Menge")
            MengeBasis = r.GetDecimal("MengeBasis")
            Mengeneinheit = MdeBeleg.Text(r, "Mengeneinheit")
            ' A NULL in any of these columns leaves the property's current value in place rather
            ' than setting zero. A reused object can therefore keep values from an earlier row.
            If Not r.IsDBNull("PosIndex") Then PosIndex = r.GetInt32("PosIndex")
            If Not r.IsDBNull("LagerplatzID") Then LagerplatzID = r.GetInt32("LagerplatzID")
            If Not r.IsDBNull("Einzelpreis") Then Einzelpreis = r.GetDecimal("Einzelpreis")
            If Not r.IsDBNull("Rabatt") Then Rabatt = r.GetDecimal("Rabatt")
            If Not r.IsDBNull("SollbelegBelPosId") Then SollbelegBelPosId = r.GetInt32("SollbelegBelPosId")
            ' PosType is stored as a smallint and cast back to the enum, mirroring the CShort in
            ' Save.
            If Not r.IsDBNull("PosType") Then lPosType = CType(r.GetInt16("PosType"), MdeEnum.aoMdePositionsTypen)
        End Sub

        ''' <summary>A reference of the position from a row of abaMdeBelegePositionenReferenz.</summary>
        Friend Sub ReferenzLesen(r As IGenericReader)
            ' Each reference gets this position as its parent before it reads its row, then joins
            ' MdePosReferenzen.
            Dim ref As New MdePositionReferenz()
            ref.SetParent(Me)
            ref.Lesen(r)
            MdePosReferenzen.Add(ref)
        End Sub

        ''' <summary>
        ''' The keys are assigned first because Command builds both queries from them. belegIDAsLong
        ''' goes through CLng, so it must convert to a number.
        ''' </summary>
        Public Function Load(machId As String, sessionID As Integer, belegIDAsLong As Object, belPosID As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            MachineID = machId
            Me.SessionId = sessionID
            MdeBelID = CLng(belegIDAsLong)
            MdeBelPosId = belPosID
            Me.AenderungsNummer = aenderungsNummer
            ' Load may be called without Initialize, so an error state is created when none
            ' exists.
            If Errors Is Nothing Then Errors = New ApplicationStateInfo()
            Using r = Command("SELECT * FROM abaMdeBelegePositionen" & KeyClause).ExecuteReader()
                If Not r.Read() Then
                    ' The message names the full key path machine/session/document/position. On
                    ' this path the references are left as they were.
                    Errors.AppendError(1, "MDE-Position " & machId & "/" & sessionID & "/" & MdeBelID & "/" & belPosID & " nicht gefunden")
                    Return False
                End If
                Lesen(r)
            End Using
            ' The reference list is replaced, not appended to, so loading the same position twice
            ' does not duplicate its references.
            MdePosReferenzen = New MdePosReferenzen()
            Using r = Command("SELECT * FROM abaMdeBelegePositionenReferenz" & KeyClause).ExecuteReader()
                While r.Read()
                    ReferenzLesen(r)
                End While
            End Using
            Return True
        End Function

        ''' <summary>Inserts the row (a new position takes the next free MdeBelPosID of its document) or updates it.</summary>
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' MDE_SAVE_MODE_NEU inserts; every other mode updates the row found by the keys.
            Dim sql As String
            If lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU Then
                ' Only a position without an id draws a new one: the highest id of its document
                ' plus one. Example: existing ids 1, 2 and 5 give 6; a document without positions
                ' gives 1.
                If MdeBelPosId = 0 Then
                    MdeBelPosId = CInt(Command("SELECT ISNULL(MAX(MdeBelPosID), 0) + 1 FROM abaMdeBelegePositionen WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID").ExecuteScalar())
                End If
                ' The insert writes the position row only. Its references are not saved here.
                sql = "INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, EANNummer, Bezeichnung1, Bezeichnung2, AuspraegungID, Menge, MengeBasis, Mengeneinheit, LagerplatzID, Einzelpreis, Rabatt, SollbelegBelPosId, PosType)" &
                      " VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @MdeBelPosID, @PosIndex, @Artikel, @EAN, @Bez1, @Bez2, @Auspraegung, @Menge, @MengeBasis, @Einheit, @Platz, @Preis, @Rabatt, @Soll, @PosType)"
            Else
                sql = "UPDATE abaMdeBelegePositionen SET PosIndex = @PosIndex, Artikelnummer = @Artikel, EANNummer = @EAN, Bezeichnung1 = @Bez1, Bezeichnung2 = @Bez2, AuspraegungID = @Auspraegung, Menge = @Menge, MengeBasis = @MengeBasis," &
                      " Mengeneinheit = @Einheit, LagerplatzID = @Platz, Einzelpreis = @Preis, Rabatt = @Rabatt, SollbelegBelPosId = @Soll, PosType = @PosType" & KeyClause
            End If
            ' Both statements use the same value parameters; the keys come from Command.
            Dim cmd = Command(sql)
            cmd.AppendInParameter("PosIndex", GetType(Integer), PosIndex)
            cmd.AppendInParameter("Artikel", GetType(String), Artikelnummer)
            cmd.AppendInParameter("EAN", GetType(String), EANNummer)
            cmd.AppendInParameter("Bez1", GetType(String), Bezeichnung1)
            cmd.AppendInParameter("Bez2", GetType(String), Bezeichnung2)
            cmd.AppendInParameter("Auspraegung", GetType(Integer), AuspraegungID)
            cmd.AppendInParameter("Menge", GetType(Decimal), Menge)
            cmd.AppendInParameter("MengeBasis", GetType(Decimal), MengeBasis)
            cmd.AppendInParameter("Einheit", GetType(String), Mengeneinheit)
            cmd.AppendInParameter("Platz", GetType(Integer), LagerplatzID)
            cmd.AppendInParameter("Preis", GetType(Decimal), Einzelpreis)
            cmd.AppendInParameter("Rabatt", GetType(Decimal), Rabatt)
            cmd.AppendInParameter("Soll", GetType(Integer), SollbelegBelPosId)
            cmd.AppendInParameter("PosType", GetType(Short), CShort(lPosType))
            ' The change number is taken over before execution, whether or not a row is written.
            Me.AenderungsNummer = aenderungsNummer
            ' True only when a row was affected, so updating a row that does not exist returns
            ' False.
            Return cmd.ExecuteNonQuery() > 0
        End Function

        Public Function Delete(useOwnTrans As Boolean) As Boolean
            ' References go first, then the position row. The result is True however many rows
            ' were deleted.
            Command("DELETE FROM abaMdeBelegePositionenReferenz" & KeyClause).ExecuteNonQuery()
            Command("DELETE FROM abaMdeBelegePositionen" & KeyClause).ExecuteNonQuery()
            Return True
        End Function

        ''' <summary>
        ''' The article of the host by its number (istArtikelnummer; variant auspraegungID) or by the EAN of a variant:
        ''' number, variant, descriptions, base unit and batch/serial duty taken over. False (and an error) when unknown.
        ''' </summary>
        Public Function InitArtikel(artikel As String, auspraegungID As Integer, istArtikelnummer As Boolean) As Boolean
            ' There are two query forms. By article number, the given variant id is echoed back
            ' unchanged, e.g. "A100" with variant 3 yields AuspraegungID 3. By EAN, the variant
            ' table is joined and its AuspraegungID taken. The Auspraegung parameter is bound in
            ' both forms.
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT a.Artikelnummer, a.Bezeichnung1, a.Bezeichnung2, a.Basismengeneinheit, a.Chargenpflicht, a.Nachweispflicht, " &
                If(istArtikelnummer, "@Auspraegung AS AuspraegungID FROM KHKArtikel a WHERE a.Mandant = @Mandant AND a.Artikelnummer = @Artikel",
                   "v.AuspraegungID FROM KHKArtikel a JOIN KHKArtikelVarianten v ON v.Mandant = a.Mandant AND v.Artikelnummer = a.Artikelnummer WHERE a.Mandant = @Mandant AND v.EANNummer = @Artikel"))
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            ' A Nothing article is sent as an empty string.
            cmd.AppendInParameter("Artikel", GetType(String), If(artikel, ""))
            cmd.AppendInParameter("Auspraegung", GetType(Integer), auspraegungID)
            Using r = cmd.ExecuteReader()
                ' Only the first row is read, e.g. when an EAN matches several variants. Unknown
                ' articles give error 10, with the error state created if needed.
                If Not r.Read() Then
                    If Errors Is Nothing Then Errors = New ApplicationStateInfo()
                    Errors.AppendError(10, "Artikel " & artikel & " nicht gefunden")
                    Return False
                End If
                Artikelnummer = r.GetString("Artikelnummer")
                Me.AuspraegungID = r.GetInt32("AuspraegungID")
                ' The EAN is overwritten only when it was the lookup key. A lookup by number
                ' leaves EANNummer as it was.
                If Not istArtikelnummer Then EANNummer = artikel
                Bezeichnung1 = MdeBeleg.Text(r, "Bezeichnung1")
                Bezeichnung2 = MdeBeleg.Text(r, "Bezeichnung2")
                ' The unit becomes the article's base unit, replacing any unit set before.
                Mengeneinheit = MdeBeleg.Text(r, "Basismengeneinheit")
                Chargenpflicht = r.GetInt16("Chargenpflicht")
                Nachweispflicht = r.GetInt16("Nachweispflicht")
            End Using
            Return True
        End Function

        ''' <summary>Adds the line as a component of this line's bill of materials; this line becomes its head.</summary>
        Public Function addMdePositionStuecklistenItem(oMdePosSt As MdeBelegPosition) As Boolean
            ' The component list is created on first use. Every call marks this line as head and
            ' the added line as component, but gives the component no keys or parent.
            If Stueckliste Is Nothing Then Stueckliste = New MdePositionStuecklisten()
            StuecklistenTyp = MdeEnum.MdeStuecklistenTypen.Kopf
            oMdePosSt.StuecklistenTyp = MdeEnum.MdeStuecklistenTypen.Komponente
            Stueckliste.Add(oMdePosSt)
            Return True
        End Function

        Public Function GetMenge(lMengeArt As OLSysIInterop90.AbfMengenEnum) As Decimal
            ' olMengeBasis yields the base quantity; any other kind yields Menge.
            Return If(lMengeArt = OLSysIInterop90.AbfMengenEnum.olMengeBasis, MengeBasis, Menge)
        End Function

        ''' <summary>Puts the position under the document: its keys become the document's.</summary>
        Public Sub SetParentMdeBeleg(parent As MdeBeleg)
            ' The keys are copied once, so later changes to the document's keys are not followed.
            ' MdeBelPosId is left untouched.
            Me.Parent = parent
            MachineID = parent.MachineID
            SessionId = parent.SessionId
            MdeBelID = parent.MdeBelID
        End Sub

        ''' <summary>Drops the links to the document and the references.</summary>
        Public Sub Dispose()
            ' The company and Errors are kept.
            Parent = Nothing
            MdePosReferenzen = Nothing
        End Sub

        ''' <summary>All values back to empty; the company stays.</summary>
        Public Sub Clear()
            ' The company is kept across the reset and handed back to Initialize, which also
            ' renews Errors and the references.
            Dim man = _mandant
            MdeBeleg.Leeren(Me)
            UserProperties = New UserDefinedFieldCollection()
            Initialize(man)
        End Sub

        ''' <summary>The recorded values; without onlyInfos also the keys and the state; with deepCopy the references too.</summary>
        Public Sub CopyValues(source As MdeBelegPosition, deepCopy As Boolean, onlyInfos As Boolean)
            ' Recorded values only. MengeVerarbeitet, the batch and proof duties, the bill of
            ' materials and UserProperties are not copied.
            Artikelnummer = source.Artikelnummer
            AuspraegungID = source.AuspraegungID
            EANNummer = source.EANNummer
            Bezeichnung1 = source.Bezeichnung1
            Bezeichnung2 = source.Bezeichnung2
            Menge = source.Menge
            MengeBasis = source.MengeBasis
            Mengeneinheit = source.Mengeneinheit
            MengeArt = source.MengeArt
            LagerplatzID = source.LagerplatzID
            Einzelpreis = source.Einzelpreis
            Rabatt = source.Rabatt
            SollbelegBelPosId = source.SollbelegBelPosId
            lPosType = source.lPosType
            Memo = source.Memo
            ' A deep copy builds a new list holding the same reference objects as the source.
            ' Without it, this position's references stay as they are.
            If deepCopy Then
                MdePosReferenzen = New MdePosReferenzen()
                If source.MdePosReferenzen IsNot Nothing Then MdePosReferenzen.AddRange(source.MdePosReferenzen)
            End If
            ' With onlyInfos the copy stops here, so the target keeps its own keys, index, state
            ' and change number.
            If onlyInfos Then Return
            MachineID = source.MachineID
            SessionId = source.SessionId
            MdeBelID = source.MdeBelID
            MdeBelPosId = source.MdeBelPosId
            PosIndex = source.PosIndex
            Status = source.Status
            AenderungsNummer = source.AenderungsNummer
        End Sub

        ''' <summary>True when the recorded values (those CopyValues copies with onlyInfos) are the same.</summary>
        Public Function Equal(pos As MdeBelegPosition) As Boolean
            ' Compares the same fields CopyValues copies before its key section, without the
            ' references; a Nothing argument gives False. VB's string = treats Nothing and "" as
            ' equal, so a missing EAN matches an empty one.
            Return pos IsNot Nothing AndAlso Artikelnummer = pos.Artikelnummer AndAlso AuspraegungID = pos.AuspraegungID AndAlso EANNummer = pos.EANNummer AndAlso
                Bezeichnung1 = pos.Bezeichnung1 AndAlso Bezeichnung2 = pos.Bezeichnung2 AndAlso Menge = pos.Menge AndAlso MengeBasis = pos.MengeBasis AndAlso
                Mengeneinheit = pos.Mengeneinheit AndAlso MengeArt = pos.MengeArt AndAlso LagerplatzID = pos.LagerplatzID AndAlso Einzelpreis = pos.Einzelpreis AndAlso
                Rabatt = pos.Rabatt AndAlso SollbelegBelPosId = pos.SollbelegBelPosId AndAlso lPosType = pos.lPosType AndAlso Memo = pos.Memo
        End Function

    End Class

End Namespace
