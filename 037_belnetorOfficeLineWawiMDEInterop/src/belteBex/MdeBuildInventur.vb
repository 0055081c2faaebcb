' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBuildInventur.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Five delegates matching MdeBuildAbfBelege's event shapes, but as separate types.
    ''' </summary>
    Public Delegate Sub __MdeBuildInventur_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBuildInventur_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBuildInventur_MeterUpdateEventHandler()
    Public Delegate Sub __MdeBuildInventur_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeBuildInventur_StatusRemoveEventHandler()
    ''' <summary>
    ''' Only five members; the interface has no Execute, SaveErrors or palette properties.
    ''' </summary>
    Public Interface _MdeBuildInventur
        Property nBelegjahr() As Short
        ''' <summary>
        ''' Mandant is unqualified here and resolves through the file's Imports. The other
        ''' parameters match the bInitialize shape used by MdeBuildAbfBelege.
        ''' </summary>
        Function bInitialize(ByVal man As Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean
        ''' <summary>
        ''' oErrors is read-only here; the collection is supplied only as the Errors argument of
        ''' bInitialize.
        ''' </summary>
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property bAutoVerarbeiten() As Boolean
        ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll
    End Interface

    Public Interface __MdeBuildInventur
    End Interface

    ''' <summary>
    ''' Events are typed by this file's delegates; MeterInit passes a String and an Integer count.
    ''' </summary>
    Public Interface __MdeBuildInventur_Event
        Event MeterInit As __MdeBuildInventur_MeterInitEventHandler
        Event MeterUpdate As __MdeBuildInventur_MeterUpdateEventHandler
        Event MeterRemove As __MdeBuildInventur_MeterRemoveEventHandler
        Event StatusInit As __MdeBuildInventur_StatusInitEventHandler
        Event StatusRemove As __MdeBuildInventur_StatusRemoveEventHandler
    End Interface

    ''' <summary>
    ''' Combines the members and events into one type for use with WithEvents.
    ''' </summary>
    Public Interface MdeBuildInventur
        Inherits _MdeBuildInventur
        Inherits __MdeBuildInventur_Event
    End Interface

End Namespace
