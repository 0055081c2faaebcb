' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): IMdeBuildEngine, one build engine for one
' MDE document as MdeBuildEngineFactory.CreateBuildEngine hands it out (Prepare, then Execute).
Namespace belnetor.OfficeLine.Wawi.MDE

    ''' <summary>
    ''' Contract of one MDE document build engine. A caller hooks the five events, sets Belegjahr,
    ''' AutoVerarbeiten, TrotzWarnungSpeichern and Message, and reads Errors, MdeProtokoll and
    ''' BelegResults.
    ''' </summary>
    Public Interface IMdeBuildEngine

        ''' <summary>
        ''' These events pass on the host's task meter and status event args, so a caller can relay
        ''' progress to its own display.
        ''' </summary>
        Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Event MeterRemove(sender As Object, e As System.EventArgs)
        Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Event StatusReset(sender As Object, e As System.EventArgs)
        Property Belegjahr As Short
        Sub Execute()
        Property AutoVerarbeiten As Boolean
        Property TrotzWarnungSpeichern As Boolean
        ReadOnly Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        ReadOnly Property MdeBeleg As MdeBeleg
        ReadOnly Property MdeProtokoll As MdeProtokoll
        ''' <summary>
        ''' Typed Object, like the pallet collections that MdeBasicFunctions gets by reflection from
        ''' the pallet add-in; callers cast or bind late.
        ''' </summary>
        ReadOnly Property QuellPaletten As Object
        ReadOnly Property ZielPaletten As Object
        ReadOnly Property PrintPaletten As Object
        Property Message As Sagede.OfficeLine.Wawi.Basic.Message
        Sub Prepare()
        ReadOnly Property BelegResults As MdeBelegResults
        ReadOnly Property DruckModusPaletten As Object
        ReadOnly Property PalettenDruckJobId As Integer

    End Interface

End Namespace
