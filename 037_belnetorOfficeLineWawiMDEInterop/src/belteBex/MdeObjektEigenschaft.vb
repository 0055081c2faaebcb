' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeObjektEigenschaft.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeObjektEigenschaft
    End Interface

    Public Interface __MdeObjektEigenschaft
    End Interface

    Public Interface MdeObjektEigenschaft
        Inherits _MdeObjektEigenschaft
        Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft
        ReadOnly Property Eigenschaft() As String
        ReadOnly Property Eigenschaften() As belteBex.MdeObjektEigenschaften
        ReadOnly Property Wert() As String
    End Interface

End Namespace
