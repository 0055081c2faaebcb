' Stand-in for the ERP host SDK's COM wrappers of the stock job, the stock functions and the list of
' bin bookings (Sagede.OfficeLine.Wawi.LagerEngine.Interop90).
Namespace Sagede.OfficeLine.Wawi.LagerEngine.Interop90

    Public Class AbfLagerJob
        Implements OLAbfILager90.clsAbfLagerJob
        Private ReadOnly _realObject As LagerEngine.LagerJob
        Public Sub New(realObject As LagerEngine.LagerJob)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.LagerJob
            Return _realObject
        End Function
    End Class

    Public Class AbfLagerFunctions
        Implements OLAbfILager90.clsAbfLagerFunctions
        Private ReadOnly _realObject As LagerEngine.LagerFunctions
        Public Sub New(realObject As LagerEngine.LagerFunctions)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.LagerFunctions
            Return _realObject
        End Function
    End Class

    Public Class LagerplatzBuchungCollection
        Implements OLAbfILager90.LagerplatzBuchungen
        Private ReadOnly _realObject As LagerEngine.LagerplatzBuchungCollection
        Public Sub New(realObject As LagerEngine.LagerplatzBuchungCollection)
            _realObject = realObject
        End Sub
        Public Function GetRealObject() As LagerEngine.LagerplatzBuchungCollection
            Return _realObject
        End Function
        Public ReadOnly Property Count As Integer Implements OLAbfILager90.LagerplatzBuchungen.Count
            Get
                Return _realObject.Count
            End Get
        End Property
    End Class

End Namespace
