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
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function bInitBeleg(addIn As Object) As Object
            Throw New NotImplementedException()
        End Function
        Public Function SavePaletten(useOwnTransaction As Boolean, silentValidation As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub SaveErrors()
            Throw New NotImplementedException()
        End Sub
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
