' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildAbfBelege.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Five delegates; unlike the converters, there is no MessageBox event.
    ''' </summary>
    Public Delegate Sub __MdeBuildAbfBelege_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBuildAbfBelege_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBuildAbfBelege_MeterUpdateEventHandler()
    Public Delegate Sub __MdeBuildAbfBelege_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeBuildAbfBelege_StatusRemoveEventHandler()
    Public Interface _MdeBuildAbfBelege
    End Interface

    Public Interface __MdeBuildAbfBelege
    End Interface

    Public Interface __MdeBuildAbfBelege_Event
        Event MeterInit As __MdeBuildAbfBelege_MeterInitEventHandler
        Event MeterUpdate As __MdeBuildAbfBelege_MeterUpdateEventHandler
        Event MeterRemove As __MdeBuildAbfBelege_MeterRemoveEventHandler
        Event StatusInit As __MdeBuildAbfBelege_StatusInitEventHandler
        Event StatusRemove As __MdeBuildAbfBelege_StatusRemoveEventHandler
    End Interface

    ''' <summary>
    ''' Members are declared directly on the combined interface. They include every member of
    ''' MdeBuildBaseCore with identical signatures, yet neither interface inherits the other, so a
    ''' reference of one type cannot be used where the other is expected.
    ''' </summary>
    Public Interface MdeBuildAbfBelege
        Inherits _MdeBuildAbfBelege
        Inherits __MdeBuildAbfBelege_Event
        Property nBelegjahr() As Short
        ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property oMdeBelegHelper() As belteBex.MdeBelegHelper
        ''' <summary>
        ''' oBeleg is read-write and typed by OLAbfIBeleg90.AbfBeleg, which is not among the file's
        ''' Imports, so the name is fully qualified.
        ''' </summary>
        Property oBeleg() As OLAbfIBeleg90.AbfBeleg
        ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll
        Property bAutoVerarbeiten() As Boolean
        ReadOnly Property bMitPaletten() As Boolean
        Property bTrotzWarnungSpeichern() As Boolean
        ''' <summary>
        ''' The palette collections are typed As Object and need an explicit conversion under Option
        ''' Strict On.
        ''' </summary>
        ReadOnly Property oQuellPaletten() As Object
        ReadOnly Property oZielPaletten() As Object
        ReadOnly Property oPrintPaletten() As Object
        ''' <summary>
        ''' lReferenzBelId is a read-write Integer here and also in MdeBuildBase.
        ''' </summary>
        Property lReferenzBelId() As Integer
        ''' <summary>
        ''' Its parameter shape (Mandant, Short, MdeBeleg, ErrorCollection, Boolean) matches
        ''' bInitialize on MdeBuildEngine and MdeBuildInventur.
        ''' </summary>
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean
        Function bAddPosition(ByVal mdePos As belteBex.MdeBelegPosition, ByVal zusammenfassen As Boolean) As Boolean
        Function bSaveBeleg(ByVal silentValidation As Boolean, ByVal useOwnTransaction As Boolean) As Boolean
        Sub UpdateBelegStatus(ByVal istVerarbeitet As Boolean)
        ''' <summary>
        ''' Returns Boolean here, while MdeBuildBase.bInitBeleg with the same parameter returns
        ''' Object. A class implementing both interfaces needs two separate methods to satisfy them.
        ''' </summary>
        Function bInitBeleg(ByVal addIn As Object) As Boolean
        Function bMdeBelegVorbereiten() As Boolean
        Sub SaveErrors()
        ''' <summary>
        ''' Typed by abaIShared90.DruckModusBerichte, as on MdeBuildBaseCore and MdeBuildEngine.
        ''' </summary>
        ReadOnly Property lDruckmodusPaletten() As abaIShared90.DruckModusBerichte
        ReadOnly Property lPalettenDruckJobId() As Integer
    End Interface

End Namespace
