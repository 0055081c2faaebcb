' Stand-in for the ERP host's COM type library OLPpsIFa90 (production order document), as plain .NET interfaces.
Namespace OLPpsIFa90

    Public Interface FaBeleg
    End Interface

    Public Interface FaBelegPosition
    End Interface

End Namespace
