' Stand-in for the ERP host SDK's COM wrapper of a document's tiered discount
' (Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegStaffelrabatt).
Namespace Sagede.OfficeLine.Wawi.BelegEngine.Interop90

    Public Class AbfBelegStaffelrabatt
        Implements OLAbfIBeleg90.AbfBelegStaffelrabatt

        Private ReadOnly _realObject As BelegStaffelrabatt

        Public Sub New(realObject As BelegStaffelrabatt)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As BelegStaffelrabatt
            Return _realObject
        End Function

    End Class

End Namespace
