' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegArtHelper.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeBelegArtHelper
        Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal mdeBelegArt As belteBex.MdeBelegart)
        ReadOnly Property nLagerbuchungWirkung() As Integer
    End Interface

    Public Interface __MdeBelegArtHelper
    End Interface

    Public Interface MdeBelegArtHelper
        Inherits _MdeBelegArtHelper
    End Interface

End Namespace
