' Stand-in for the ERP host's COM type library OLPpsIRueck90 (production feedback), as a plain .NET interface.
Namespace OLPpsIRueck90

    Public Interface Rueckmeldung
    End Interface

End Namespace
