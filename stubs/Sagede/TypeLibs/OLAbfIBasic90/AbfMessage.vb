' Stand-in for the ERP host's COM type library OLAbfIBasic90 (merchandise basics), as a plain .NET
' interface: the message sink that COM calls report to.
Namespace OLAbfIBasic90

    Public Interface AbfMessage
    End Interface

End Namespace
