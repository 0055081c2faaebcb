' Stand-in for the ERP host SDK's COM wrappers of the production order document
' (Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90.FaBeleg, FaBelegPosition).
Namespace Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90

    Public Class FaBeleg
        Implements OLPpsIFa90.FaBeleg
        Private ReadOnly _realObject As Global.Sagede.OfficeLine.Pps.Fertigungsauftrag.Beleg
        Public Sub New(realObject As Global.Sagede.OfficeLine.Pps.Fertigungsauftrag.Beleg)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As Global.Sagede.OfficeLine.Pps.Fertigungsauftrag.Beleg
            Return _realObject
        End Function
    End Class

    Public Class FaBelegPosition
        Implements OLPpsIFa90.FaBelegPosition
        Private ReadOnly _realObject As Global.Sagede.OfficeLine.Pps.Fertigungsauftrag.BelegPosition
        Public Sub New(realObject As Global.Sagede.OfficeLine.Pps.Fertigungsauftrag.BelegPosition)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As Global.Sagede.OfficeLine.Pps.Fertigungsauftrag.BelegPosition
            Return _realObject
        End Function
    End Class

End Namespace
