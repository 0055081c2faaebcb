' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegHelper, the MDE document as the build
' engines take it: a prepared copy with equal lines merged, and the lines that refer to one ERP document.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegHelper

        ''' <summary>
        ''' Progress events with the engine's meter argument types.
        ''' </summary>
        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant
        ''' <summary>
        ''' Must run before PrepareMdeBeleg, which reads Mandant and RealMdeBeleg and appends to
        ''' Errors. Each call clears an earlier prepared copy and starts a new, empty error state.
        ''' </summary>
        Public Sub Initialize(mandant As Sagede.OfficeLine.Engine.Mandant, mdeBeleg As MdeBeleg, bSilentMode As Boolean)
            Me.Mandant = mandant
            RealMdeBeleg = mdeBeleg
            VorbereiteterMdeBeleg = Nothing
            SilentMode = bSilentMode
            Errors = New Sagede.OfficeLine.Shared.ApplicationStateInfo()
        End Sub
        Public Property RealMdeBeleg As MdeBeleg
        Public Property VorbereiteterMdeBeleg As MdeBeleg
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object

        ''' <summary>
        ''' The stored MDE document loaded again, its lines of the same article, variant, unit and bin merged
        ''' (quantities summed, references kept) and lines without quantity dropped.
        ''' </summary>
        Public Function PrepareMdeBeleg() As Boolean
            ' Works on a freshly loaded copy, so merging changes only the copy's line objects and
            ' never RealMdeBeleg's lines in memory.
            Dim kopie As New MdeBeleg()
            kopie.Initialize(Mandant, RealMdeBeleg.Belegjahr, RealMdeBeleg.MdeBelegKennzeichen)
            ' The copy is loaded by the real document's keys. On failure, error 60 takes the
            ' copy's error summary and VorbereiteterMdeBeleg stays Nothing.
            If Not kopie.Load(RealMdeBeleg.MachineID, RealMdeBeleg.SessionId, RealMdeBeleg.MdeBelID, MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN, 0) Then
                Errors.AppendError(60, kopie.Errors.GetDescriptionSummary())
                Return False
            End If
            Dim zeilen As New MdePositionen()
            For Each pos In kopie.MdePositionen
                ' Lines with a base quantity of zero are dropped; they are neither kept nor merged
                ' into another line.
                If pos.MengeBasis = 0 Then Continue For
                ' The merge key is article, variant, unit and bin; the first line seen with a key
                ' survives and absorbs later ones. Example: two lines A100 / variant 0 / unit Stk
                ' / bin 5 with quantities 3 and 2 become one line of 5 carrying the references of
                ' both.
                Dim gleich = zeilen.FirstOrDefault(Function(z) z.Artikelnummer = pos.Artikelnummer AndAlso z.AuspraegungID = pos.AuspraegungID AndAlso z.Mengeneinheit = pos.Mengeneinheit AndAlso z.LagerplatzID = pos.LagerplatzID)
                If gleich Is Nothing Then
                    zeilen.Add(pos)
                Else
                    ' Changes the surviving line object in place; it belongs to the copy.
                    ' Quantities add up only within equal units, because the unit is part of the
                    ' key.
                    gleich.Menge += pos.Menge
                    gleich.MengeBasis += pos.MengeBasis
                    gleich.MdePosReferenzen.AddRange(pos.MdePosReferenzen)
                End If
            Next
            ' The merged lines keep the order in which their first occurrence appeared.
            kopie.MdePositionen = zeilen
            VorbereiteterMdeBeleg = kopie
            Return True
        End Function

        ''' <summary>The lines of the MDE document with a reference of the given type to the given ERP document.</summary>
        Public Function GetMdePositionenByReferenz(mdeBeleg As MdeBeleg, referenzTyp As String, referenzBelId As Integer) As MdePositionen
            ' DISTINCT returns a line once even when several of its references match the type and
            ' ERP document.
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT DISTINCT MdeBelPosID FROM abaMdeBelegePositionenReferenz WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND ReferenzTyp = @Typ AND ReferenzBelID = @RefBelID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("MachineID", GetType(String), mdeBeleg.MachineID)
            cmd.AppendInParameter("SessionID", GetType(Integer), mdeBeleg.SessionId)
            cmd.AppendInParameter("MdeBelID", GetType(Long), mdeBeleg.MdeBelID)
            cmd.AppendInParameter("Typ", GetType(String), referenzTyp)
            ' The ERP document id is widened to Long for the parameter.
            cmd.AppendInParameter("RefBelID", GetType(Long), CLng(referenzBelId))
            Dim ids As New List(Of Integer)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ids.Add(r.GetInt32("MdeBelPosID"))
                End While
            End Using
            Dim result As New MdePositionen()
            ' Keeps the lines of MdePositionenAll, in its order, whose MdeBelPosId came back from
            ' the query. When no reference matches, the result is an empty list.
            result.AddRange(mdeBeleg.MdePositionenAll.Where(Function(p) ids.Contains(p.MdeBelPosId)))
            Return result
        End Function
        Public Property SilentMode As Boolean

    End Class

End Namespace
