' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildPalInPal.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildPalInPal

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        Public Property Belegjahr As Short
        Public Property MdeBeleg As MdeBeleg
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property AutoVerarbeiten As Boolean
        Public Property MdeProtokoll As MdeProtokoll
        Public Property MitPaletten As Boolean
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Property ReferenzBelId As Integer
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant
        ''' <summary>The pallet manager of the pallet engine (created by name) that writes the pallets.</summary>
        Public Property PalettenManager As Object
        ''' <summary>Shipping units of the pallets put into another pallet.</summary>
        Public Property Paletten As New List(Of String)

        ''' <summary>
        ''' Stores the context, starts a new protocol and empties Paletten so a reused instance
        ''' counts only this document's pallets. The licence answer is kept in Lizenz and returned.
        ''' </summary>
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Mandant = man
            Belegjahr = nBelegjahr
            Me.MdeBeleg = mdeBeleg
            Me.Errors = Errors
            AutoVerarbeiten = bAutoVerarbeiten
            MdeProtokoll = New MdeProtokoll()
            Paletten.Clear()
            _Lizenz = LicenseProvider.ValidateLicense(man, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, Nothing, bAutoVerarbeiten, Errors)
            Return Lizenz
        End Function

        ''' <summary>The licence answer Initialize kept: without it each build step refuses with the licence error.</summary>
        Public ReadOnly Property Lizenz As Boolean

        ''' <summary>
        ''' Returns the Boolean result of the licence check and ManagerAnlegen as an Object.
        ''' </summary>
        Public Function bInitBeleg(addIn As Object) As Object
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso ManagerAnlegen()
        End Function

        Public Function SavePaletten(useOwnTransaction As Boolean, silentValidation As Boolean) As Boolean
            Return MdeBuildBase.Lizenziert(Lizenz, Errors) AndAlso PalettenSpeichern()
        End Function

        Public Function ManagerAnlegen() As Boolean
            ' The pallet engine's manager is created from its type name with the Mandant, Nothing
            ' and the AutoVerarbeiten flag; all later calls on it are late-bound.
            PalettenManager = belnetor.OfficeLine.Integration.ObjectFactory.Create("belnetor.OfficeLine.Wawi.RENROZO.Paletten, belnetor.OfficeLine.Wawi.RENROZO.Paletten.PalettenManager", Mandant, Nothing, AutoVerarbeiten)
            Return True
        End Function

        ''' <summary>
        ''' Each pallet the handheld scanned together with another one (abaMdeBelegePositionenReferenzPal,
        ''' GescanntMitVersandeinheit) is put into that pallet; the pallets are written, the protocol too,
        ''' and the MDE document is marked processed.
        ''' </summary>
        Public Function PalettenSpeichern() As Boolean
            ' Covers the case where bInitBeleg was never called.
            If PalettenManager Is Nothing Then ManagerAnlegen()
            ' Reads only this MDE document's pallet rows that were scanned together with another
            ' unit. Rows come in position order, then pallet order, so the nesting runs in scan
            ' order.
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Versandeinheit, Belegjahr, GescanntMitVersandeinheit, GescanntMitBelegjahr FROM abaMdeBelegePositionenReferenzPal WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND GescanntMitVersandeinheit <> 0 ORDER BY MdeBelPosID, MdeBelPosPalID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("MachineID", GetType(String), MdeBeleg.MachineID)
            cmd.AppendInParameter("SessionID", GetType(Integer), MdeBeleg.SessionId)
            cmd.AppendInParameter("MdeBelID", GetType(Long), MdeBeleg.MdeBelID)
            Dim paare As New List(Of Tuple(Of String, Short, String, Short))
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' Each tuple holds the child's unit and year, then the parent's unit and year.
                    ' A missing parent year falls back to the child's year.
                    paare.Add(Tuple.Create(CStr(r("Versandeinheit")), r.GetInt16("Belegjahr"), CStr(r("GescanntMitVersandeinheit")),
                                           If(r.IsDBNull("GescanntMitBelegjahr"), r.GetInt16("Belegjahr"), r.GetInt16("GescanntMitBelegjahr"))))
                End While
            End Using
            ' A document without any nested pallet is refused with error 5 before the manager is
            ' touched.
            If paare.Count = 0 Then
                Errors.AppendError(5, "MDE-Beleg " & MdeBeleg.MdeBelID & " hat keine Paletten in Paletten")
                Return False
            End If
            For Each paar In paare
                ' The parent is checked first, so when both pallets are missing, error 9 names the
                ' parent's unit.
                Dim vater = PalettenManager.GetPalette(paar.Item3, paar.Item4)
                Dim kind = PalettenManager.GetPalette(paar.Item1, paar.Item2)
                If vater Is Nothing OrElse kind Is Nothing Then
                    Errors.AppendError(9, "Palette " & If(vater Is Nothing, paar.Item3, paar.Item1) & " nicht gefunden")
                    Return False
                End If
                PalettenManager.AddPalette2Palette(vater, kind)
                ' Records the child's unit; the length of this list becomes the item count handed
                ' to Abschliessen.
                Paletten.Add(paar.Item1)
            Next
            ' On failure, each error of the manager is copied, by index, into this instance's
            ' Errors before False is returned.
            If Not PalettenManager.Execute() Then
                For i = 0 To PalettenManager.Errors.Count - 1
                    Errors.Add(PalettenManager.Errors(i))
                Next
                Return False
            End If
            ' The manager's target pallets are handed out through ZielPaletten.
            ZielPaletten = PalettenManager.PalettenZiel
            ' No ERP document is created, so the handle is 0 and the number text is empty.
            MdeBuildBase.Abschliessen(MdeBeleg, MdeProtokoll, 0, "", Paletten.Count)
            Return True
        End Function

        Public Sub SaveErrors()
            MdeBuildBase.FehlerProtokollieren(MdeBeleg, Errors, MdeProtokoll)
        End Sub
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
