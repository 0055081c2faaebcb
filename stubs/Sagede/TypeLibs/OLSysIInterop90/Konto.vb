' Stand-in for the ERP host's COM type library OLSysIInterop90 (system objects), as a plain .NET
' interface: a ledger or personal account.
Namespace OLSysIInterop90

    Public Interface Konto
        ReadOnly Property sKto As String
    End Interface

End Namespace
