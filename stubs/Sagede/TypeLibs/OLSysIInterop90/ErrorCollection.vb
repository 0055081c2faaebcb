' Stand-in for the ERP host's COM type library OLSysIInterop90 (system objects), as a plain .NET
' interface: the error list that COM calls fill.
Namespace OLSysIInterop90

    Public Interface ErrorCollection
        ReadOnly Property Count As Integer
    End Interface

End Namespace
