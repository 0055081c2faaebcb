' Stand-in for the ERP host SDK's COM wrapper of a sales plan
' (Sagede.OfficeLine.Wawi.Absatzplanung.Interop90.AbfAbsPlan): the COM side of Absatzplanung.AbsPlan.
Namespace Sagede.OfficeLine.Wawi.Absatzplanung.Interop90

    Public Class AbfAbsPlan
        Implements OLAbfIAbsatz90.clsAbfAbsPlan

        Private ReadOnly _realObject As Sagede.OfficeLine.Wawi.Absatzplanung.AbsPlan

        Public Sub New(realObject As Sagede.OfficeLine.Wawi.Absatzplanung.AbsPlan)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.OfficeLine.Wawi.Absatzplanung.AbsPlan
            Return _realObject
        End Function

        Public ReadOnly Property lPlanID As Integer Implements OLAbfIAbsatz90.clsAbfAbsPlan.lPlanID
            Get
                Return _realObject.PlanId
            End Get
        End Property

    End Class

End Namespace
