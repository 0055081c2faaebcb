' Batch release of production MDE documents (feedback and loading): the same pick as the Abf release, each
' document built by the engine the factory picks for its type (MdeBuildPps for feedback types).
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.MDE.BusinessLogic

    Partial Public Class MdeBelegConverterPps

        ''' <summary>
        ''' All work runs through this inner converter. WithEvents lets its meter events be passed
        ''' on.
        ''' </summary>
        Private WithEvents _abf As New MdeBelegConverterAbfBelege()

        ''' <summary>
        ''' This mirrors the inner converter's state into this class after each call, so callers see
        ''' the same errors, protocol, type and latest document. PrintAbfBelege is not mirrored.
        ''' </summary>
        Private Sub Uebernehmen()
            Belegjahr = _abf.Belegjahr
            MdeBelegart = _abf.MdeBelegart
            Erfassungsart = _abf.Erfassungsart
            ModeAutoFreigabe = _abf.ModeAutoFreigabe
            SuppressMessages = _abf.SuppressMessages
            MdeProtokoll = _abf.MdeProtokoll
            Errors = _abf.Errors
            MdeBeleg = _abf.MdeBeleg
            PrintMdeBelege = _abf.PrintMdeBelege
        End Sub

        Public Function Initialize(man As Mandant, belegjahr As Short, mdeBelegart As String, lErfassungsart As Sagede.OfficeLine.Wawi.Tools.Erfassungsart, lModeAutoFreigabe As MdeEnum.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES, suppressMessages As Boolean, oMsg As Sagede.OfficeLine.Wawi.Basic.Message, oErrors As Sagede.OfficeLine.Shared.ApplicationStateInfo) As Boolean
            ' The inner converter's licence answer is returned unchanged.
            Dim ok = _abf.Initialize(man, belegjahr, mdeBelegart, lErfassungsart, lModeAutoFreigabe, suppressMessages, oMsg, oErrors)
            Uebernehmen()
            Return ok
        End Function

        Public Function SetMdeBelegart(mdeBelegart As String) As Boolean
            Dim ok = _abf.SetMdeBelegart(mdeBelegart, True)
            Uebernehmen()
            Return ok
        End Function

        Public Function BelegFreigabePps2(sBelIdList As String, nFreigabeModusPPS As MdeEnum.MDE_BELEGFREIGABE_PPS_MODES, lPosMode As MdeEnum.MDE_BELEGFREIGABE_POS_MODES, sPosIdList As String, bAllBelege As Boolean, sMachineID4Beleg As String) As Boolean
            ' The Abf release runs, and Bauen picks the build engine for the type. Afterwards the
            ' state is mirrored, including errors and the protocol.
            Dim ok = _abf.BelegFreigabeAbf(sBelIdList, lPosMode, sPosIdList, bAllBelege, sMachineID4Beleg)
            Uebernehmen()
            Return ok
        End Function

        Public Sub Dispose()
            _abf.Dispose()
            ' Mirroring after Dispose carries over the Nothing values of MdeBeleg and
            ' PrintMdeBelege.
            Uebernehmen()
        End Sub

        ''' <summary>
        ''' The forwarders raise the same arguments with this converter as the sender.
        ''' </summary>
        Private Sub _abf_MeterInit(sender As Object, e As TaskMeterInitEventArgs) Handles _abf.MeterInit
            RaiseEvent MeterInit(Me, e)
        End Sub

        Private Sub _abf_MeterUpdate(sender As Object, e As TaskMeterUpdateEventArgs) Handles _abf.MeterUpdate
            RaiseEvent MeterUpdate(Me, e)
        End Sub

        Private Sub _abf_MeterRemove(sender As Object, e As EventArgs) Handles _abf.MeterRemove
            RaiseEvent MeterRemove(Me, e)
        End Sub

    End Class

End Namespace
