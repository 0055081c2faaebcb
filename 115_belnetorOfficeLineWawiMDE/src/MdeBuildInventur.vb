' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildInventur.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildInventur

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        Public Property Belegjahr As Short
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Property Errors As Object
        Public Property AutoVerarbeiten As Boolean
        Public Property MdeProtokoll As MdeProtokoll

    End Class

End Namespace
