' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildBase.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeBuildBase
    End Interface

    Public Interface __MdeBuildBase
    End Interface

    Public Interface MdeBuildBase
        Inherits _MdeBuildBase
        Property lReferenzBelId() As Integer
        Function bInitBeleg(ByVal addIn As Object) As Object
        ReadOnly Property lPalettenDruckJobId() As Integer
    End Interface

End Namespace
