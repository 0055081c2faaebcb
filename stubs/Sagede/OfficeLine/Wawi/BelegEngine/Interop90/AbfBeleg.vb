' Stand-in for the ERP host SDK's COM wrappers of documents
' (Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg, AbfBelegPosition).
Namespace Sagede.OfficeLine.Wawi.BelegEngine.Interop90

    Public Class AbfBeleg
        Implements OLAbfIBeleg90.AbfBeleg

        Private ReadOnly _realObject As Beleg

        Public Sub New(realObject As Beleg)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Beleg
            Return _realObject
        End Function

        Public ReadOnly Property lBelID As Integer Implements OLAbfIBeleg90.AbfBeleg.lBelID
            Get
                Return _realObject.Handle
            End Get
        End Property

    End Class

    Public Class AbfBelegPosition
        Implements OLAbfIBeleg90.AbfBelegPosition

        Private ReadOnly _realObject As BelegPosition

        Public Sub New(realObject As BelegPosition)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As BelegPosition
            Return _realObject
        End Function

        Public ReadOnly Property lBelPosID As Integer Implements OLAbfIBeleg90.AbfBelegPosition.lBelPosID
            Get
                Return _realObject.Handle
            End Get
        End Property

    End Class

End Namespace
