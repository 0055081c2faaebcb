' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildBaseCore.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeBuildBaseCore
    End Interface

    Public Interface __MdeBuildBaseCore
    End Interface

    ''' <summary>
    ''' Every member here also appears with the same signature on MdeBuildAbfBelege. There is no
    ''' inheritance link between them, so a caller cannot treat one as the other.
    ''' </summary>
    Public Interface MdeBuildBaseCore
        Inherits _MdeBuildBaseCore
        Property nBelegjahr() As Short
        ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property bAutoVerarbeiten() As Boolean
        ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll
        ''' <summary>
        ''' bMitPaletten is read-only.
        ''' </summary>
        ReadOnly Property bMitPaletten() As Boolean
        ReadOnly Property oQuellPaletten() As Object
        ReadOnly Property oZielPaletten() As Object
        ReadOnly Property oPrintPaletten() As Object
        ''' <summary>
        ''' SaveErrors takes no arguments and returns nothing.
        ''' </summary>
        Sub SaveErrors()
        ReadOnly Property lDruckmodusPaletten() As abaIShared90.DruckModusBerichte
    End Interface

End Namespace
