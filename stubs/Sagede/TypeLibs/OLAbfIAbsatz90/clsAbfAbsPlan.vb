' Stand-in for the ERP host's COM type library OLAbfIAbsatz90 (sales planning), as a plain .NET
' interface: the sales plan that the host hands to COM add-ins.
Namespace OLAbfIAbsatz90

    Public Interface clsAbfAbsPlan
        ReadOnly Property lPlanID As Integer
    End Interface

End Namespace
