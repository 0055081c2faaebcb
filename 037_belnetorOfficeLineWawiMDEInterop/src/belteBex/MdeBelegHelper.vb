' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegHelper.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Only three meter delegates exist here; this helper raises no MessageBox or Status events.
    ''' </summary>
    Public Delegate Sub __MdeBelegHelper_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBelegHelper_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBelegHelper_MeterUpdateEventHandler()
    ''' <summary>
    ''' Empty; every member of the helper is declared directly on MdeBelegHelper instead.
    ''' </summary>
    Public Interface _MdeBelegHelper
    End Interface

    Public Interface __MdeBelegHelper
    End Interface

    Public Interface __MdeBelegHelper_Event
        Event MeterInit As __MdeBelegHelper_MeterInitEventHandler
        Event MeterUpdate As __MdeBelegHelper_MeterUpdateEventHandler
        Event MeterRemove As __MdeBelegHelper_MeterRemoveEventHandler
    End Interface

    ''' <summary>
    ''' Unlike the converters, the properties and methods sit on the combined interface itself, next
    ''' to the inherited events.
    ''' </summary>
    Public Interface MdeBelegHelper
        Inherits _MdeBelegHelper
        Inherits __MdeBelegHelper_Event
        ''' <summary>
        ''' Initialize is a Sub, so unlike the converters' bInitialize it returns no Boolean.
        ''' bSilentMode is passed here and is also a read-write property further down.
        ''' </summary>
        Sub Initialize(mandant As OLSysIInterop90.Mandant, mdeBeleg As belteBex.MdeBeleg, bSilentMode As Boolean)
        ReadOnly Property oRealMdeBeleg As belteBex.MdeBeleg
        ReadOnly Property oVorbereiteterMdeBeleg As belteBex.MdeBeleg
        ''' <summary>
        ''' These collection properties are typed As Object; under Option Strict On, using their
        ''' members needs an explicit conversion or late binding.
        ''' </summary>
        ReadOnly Property oKomBelege As Object
        ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection
        ReadOnly Property oPaletten As Object
        ReadOnly Property oQuellPaletten As Object
        ReadOnly Property oZielPaletten As Object
        ReadOnly Property oPrintPaletten As Object
        Sub gPrepareMdeBeleg()
        ''' <summary>
        ''' Takes the MdeBeleg as an argument rather than reading one from the helper, so positions
        ''' can be looked up on any document passed in.
        ''' </summary>
        Function oGetMdePositionenByReferenz(mdeBeleg As belteBex.MdeBeleg,                 referenzTyp As String,                 referenzBelId As Integer) As belteBex.MdePositionen
        Property bSilentMode As Boolean
    End Interface

End Namespace
