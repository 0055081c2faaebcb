' Stand-in for the ERP host's COM type library OLReweIBuchung90 (accounting postings), as a plain .NET
' interface: one posting of the posting entry.
Namespace OLReweIBuchung90

    Public Interface Buchung
        ReadOnly Property sKonto As String
        ReadOnly Property cBetragEw As Decimal
    End Interface

End Namespace
