' Stand-in for the ERP host's COM type library OLSysIInterop90 (system objects), as a plain .NET
' interface: the company (Mandant) object that the host hands to COM add-ins.
Namespace OLSysIInterop90

    Public Interface Mandant
        ReadOnly Property Id As Short
    End Interface

End Namespace
