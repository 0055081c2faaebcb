Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Helper

    ''' <summary>The host's document hooks: after save, after delete, before cancel.</summary>
    Public Class CommonMethodHelper

        ''' <summary>
        ''' Stores the costs held for the saved document and, for a purchase document, the accruals of its
        ''' costs with MitRueckstellung. False (with the reason in errors) when the document is locked elsewhere
        ''' or writing fails; with an own transaction nothing is kept then.
        ''' </summary>
        Public Shared Function ExecuteBelegAfterSave(man As Mandant, beleg As Beleg, saveMode As SaveMode, lockBeleg As Boolean, useOwnTransaction As Boolean, errors As ApplicationStateInfo) As Boolean
            Dim zk = BasicFunctions.GetZusatzkosten(beleg)
            If zk Is Nothing Then Return True
            Return Run(man, beleg, lockBeleg, useOwnTransaction, errors,
                Sub()
                    ZusatzkostenData.SaveZusatzkosten(man, zk, beleg, saveMode)
                    If beleg.Erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf Then SaveRueckstellungen(man, beleg, If(saveMode = SaveMode.Loeschen, New ZusatzkostenCollection, zk))
                End Sub)
        End Function

        ''' <summary>Deletes the stored costs of the deleted document and its accruals that have no release bookings.</summary>
        Public Shared Function ExecuteBelegAfterDelete(man As Mandant, beleg As Beleg, useOwnTransaction As Boolean, errors As ApplicationStateInfo) As Boolean
            Return Run(man, beleg, False, useOwnTransaction, errors,
                Sub()
                    ZusatzkostenData.DeleteZusatzkosten(man, beleg.Handle, beleg.Erfassungsart, SaveMode.Loeschen, 0)
                    If beleg.Erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf Then SaveRueckstellungen(man, beleg, New ZusatzkostenCollection)
                End Sub)
        End Function

        ''' <summary>A document whose accruals were already (partly) released cannot be cancelled.</summary>
        Public Shared Function ExecuteBelegBeforeCancel(man As Mandant, beleg As Beleg, errors As ApplicationStateInfo) As Boolean
            If beleg.Erfassungsart <> OLAbfITool90.AbfErfassungsart.olEinkauf Then Return True
            For Each r In ZusatzkostenRueckstellungenData.ReadRueckstellungen(man, "BelId = @p1", beleg.Handle)
                If ZusatzkostenRueckstellungenData.ReadBuchungen(man, "RueckstellungId = @p1", r.Id).Count > 0 Then
                    errors.AppendError(25110, "Die Rückstellung " & r.Kostenart & " (" & r.Kreditor & ") des Belegs ist bereits aufgelöst.")
                    Return False
                End If
            Next
            Return True
        End Function

        Private Shared Function Run(man As Mandant, beleg As Beleg, lockBeleg As Boolean, useOwnTransaction As Boolean, errors As ApplicationStateInfo, work As Action) As Boolean
            Dim sperre As Sagede.Core.MultiUser.Semaphore = Nothing
            If lockBeleg Then
                sperre = man.MultiUserServiceMain.AquireSemaphore(BelegReferenzenHelper.SperrName(man, beleg.Handle, beleg.Erfassungsart), man.Benutzer.Name, Sagede.Core.MultiUser.SemaphoreLockMode.Instant)
                If sperre.Failed Then
                    errors.AppendError(25111, "Der Beleg wird gerade bearbeitet.")
                    Return False
                End If
            End If
            Dim con = man.MainDevice.GenericConnection
            Try
                If useOwnTransaction Then con.BeginTransaction()
                work()
                If useOwnTransaction Then con.CommitTransaction()
                Return True
            Catch ex As Exception
                If useOwnTransaction Then con.RollbackTransaction()
                errors.AppendError(25112, ex.Message)
                Return False
            Finally
                If sperre IsNot Nothing Then sperre.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' One accrual per cost with MitRueckstellung, its amount the cost's total; accruals of costs no longer
        ''' on the document go unless they have release bookings.
        ''' </summary>
        Private Shared Sub SaveRueckstellungen(man As Mandant, beleg As Beleg, zk As ZusatzkostenCollection)
            Dim vorhanden = ZusatzkostenRueckstellungenData.ReadRueckstellungen(man, "BelId = @p1", beleg.Handle)
            For Each item In zk.Where(Function(z) z.ZusatzkostenArt.MitRueckstellung)
                Dim r = If(vorhanden.FirstOrDefault(Function(x) x.ZkId = item.Id), New ZusatzkostenRueckstellungenItem With {.ZkId = item.Id, .BelId = beleg.Handle})
                vorhanden.Remove(r)
                r.Kreditor = item.Kreditor
                r.Kostenart = item.Kostenart
                r.Sachkonto = item.ZusatzkostenArt.Sachkonto
                r.Gegenkonto = item.ZusatzkostenArt.Gegenkonto
                r.Datum = beleg.Belegdatum
                r.Betrag = item.GesamtBetragEw
                ZusatzkostenRueckstellungenData.Save(man, r, True)
            Next
            For Each r In vorhanden
                If ZusatzkostenRueckstellungenData.ReadBuchungen(man, "RueckstellungId = @p1", r.Id).Count = 0 Then DeleteItem(man, ZusatzkostenRueckstellungenData.Table, r.Id)
            Next
        End Sub

    End Class

    ''' <summary>The package's licences, asked of the host. There is no way around them.</summary>
    Public Class LicenseProvider

        Public Shared Function GetSecurityAppName(app As SecurityApp) As String
            Select Case app
                Case SecurityApp.ZusatzkostenMitPreiskalkulation : Return "Zusatzkosten mit Preiskalkulation"
                Case SecurityApp.ZusatzkostenMitBelegzuordnung : Return "Zusatzkosten mit Belegzuordnung"
                Case SecurityApp.Chargenkosten : Return "Chargenkosten"
                Case Else : Return "Zusatzkosten"
            End Select
        End Function

        Public Shared Function LicValid(man As Mandant, app As SecurityApp, silent As Boolean, errors As ApplicationStateInfo) As Boolean
            Return man.IsLicensed(GetSecurityAppName(app), errors)
        End Function

        Public Shared Sub LicenseEdit(man As Mandant, app As SecurityApp, errors As ApplicationStateInfo)
            man.EditLicense(GetSecurityAppName(app), errors)
        End Sub

        Public Shared Function HatLizenzZusatzkostenMitPreiskalkulation(man As Mandant, silent As Boolean) As Boolean
            Return LicValid(man, SecurityApp.ZusatzkostenMitPreiskalkulation, silent, New ApplicationStateInfo)
        End Function

        Public Shared Function HatLizenzZusatzkostenMitBelegzuordnung(man As Mandant, silent As Boolean) As Boolean
            Return LicValid(man, SecurityApp.ZusatzkostenMitBelegzuordnung, silent, New ApplicationStateInfo)
        End Function

        Public Shared Function HatLizenzChargenkosten(man As Mandant, silent As Boolean) As Boolean
            Return LicValid(man, SecurityApp.Chargenkosten, silent, New ApplicationStateInfo)
        End Function

    End Class

End Namespace

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Helper.BelegZuordnung

    ''' <summary>The entry id (Erfassungs-ID) that ties a document line to its batch or production cost assignment.</summary>
    Public Class BelegZuordnungChargeHelper

        Friend Const Feld As String = "USER_abaZkErfassungsId"

        Public Shared Function CreateErfassungsId(man As Mandant) As Integer
            Return man.GetTan("abaZkErfassungsId")
        End Function

        Public Shared Function GetBelegPositionErfassungsId(pos As BelegPosition) As Integer
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(pos.UserProperties(Feld).Value)
        End Function

        ''' <summary>Gives the line an entry id unless it has one.</summary>
        Public Shared Sub SetBelegPositionErfassungsId(man As Mandant, pos As BelegPosition)
            If GetBelegPositionErfassungsId(pos) = 0 Then pos.UserProperties(Feld).Value = CreateErfassungsId(man)
        End Sub

        ''' <summary>A new entry session for the line: it gets a fresh entry id.</summary>
        Public Shared Sub PrepareBelegPositionErfassungSitzung(man As Mandant, pos As BelegPosition)
            pos.UserProperties(Feld).Value = CreateErfassungsId(man)
        End Sub

    End Class

    Public Class BelegZuordnungPpsHelper
        Inherits BelegZuordnungChargeHelper
    End Class

End Namespace
