' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeKommLagerUmlagerungsBelege.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeKommLagerUmlagerungsBelege

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        ''' <summary>
        ''' Both areas are matched against KHKLagerplaetze.Lagerkennung, and Nothing is sent as an
        ''' empty string. The target bin is the area's lowest PlatzID.
        ''' </summary>
        Public Property Quellbereich As String
        Public Property Zielbereich As String
        Public Property MdeBelegart As String
        Public Property MdeBelegartBez As String
        Public Property Lagerbewegungsart As String
        Public Property LagerbewegungsartBez As String
        ''' <summary>
        ''' Caps the transfer at MRP demand minus target-area stock, filling the largest source bins
        ''' first. For example, demand 10 with 3 already in the target leaves 7, so source bins of 5
        ''' and 4 give 5 and then 2.
        ''' </summary>
        Public Property MitDispoEinkauf As Boolean
        ''' <summary>
        ''' Initialize sets this to today. MRP rows up to and including this date count.
        ''' </summary>
        Public Property Bedarfstermin As Date
        Public Property MdeBelegmatchcodeArt As Byte
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeProtokoll As MdeProtokoll
        Public Property MdeSollBelege As MdeBelege
        Public Property Message As Sagede.OfficeLine.Wawi.Basic.Message

    End Class

End Namespace
