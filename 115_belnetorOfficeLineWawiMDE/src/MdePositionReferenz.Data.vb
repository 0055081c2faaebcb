' Reference of an MDE position to an ERP document line: load, save and delete one row of
' abaMdeBelegePositionenReferenz, its errors, the batches, serial numbers and pallets added to it, and the
' copy and comparison of its recorded values.
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionReferenz
        Inherits MdeMeldungen

        ''' <summary>
        ''' Set only by Initialize; when it is Nothing, Mandant falls back to the position's
        ''' company.
        ''' </summary>
        Private _mandant As Mandant

        ''' <summary>The company given to Initialize, else that of the position.</summary>
        Public ReadOnly Property Mandant As Mandant
            Get
                ' Batches, serial numbers and pallets added here get no company of their own and
                ' reach this value through their Parent.
                Return If(_mandant, Parent?.Mandant)
            End Get
        End Property

        ''' <summary>
        ''' Besides a new empty Errors, the three lists are replaced by empty ones, so batches,
        ''' serial numbers and pallets added before are dropped from this object. It returns True in
        ''' every case.
        ''' </summary>
        Public Function Initialize(man As Mandant) As Boolean
            _mandant = man
            Errors = New ApplicationStateInfo()
            MdePosRefChargen = New MdePosRefChargen()
            MdePosRefSeriennummern = New MdePosRefSNummern()
            MdePosRefPaletten = New MdePosRefPaletten()
            Return True
        End Function

        Private Const KeyClause As String = " WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND MdeBelPosID = @MdeBelPosID AND ReferenzBelPosID = @RefPos"

        Private Function Command(sql As String) As IGenericCommand
            Dim cmd = MdeBeleg.Schluessel(Mandant, sql, MachineID, SessionId, CLng(MdeBelID))
            cmd.AppendInParameter("MdeBelPosID", GetType(Integer), MdeBelPosId)
            cmd.AppendInParameter("RefPos", GetType(Integer), ReferenzBelPosId)
            Return cmd
        End Function

        ''' <summary>The values of a row of abaMdeBelegePositionenReferenz.</summary>
        Friend Sub Lesen(r As IGenericReader)
            ' Called by Load after a successful Read, so the reader must already stand on a row.
            ReferenzBelPosId = r.GetInt32("ReferenzBelPosID")
            Menge = r.GetDecimal("Menge")
            MengeBasis = r.GetDecimal("MengeBasis")
            VorPosId = r.GetInt32("VorPosID")
            Kostenstelle = MdeBeleg.Text(r, "Kostenstelle")
            Kostentraeger = MdeBeleg.Text(r, "Kostentraeger")
            ' The column is read as decimal and narrowed by CInt, which throws OverflowException
            ' above Int32.MaxValue; Save writes it back as bigint.
            ReferenzBelId = CInt(r.GetDecimal("ReferenzBelID"))
            Referenznummer = MdeBeleg.Text(r, "Referenznummer")
            ReferenzTyp = MdeBeleg.Text(r, "ReferenzTyp")
            ' Any nonzero value reads as True, and Save writes True as -1, so a stored 1 becomes
            ' -1 after a load and a save.
            IstVerarbeitet = r.GetInt16("IstVerarbeitet") <> 0
            ' A NULL column keeps the current ReferenzBelPosStId.
            If Not r.IsDBNull("ReferenzBelPosStID") Then ReferenzBelPosStId = r.GetInt32("ReferenzBelPosStID")
        End Sub

        ''' <summary>
        ''' The keys, including the referenced line, are set before the read and remain set when
        ''' Load returns False; lSaveMode plays no part.
        ''' </summary>
        Public Function Load(machId As String, sessionID As Integer, belegIDAsLong As Object, belPosID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            MachineID = machId
            Me.SessionId = sessionID
            MdeBelID = CLng(belegIDAsLong)
            MdeBelPosId = belPosID
            Me.ReferenzBelPosId = referenzBelPosId
            Me.AenderungsNummer = aenderungsNummer
            If Errors Is Nothing Then Errors = New ApplicationStateInfo()
            ' ISNULL maps a NULL column to 0, so referenzBelPosStId 0 finds a row holding NULL or
            ' 0 there, while 5 finds only a row holding 5.
            Dim cmd = Command("SELECT * FROM abaMdeBelegePositionenReferenz" & KeyClause & " AND ISNULL(ReferenzBelPosStID, 0) = @St")
            cmd.AppendInParameter("St", GetType(Integer), referenzBelPosStId)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then
                    ' Error code 1 marks a missing row; Load returns False and leaves the recorded
                    ' values untouched.
                    CType(Errors, ApplicationStateInfo).AppendError(1, "MDE-Referenz " & machId & "/" & sessionID & "/" & MdeBelID & "/" & belPosID & "/" & referenzBelPosId & " nicht gefunden")
                    Return False
                End If
                Lesen(r)
            End Using
            Return True
        End Function

        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' MDE_SAVE_MODE_NEU inserts and every other mode updates. Because the update's key
            ' lacks ReferenzBelPosStID, it writes @St into every matching row and returns True
            ' when at least one matched.
            Dim sql = If(lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU,
                "INSERT INTO abaMdeBelegePositionenReferenz (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID, Menge, MengeBasis, VorPosID, Kostenstelle, Kostentraeger, ReferenzBelID, Referenznummer, ReferenzTyp, IstVerarbeitet, ReferenzBelPosStID)" &
                " VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @MdeBelPosID, @RefPos, @Menge, @MengeBasis, @VorPos, @Kst, @Ktr, @RefBel, @RefNr, @Typ, @Verarb, @St)",
                "UPDATE abaMdeBelegePositionenReferenz SET Menge = @Menge, MengeBasis = @MengeBasis, VorPosID = @VorPos, Kostenstelle = @Kst, Kostentraeger = @Ktr, ReferenzBelID = @RefBel, Referenznummer = @RefNr," &
                " ReferenzTyp = @Typ, IstVerarbeitet = @Verarb, ReferenzBelPosStID = @St" & KeyClause)
            Dim cmd = Command(sql)
            cmd.AppendInParameter("Menge", GetType(Decimal), Menge)
            cmd.AppendInParameter("MengeBasis", GetType(Decimal), MengeBasis)
            cmd.AppendInParameter("VorPos", GetType(Integer), VorPosId)
            cmd.AppendInParameter("Kst", GetType(String), Kostenstelle)
            cmd.AppendInParameter("Ktr", GetType(String), Kostentraeger)
            cmd.AppendInParameter("RefBel", GetType(Long), CLng(ReferenzBelId))
            cmd.AppendInParameter("RefNr", GetType(String), Referenznummer)
            cmd.AppendInParameter("Typ", GetType(String), ReferenzTyp)
            ' IstVerarbeitet is stored as -1 for True and 0 for False; Lesen accepts any nonzero
            ' value as True.
            cmd.AppendInParameter("Verarb", GetType(Short), CShort(If(IstVerarbeitet, -1, 0)))
            cmd.AppendInParameter("St", GetType(Integer), ReferenzBelPosStId)
            ' The change number is taken before the statement runs, so it is set even when Save
            ' returns False.
            Me.AenderungsNummer = aenderungsNummer
            Return cmd.ExecuteNonQuery() > 0
        End Function

        ''' <summary>Deletes the row and the pallets scanned for it.</summary>
        Public Function Delete(useOwnTrans As Boolean) As Boolean
            ' Pallet rows go first. They are matched by the MDE position keys and the referenced
            ' line, so every pallet of that line in this position goes, whatever its pallet
            ' number. Both results are ignored and True is returned.
            Command("DELETE FROM abaMdeBelegePositionenReferenzPal" & KeyClause).ExecuteNonQuery()
            Command("DELETE FROM abaMdeBelegePositionenReferenz" & KeyClause).ExecuteNonQuery()
            Return True
        End Function

        Protected Overrides ReadOnly Property Meldungsliste As ApplicationStateInfo
            Get
                ' TryCast gives Nothing when Errors holds anything other than an
                ' ApplicationStateInfo.
                Return TryCast(Errors, ApplicationStateInfo)
            End Get
        End Property

        ''' <summary>
        ''' Empties only this reference's own messages; the parameter has no effect.
        ''' </summary>
        Public Sub ClearFehler(unterobjekte As Boolean)
            MeldungenLeeren()
        End Sub

        ''' <summary>A batch added to the reference under the next number.</summary>
        Public Function AddMdePositionCharge(charge As String) As Object
            ' Created on demand, since Dispose sets the list to Nothing.
            If MdePosRefChargen Is Nothing Then MdePosRefChargen = New MdePosRefChargen()
            ' The number is the list count plus one, so with two batches in the list the new one
            ' gets 3; after an item is removed from the list a number can come up twice. The keys
            ' are copied from the reference as they are now, and nothing is written until the
            ' batch's own Save.
            Dim ch As New MdePositionRefCh With {.Parent = Me, .MachineID = MachineID, .sessionId = SessionId, .MdeBelID = MdeBelID, .MdeBelPosId = MdeBelPosId,
                .ReferenzBelPosId = ReferenzBelPosId, .ReferenzBelPosStId = ReferenzBelPosStId, .MdeBelPosChID = MdePosRefChargen.Count + 1, .Charge = charge}
            MdePosRefChargen.Add(ch)
            Return ch
        End Function

        ''' <summary>A serial number added to the reference under the next number.</summary>
        Public Function AddMdePositionSeriennummer(serienNummer As String) As Object
            If MdePosRefSeriennummern Is Nothing Then MdePosRefSeriennummern = New MdePosRefSNummern()
            ' Numbered like the batches: count plus one, keys copied now, saved only by its own
            ' Save.
            Dim sn As New MdePositionRefSn With {.Parent = Me, .MachineID = MachineID, .SessionID = SessionId, .MdeBelID = MdeBelID, .MdeBelPosId = MdeBelPosId,
                .ReferenzBelPosId = ReferenzBelPosId, .ReferenzBelPosStId = ReferenzBelPosStId, .MdeBelPosSnId = MdePosRefSeriennummern.Count + 1, .Seriennummer = serienNummer}
            MdePosRefSeriennummern.Add(sn)
            Return sn
        End Function

        ''' <summary>A pallet added to the reference under the next number.</summary>
        Public Function AddMdePositionPalette(versandeinheit As String, belegjahr As Short) As Object
            If MdePosRefPaletten Is Nothing Then MdePosRefPaletten = New MdePosRefPaletten()
            ' Numbered like the batches. The pallet has no company of its own, so its Mandant
            ' property returns this reference's.
            Dim pal As New MdePositionRefPal With {.Parent = Me, .MachineID = MachineID, .sessionId = SessionId, .MdeBelID = MdeBelID, .MdeBelPosId = MdeBelPosId,
                .ReferenzBelPosId = ReferenzBelPosId, .ReferenzBelPosStId = ReferenzBelPosStId, .MdeBelPosPalID = MdePosRefPaletten.Count + 1, .Versandeinheit = versandeinheit, .Belegjahr = belegjahr}
            MdePosRefPaletten.Add(pal)
            Return pal
        End Function

        ''' <summary>All values back to empty; the company stays.</summary>
        Public Sub Clear()
            ' The company is kept in a local before MdeBeleg.Leeren and passed back to Initialize,
            ' which also gives new empty lists and Errors.
            Dim man = _mandant
            MdeBeleg.Leeren(Me)
            Initialize(man)
        End Sub

        ''' <summary>The recorded values; without onlyInfos also the keys and the state; with deepCopy the batches, serial numbers and pallets too.</summary>
        Public Sub CopyValues(source As MdePositionReferenz, deepCopy As Boolean, onlyInfos As Boolean)
            ReferenzTyp = source.ReferenzTyp
            Referenznummer = source.Referenznummer
            ReferenzBelId = source.ReferenzBelId
            ' The referenced line is copied even with onlyInfos, although it is part of KeyClause,
            ' so later saves and deletes go to the source's line.
            ReferenzBelPosId = source.ReferenzBelPosId
            ReferenzBelPosStId = source.ReferenzBelPosStId
            Menge = source.Menge
            MengeBasis = source.MengeBasis
            VorPosId = source.VorPosId
            Kostenstelle = source.Kostenstelle
            Kostentraeger = source.Kostentraeger
            Liefertermin = source.Liefertermin
            ' The new lists hold the source's own batch, serial-number and pallet objects, not
            ' copies; their Parent and keys still name the source.
            If deepCopy Then
                MdePosRefChargen = New MdePosRefChargen()
                If source.MdePosRefChargen IsNot Nothing Then MdePosRefChargen.AddRange(source.MdePosRefChargen)
                MdePosRefSeriennummern = New MdePosRefSNummern()
                If source.MdePosRefSeriennummern IsNot Nothing Then MdePosRefSeriennummern.AddRange(source.MdePosRefSeriennummern)
                MdePosRefPaletten = New MdePosRefPaletten()
                If source.MdePosRefPaletten IsNot Nothing Then MdePosRefPaletten.AddRange(source.MdePosRefPaletten)
            End If
            ' The keys, IstVerarbeitet and the change number are copied only without onlyInfos;
            ' Parent is never copied.
            If onlyInfos Then Return
            MachineID = source.MachineID
            SessionId = source.SessionId
            MdeBelID = source.MdeBelID
            MdeBelPosId = source.MdeBelPosId
            IstVerarbeitet = source.IstVerarbeitet
            AenderungsNummer = source.AenderungsNummer
        End Sub

        ''' <summary>True when the recorded values (those CopyValues copies with onlyInfos) are the same.</summary>
        Public Function Equal(posRef As MdePositionReferenz) As Boolean
            ' Liefertermin is compared, but IstVerarbeitet, the keys and the child lists are not.
            ' VB's = on strings treats Nothing and "" as equal.
            Return posRef IsNot Nothing AndAlso ReferenzTyp = posRef.ReferenzTyp AndAlso Referenznummer = posRef.Referenznummer AndAlso ReferenzBelId = posRef.ReferenzBelId AndAlso
                ReferenzBelPosId = posRef.ReferenzBelPosId AndAlso ReferenzBelPosStId = posRef.ReferenzBelPosStId AndAlso Menge = posRef.Menge AndAlso MengeBasis = posRef.MengeBasis AndAlso
                VorPosId = posRef.VorPosId AndAlso Kostenstelle = posRef.Kostenstelle AndAlso Kostentraeger = posRef.Kostentraeger AndAlso Liefertermin = posRef.Liefertermin
        End Function

        ''' <summary>Puts the reference under the position: its keys become the position's.</summary>
        Public Sub SetParent(parent As MdeBelegPosition)
            ' Only the MDE keys change; the referenced line stays, and batches, serial numbers and
            ' pallets already added keep the keys they got when added. A Nothing parent throws
            ' NullReferenceException after Parent is already cleared.
            Me.Parent = parent
            MachineID = parent.MachineID
            SessionId = parent.SessionId
            MdeBelID = parent.MdeBelID
            MdeBelPosId = parent.MdeBelPosId
        End Sub

        ''' <summary>Drops the links to the position and the added batches, serial numbers and pallets.</summary>
        Public Sub Dispose()
            ' Errors, keys and values stay, and the dropped child objects keep their own Parent
            ' link to this reference.
            Parent = Nothing
            MdePosRefChargen = Nothing
            MdePosRefSeriennummern = Nothing
            MdePosRefPaletten = Nothing
        End Sub

    End Class

End Namespace
