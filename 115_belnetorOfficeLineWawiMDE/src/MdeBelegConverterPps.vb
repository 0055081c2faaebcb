' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegConverterPps.
Namespace belnetor.OfficeLine.Wawi.MDE.BusinessLogic

    Partial Public Class MdeBelegConverterPps

        ''' <summary>
        ''' Events a host can subscribe to: a message box request, the progress meter (init, update,
        ''' remove) and the status line (set, reset). The meter and status events carry the task
        ''' argument types of the Office Line engine.
        ''' </summary>
        Public Event MessageBox(sender As Object, e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs)
        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        ''' <summary>
        ''' Typed settings of a run: document year, MDE document type, capture kind, auto-release
        ''' mode and whether messages are suppressed.
        ''' </summary>
        Public Property Belegjahr As Short
        Public Property MdeBelegart As MdeBelegart
        Public Property Erfassungsart As Sagede.OfficeLine.Wawi.Tools.Erfassungsart
        Public Property ModeAutoFreigabe As MdeEnum.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES
        Public Property SuppressMessages As Boolean
        ''' <summary>
        ''' The protocol, error state and MDE document of the run, held as typed objects.
        ''' </summary>
        Public Property MdeProtokoll As MdeProtokoll
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeBeleg As MdeBeleg
        ''' <summary>
        ''' Timestamp settings: the text, an on/off switch, where it goes, and a file name and
        ''' directory.
        ''' </summary>
        Public Property TimestampText As String
        Public Property TimestampsEnabled As Boolean
        Public Property TimestampLocation As MdeEnum.MDE_TIMESTAMP_LOCATIONS
        Public Property TimestampFilename As String
        Public Property TimestampDir As String
        ''' <summary>
        ''' The MDE documents collected for printing.
        ''' </summary>
        Public Property PrintMdeBelege As MdeBelege

    End Class

End Namespace
