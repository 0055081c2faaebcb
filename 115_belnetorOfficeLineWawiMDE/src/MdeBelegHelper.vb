' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegHelper.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegHelper

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Sub Initialize(mandant As Sagede.OfficeLine.Engine.Mandant, mdeBeleg As MdeBeleg, bSilentMode As Boolean)
            Throw New NotImplementedException()
        End Sub
        Public Property RealMdeBeleg As MdeBeleg
        Public Property VorbereiteterMdeBeleg As MdeBeleg
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Property PrepareMdeBeleg As Object
        Public Function GetMdePositionenByReferenz(mdeBeleg As MdeBeleg, referenzTyp As String, referenzBelId As Integer) As MdePositionen
            Throw New NotImplementedException()
        End Function
        Public Property SilentMode As Boolean

    End Class

End Namespace
