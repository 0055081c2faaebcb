' Stand-in for the ERP host's COM type library OLAbfILager90 (stock): stock job, stock functions and
' the list of bin bookings, as plain .NET interfaces.
Namespace OLAbfILager90

    Public Interface clsAbfLagerJob
    End Interface

    Public Interface clsAbfLagerFunctions
    End Interface

    Public Interface LagerplatzBuchungen
        ReadOnly Property Count As Integer
    End Interface

End Namespace
