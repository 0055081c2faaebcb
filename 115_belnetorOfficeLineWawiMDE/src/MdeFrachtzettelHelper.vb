' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeFrachtzettelHelper.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeFrachtzettelHelper

        Public Sub New()
        End Sub

        Public Sub New(man As Sagede.OfficeLine.Engine.Mandant, belID As Integer)
            Me.Mandant = man
            Me.BelID = belID
        End Sub

        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
        Public ReadOnly Property BelID As Integer

        Public Sub PrepareFrachtzettel()
            Throw New NotImplementedException()
        End Sub
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property JobID As Integer

    End Class

End Namespace
