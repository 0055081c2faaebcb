' Stand-in for the ERP host's COM type library OLAbfILager90 (stock), as plain .NET interfaces:
' batch and serial number entries, stock positions and a bin booking.
Namespace OLAbfILager90

    Public Interface ChargenEintrag
    End Interface

    Public Interface ChargenEintraege
        ReadOnly Property Count As Integer
    End Interface

    Public Interface SeriennummernEintrag
    End Interface

    Public Interface SeriennummernEintraege
        ReadOnly Property Count As Integer
    End Interface

    Public Interface clsAbfLagerPosition
    End Interface

    Public Interface LagerpositionCollection
        ReadOnly Property Count As Integer
    End Interface

    Public Interface clsAbfLagerplatzBuchung
    End Interface

End Namespace
