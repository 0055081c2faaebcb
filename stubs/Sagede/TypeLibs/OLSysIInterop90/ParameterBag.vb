' Stand-in for the ERP host's COM type library OLSysIInterop90 (system objects), as plain .NET
' interfaces: the named-value bag and the multi-user semaphore.
Namespace OLSysIInterop90

    Public Interface ParameterBag
        Function ExistParameter(name As String) As Boolean
    End Interface

    Public Interface Semaphore
        ReadOnly Property Failed As Boolean
    End Interface

End Namespace
