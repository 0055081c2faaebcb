' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegConverterVersandVk.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegConverterVersandVk

        ''' <summary>
        ''' MeterInit, MeterUpdate and MeterRemove are raised by the forwarding handlers in the
        ''' Freigabe part, where the inner converter's meter events arrive.
        ''' </summary>
        Public Event MessageBox(sender As Object, e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs)
        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        ''' <summary>
        ''' These are Object-typed. Uebernehmen fills them from the inner converter's typed
        ''' properties, so a caller has to cast to the inner types.
        ''' </summary>
        Public Property Belegjahr As Object
        Public Property MdeBelegart As Object
        Public Property Erfassungsart As Object
        Public Property ModeAutoFreigabe As Object
        Public Property SuppressMessages As Boolean
        Public Property MdeProtokoll As Object
        Public Property Errors As Object
        Public Property MdeBeleg As Object
        ''' <summary>
        ''' Uebernehmen never touches the timestamp settings; they keep what callers set on this
        ''' object.
        ''' </summary>
        Public Property TimestampText As String
        Public Property TimestampsEnabled As Boolean
        Public Property TimestampLocation As MdeEnum.MDE_TIMESTAMP_LOCATIONS
        Public Property TimestampFilename As String
        Public Property TimestampDir As String
        ''' <summary>
        ''' The sales documents of the inner converter, filled by Uebernehmen after each delegated
        ''' call.
        ''' </summary>
        Public Property PrintAbfBelege As List(Of Sagede.OfficeLine.Wawi.BelegEngine.Beleg)
        Public Property PrintMdeBelege As MdeBelege

    End Class

End Namespace
