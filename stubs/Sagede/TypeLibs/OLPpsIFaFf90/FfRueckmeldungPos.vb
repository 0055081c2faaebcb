' Stand-in for the ERP host's COM type library OLPpsIFaFf90 (external production), as a plain .NET interface.
Namespace OLPpsIFaFf90

    Public Interface FfRueckmeldungPos
    End Interface

End Namespace
