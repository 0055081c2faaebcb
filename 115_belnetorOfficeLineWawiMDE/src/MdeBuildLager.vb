' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildLager.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildLager

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        Public Property Belegjahr As Short
        Public Property MdeBeleg As MdeBeleg
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeBelegHelper As MdeBelegHelper
        Public Property AutoVerarbeiten As Boolean
        Public Property MdeProtokoll As MdeProtokoll
        Public Property MitPaletten As Boolean
        Public Property TrotzWarnungSpeichern As Boolean
        Public Property ReferenzBelId As Integer
        Public Property Lagerbuchungen As Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchungCollection
        Public Property LagerFunctions As Sagede.OfficeLine.Wawi.LagerEngine.LagerFunctions
        Public Property LagerJob As Sagede.OfficeLine.Wawi.LagerEngine.LagerJob
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function InitBeleg(addIn As Object) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function AddPosition(mdePos As MdeBelegPosition) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function AddLagerbuchung(mdePos As MdeBelegPosition, lagerbewegungsart As String, bewegungsdatum As Date, referenz As String) As Sagede.OfficeLine.Wawi.LagerEngine.LagerplatzBuchung
            Throw New NotImplementedException()
        End Function
        Public Function SaveLagerbuchungen() As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub SaveErrors()
            Throw New NotImplementedException()
        End Sub
        Public Property MdeBelegVorbereiten As Boolean
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
