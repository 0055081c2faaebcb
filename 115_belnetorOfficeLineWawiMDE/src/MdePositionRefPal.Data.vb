' A pallet scanned for a position reference: load, save and delete one row of abaMdeBelegePositionenReferenzPal,
' its errors, parent, and the copy and comparison of its recorded values.
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefPal

        ''' <summary>
        ''' Set only by Initialize; pallets made by AddMdePositionPalette leave it Nothing and so
        ''' take the company of their reference.
        ''' </summary>
        Private _mandant As Mandant

        ''' <summary>The company given to Initialize, else that of the reference.</summary>
        Public ReadOnly Property Mandant As Mandant
            Get
                ' Nothing when neither Initialize nor a parent gave a company; Command and
                ' RueckmeldungGescannt both work through this value.
                Return If(_mandant, Parent?.Mandant)
            End Get
        End Property

        ''' <summary>
        ''' Replaces Errors with an empty list, so earlier messages are dropped; it returns True in
        ''' every case.
        ''' </summary>
        Public Function Initialize(man As Mandant) As Boolean
            _mandant = man
            Errors = New ApplicationStateInfo()
            Return True
        End Function

        Private Const KeyClause As String = " WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND MdeBelPosID = @MdeBelPosID AND MdeBelPosPalID = @PalPos"

        Private Function Command(sql As String) As IGenericCommand
            ' MdeBeleg.Schluessel takes the company and the document keys; the position and the
            ' pallet number are added here for KeyClause. CLng of a Nothing MdeBelID gives 0.
            Dim cmd = MdeBeleg.Schluessel(Mandant, sql, MachineID, sessionId, CLng(MdeBelID))
            cmd.AppendInParameter("MdeBelPosID", GetType(Integer), MdeBelPosId)
            cmd.AppendInParameter("PalPos", GetType(Integer), MdeBelPosPalID)
            Return cmd
        End Function

        ''' <summary>The NVE column (bigint) as text, read back as the pallet engine does: none for 0, an 18-digit NVE with its leading zero.</summary>
        Private Shared Function Nve(wert As Object) As String
            ' Worked example: a stored 17-digit value 12345678901234567 comes back as
            ' "012345678901234567", a stored 0 comes back as "", and a value of any other length
            ' passes through as it is.
            Dim s = Sagede.Core.Tools.ConversionHelper.ToString(wert)
            Return If(s = "0", "", If(s.Length = 17, "0" & s, s))
        End Function

        Private Shared Function NveWert(nve As String) As Object
            ' Nothing or "" gives a NULL parameter. Any other text is parsed by CLng, so
            ' "012345678901234567" is sent as 12345678901234567, and Nve adds the zero again on
            ' reading. Text that is not a number throws InvalidCastException.
            Return If(String.IsNullOrEmpty(nve), Nothing, CObj(CLng(nve)))
        End Function

        ''' <summary>
        ''' The keys are set before the read and remain set on failure. The referenced line is not
        ''' looked up by the referenzBelPosId or referenzBelPosStId arguments; it comes from the
        ''' row. lSaveMode plays no part.
        ''' </summary>
        Public Function Load(machId As String, sessionID As Integer, belegIDAsLong As Object, belPosID As Integer, mdeBelPosPalID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            MachineID = machId
            Me.sessionId = sessionID
            MdeBelID = CLng(belegIDAsLong)
            MdeBelPosId = belPosID
            Me.MdeBelPosPalID = mdeBelPosPalID
            Me.AenderungsNummer = aenderungsNummer
            If Errors Is Nothing Then Errors = New ApplicationStateInfo()
            Using r = Command("SELECT * FROM abaMdeBelegePositionenReferenzPal" & KeyClause).ExecuteReader()
                If Not r.Read() Then
                    ' Error code 1 marks a missing row; Load returns False and leaves the recorded
                    ' values as they were.
                    CType(Errors, ApplicationStateInfo).AppendError(1, "MDE-Palette " & machId & "/" & sessionID & "/" & MdeBelID & "/" & belPosID & "/" & mdeBelPosPalID & " nicht gefunden")
                    Return False
                End If
                Me.ReferenzBelPosId = r.GetInt32("ReferenzBelPosID")
                Versandeinheit = Nve(r("Versandeinheit"))
                Belegjahr = r.GetInt16("Belegjahr")
                StID = r.GetInt32("StID")
                ReferenzStID = r.GetInt32("ReferenzStID")
                Menge = r.GetDecimal("Menge")
                MengeBasis = r.GetDecimal("MengeBasis")
                GescanntMitVersandeinheit = Nve(r("GescanntMitVersandeinheit"))
                ' A NULL year of the scanning pallet leaves the current GescanntMitBelegJahr
                ' unchanged; the same holds for ReferenzBelPosStID below.
                If Not r.IsDBNull("GescanntMitBelegjahr") Then GescanntMitBelegJahr = r.GetInt16("GescanntMitBelegjahr")
                If Not r.IsDBNull("ReferenzBelPosStID") Then Me.ReferenzBelPosStId = r.GetInt32("ReferenzBelPosStID")
            End Using
            Return True
        End Function

        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' MDE_SAVE_MODE_NEU inserts and every other mode updates the row found by KeyClause.
            ' Versandeinheit and GescanntMitVersandeinheit go through NveWert, so empty text is
            ' stored as NULL.
            Dim sql = If(lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU,
                "INSERT INTO abaMdeBelegePositionenReferenzPal (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID, ReferenzBelPosID, Versandeinheit, Belegjahr, StID, ReferenzStID, Menge, MengeBasis, GescanntMitVersandeinheit, GescanntMitBelegjahr, ReferenzBelPosStID)" &
                " VALUES (@Mandant, @MachineID, @SessionID, @MdeBelID, @MdeBelPosID, @PalPos, @RefPos, @Nve, @Jahr, @St, @RefSt, @Menge, @MengeBasis, @MitNve, @MitJahr, @RefPosSt)",
                "UPDATE abaMdeBelegePositionenReferenzPal SET ReferenzBelPosID = @RefPos, Versandeinheit = @Nve, Belegjahr = @Jahr, StID = @St, ReferenzStID = @RefSt, Menge = @Menge, MengeBasis = @MengeBasis," &
                " GescanntMitVersandeinheit = @MitNve, GescanntMitBelegjahr = @MitJahr, ReferenzBelPosStID = @RefPosSt" & KeyClause)
            Dim cmd = Command(sql)
            cmd.AppendInParameter("RefPos", GetType(Integer), ReferenzBelPosId)
            cmd.AppendInParameter("Nve", GetType(Long), NveWert(Versandeinheit))
            cmd.AppendInParameter("Jahr", GetType(Short), Belegjahr)
            cmd.AppendInParameter("St", GetType(Integer), StID)
            cmd.AppendInParameter("RefSt", GetType(Integer), ReferenzStID)
            cmd.AppendInParameter("Menge", GetType(Decimal), Menge)
            cmd.AppendInParameter("MengeBasis", GetType(Decimal), MengeBasis)
            cmd.AppendInParameter("MitNve", GetType(Long), NveWert(GescanntMitVersandeinheit))
            cmd.AppendInParameter("MitJahr", GetType(Short), GescanntMitBelegJahr)
            cmd.AppendInParameter("RefPosSt", GetType(Integer), ReferenzBelPosStId)
            ' The change number is taken before the statement runs, so it is set even when the
            ' update finds no row and Save returns False.
            Me.AenderungsNummer = aenderungsNummer
            Return cmd.ExecuteNonQuery() > 0
        End Function

        Public Function Delete() As Boolean
            ' Removes at most the one row with these keys; the result is True whatever the
            ' statement affected.
            Command("DELETE FROM abaMdeBelegePositionenReferenzPal" & KeyClause).ExecuteNonQuery()
            Return True
        End Function

        ''' <summary>All values back to empty; the company stays.</summary>
        Public Sub Clear()
            ' The company is kept in a local before MdeBeleg.Leeren and handed back to Initialize,
            ' which also gives a new empty Errors.
            Dim man = _mandant
            MdeBeleg.Leeren(Me)
            ' A fresh empty collection, so user-defined values set before Clear are gone.
            UserProperties = New UserDefinedFieldCollection()
            Initialize(man)
        End Sub

        ''' <summary>The recorded values; without onlyInfos also the keys.</summary>
        Public Sub CopyValues(source As MdePositionRefPal, arg1 As Object, onlyInfos As Boolean)
            ' The recorded values come first, so with onlyInfos the keys, the change number and
            ' Parent keep their own values.
            Versandeinheit = source.Versandeinheit
            Belegjahr = source.Belegjahr
            StID = source.StID
            ReferenzStID = source.ReferenzStID
            Menge = source.Menge
            MengeBasis = source.MengeBasis
            GescanntMitVersandeinheit = source.GescanntMitVersandeinheit
            GescanntMitBelegJahr = source.GescanntMitBelegJahr
            If onlyInfos Then Return
            MachineID = source.MachineID
            sessionId = source.sessionId
            MdeBelID = source.MdeBelID
            MdeBelPosId = source.MdeBelPosId
            MdeBelPosPalID = source.MdeBelPosPalID
            ReferenzBelPosId = source.ReferenzBelPosId
            ReferenzBelPosStId = source.ReferenzBelPosStId
            AenderungsNummer = source.AenderungsNummer
        End Sub

        ''' <summary>True when the recorded values (those CopyValues copies with onlyInfos) are the same.</summary>
        Public Function Equal(posRefPal As MdePositionRefPal) As Boolean
            ' VB's = on strings treats Nothing and "" as equal, so a pallet with no NVE equals one
            ' with an empty NVE. The keys and ReferenzBelPosId are not compared.
            Return posRefPal IsNot Nothing AndAlso Versandeinheit = posRefPal.Versandeinheit AndAlso Belegjahr = posRefPal.Belegjahr AndAlso StID = posRefPal.StID AndAlso
                ReferenzStID = posRefPal.ReferenzStID AndAlso Menge = posRefPal.Menge AndAlso MengeBasis = posRefPal.MengeBasis AndAlso
                GescanntMitVersandeinheit = posRefPal.GescanntMitVersandeinheit AndAlso GescanntMitBelegJahr = posRefPal.GescanntMitBelegJahr
        End Function

        ''' <summary>Puts the pallet under the reference: its keys become the reference's.</summary>
        Public Sub SetParent(parent As MdePositionReferenz)
            ' Parent is assigned before the reference's keys are read, so a Nothing parent throws
            ' NullReferenceException with Parent already set to Nothing. The pallet number
            ' MdeBelPosPalID is kept.
            Me.Parent = parent
            MachineID = parent.MachineID
            sessionId = parent.SessionId
            MdeBelID = parent.MdeBelID
            MdeBelPosId = parent.MdeBelPosId
            ReferenzBelPosId = parent.ReferenzBelPosId
            ReferenzBelPosStId = parent.ReferenzBelPosStId
        End Sub

        Public Sub Dispose()
            ' Only the link to the reference is dropped; Errors, keys and values stay.
            Parent = Nothing
        End Sub

    End Class

End Namespace
