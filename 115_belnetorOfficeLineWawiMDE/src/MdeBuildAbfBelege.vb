' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildAbfBelege.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildAbfBelege

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        Public Property Belegjahr As Short
        Public Property MdeBeleg As MdeBeleg
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeBelegHelper As MdeBelegHelper
        Public Property Beleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
        Public Property MdeProtokoll As MdeProtokoll
        Public Property AutoVerarbeiten As Boolean
        Public Property MitPaletten As Boolean
        Public Property TrotzWarnungSpeichern As Boolean
        ''' <summary>
        ''' MdeBuildEngine reads this and the other pallet properties by name through reflection, so
        ''' renaming one makes the wrapper answer Nothing.
        ''' </summary>
        Public Property QuellPaletten As Object
        Public Property ZielPaletten As Object
        Public Property PrintPaletten As Object
        Public Property ReferenzBelId As Integer
        ''' <summary>
        ''' Adds one error entry to MdeProtokoll when Errors holds anything; Nothing or an empty
        ''' Errors adds nothing.
        ''' </summary>
        Public Sub SaveErrors()
            MdeBuildBase.FehlerProtokollieren(MdeBeleg, Errors, MdeProtokoll)
        End Sub
        ''' <summary>
        ''' The wrapper looks this property up under the exact spelling DruckmodusPaletten.
        ''' </summary>
        Public Property DruckmodusPaletten As abaIShared90.DruckModusBerichte
        ''' <summary>
        ''' Read by name by the wrapper, which answers 0 when the value is Nothing.
        ''' </summary>
        Public Property PalettenDruckJobId As Integer

    End Class

End Namespace
