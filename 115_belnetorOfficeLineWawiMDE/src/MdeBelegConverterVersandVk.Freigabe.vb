' Batch release of the shipping MDE documents (VersandVK) into sales documents: the same pick and build as the
' Abf release, run by an inner MdeBelegConverterAbfBelege whose state this converter shows.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegConverterVersandVk

        ''' <summary>
        ''' The inner converter does all the work. WithEvents lets the three Handles clauses below
        ''' forward its meter events. No handler is shown for its message box or status events.
        ''' </summary>
        Private WithEvents _abf As New MdeBelegConverterAbfBelege()

        ''' <summary>
        ''' Copies the inner converter's state into this class's Object-typed properties. It runs
        ''' after each delegated call except BelegFreigabeAbfDelete, so the properties match the
        ''' inner state as of the last such call. The timestamp properties are not copied.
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
            PrintAbfBelege = _abf.PrintAbfBelege
            PrintMdeBelege = _abf.PrintMdeBelege
        End Sub

        ''' <summary>
        ''' Initializes the inner converter, then mirrors its state. The inner result is returned
        ''' unchanged as Object.
        ''' </summary>
        Public Function Initialize(man As Mandant, belegjahr As Short, mdeBelegart As String, lErfassungsart As Sagede.OfficeLine.Wawi.Tools.Erfassungsart, lModeAutoFreigabe As MdeEnum.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES, suppressMessages As Boolean, oMsg As Sagede.OfficeLine.Wawi.Basic.Message, oErrors As Sagede.OfficeLine.Shared.ApplicationStateInfo) As Object
            Dim ok = _abf.Initialize(man, belegjahr, mdeBelegart, lErfassungsart, lModeAutoFreigabe, suppressMessages, oMsg, oErrors)
            Uebernehmen()
            Return ok
        End Function

        ''' <summary>
        ''' Switching the document type can change the inner state, so that state is mirrored before
        ''' the result is returned.
        ''' </summary>
        Public Function SetMdeBelegart(mdeBelegart As String, arg1 As Object) As Object
            Dim ok = _abf.SetMdeBelegart(mdeBelegart, arg1)
            Uebernehmen()
            Return ok
        End Function

        ''' <summary>
        ''' The release itself runs in the inner converter. Its Boolean result comes back only after
        ''' the new state (errors, protocol, documents to print) has been mirrored.
        ''' </summary>
        Public Function BelegFreigabeAbf(sBelIdList As String, lPosMode As MdeEnum.MDE_BELEGFREIGABE_POS_MODES, sPosIdList As String, bAllBelege As Boolean, sMachineID4Beleg As String) As Boolean
            Dim ok = _abf.BelegFreigabeAbf(sBelIdList, lPosMode, sPosIdList, bAllBelege, sMachineID4Beleg)
            Uebernehmen()
            Return ok
        End Function

        ''' <summary>
        ''' Deletes by passing straight through without Uebernehmen, so the properties keep the
        ''' values mirrored by the previous call.
        ''' </summary>
        Public Function BelegFreigabeAbfDelete(referenzBelId As Integer) As Boolean
            Return _abf.BelegFreigabeAbfDelete(referenzBelId)
        End Function

        ''' <summary>
        ''' Disposes the inner converter, then mirrors whatever it still holds. Always returns
        ''' Nothing.
        ''' </summary>
        Public Function Dispose() As Object
            _abf.Dispose()
            Uebernehmen()
            Return Nothing
        End Function

        ''' <summary>
        ''' Re-raises with Me as sender, so subscribers see this converter rather than the inner
        ''' one. The event arguments pass on unchanged.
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
