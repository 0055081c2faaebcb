' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): IMdeBuildEngine.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class IMdeBuildEngine

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        Public Property Belegjahr As Short
        Public Sub Execute()
            Throw New NotImplementedException()
        End Sub
        Public Property AutoVerarbeiten As Boolean
        Public Property TrotzWarnungSpeichern As Boolean
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeBeleg As MdeBeleg
        Public Property MdeProtokoll As MdeProtokoll
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Property Message As Sagede.OfficeLine.Wawi.Basic.Message
        Public Sub Prepare()
            Throw New NotImplementedException()
        End Sub
        Public Property BelegResults As MdeBelegResults
        Public Property DruckModusPaletten As Object
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
