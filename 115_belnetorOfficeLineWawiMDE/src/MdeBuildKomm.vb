' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildKomm.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildKomm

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
        Public Property KomBeleg As Object
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Property ReferenzBelId As Integer
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, mdeBeleg As MdeBeleg, Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo, bAutoVerarbeiten As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function InitBeleg(addIn As Object) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function KomAddPosition(mdePos As MdeBelegPosition) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function KomSaveBeleg(silentValidation As Boolean, useOwnTransaction As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function MdeBelegVorbereiten() As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub SaveErrors()
            Throw New NotImplementedException()
        End Sub
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
