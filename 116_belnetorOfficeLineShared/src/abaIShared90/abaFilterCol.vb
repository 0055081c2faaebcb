' The own type library abaIShared90 (shared definitions): the filter collection interface, as a plain .NET interface.
Namespace Global.abaIShared90

    Public Interface abaFilterCol
        ReadOnly Property Count As Integer
        Sub Add(sFeld As String, vntWert As Object)
        Sub Clear()
    End Interface

End Namespace
