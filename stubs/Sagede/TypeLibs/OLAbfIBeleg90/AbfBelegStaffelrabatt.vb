' Stand-in for the ERP host's COM type library OLAbfIBeleg90: a document's tiered discount.
Namespace OLAbfIBeleg90

    Public Interface AbfBelegStaffelrabatt
    End Interface

End Namespace
