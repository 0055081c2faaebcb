' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegConverterVersandVK.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    ''' <summary>
    ''' Handler signatures for this converter; MeterInit passes a String and an Integer count,
    ''' StatusInit a String, and the other four pass nothing. They are distinct types from the Abf
    ''' and Pps delegates despite identical shapes.
    ''' </summary>
    Public Delegate Sub __MdeBelegConverterVersandVK_MessageBoxEventHandler()
    Public Delegate Sub __MdeBelegConverterVersandVK_MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub __MdeBelegConverterVersandVK_MeterRemoveEventHandler()
    Public Delegate Sub __MdeBelegConverterVersandVK_MeterUpdateEventHandler()
    Public Delegate Sub __MdeBelegConverterVersandVK_StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub __MdeBelegConverterVersandVK_StatusRemoveEventHandler()
    ''' <summary>
    ''' The members match the Abf converter's except that oFilter is absent and Dispose is added.
    ''' The extra whitespace inside bBelegFreigabeAbf's parameter list does not change its
    ''' signature.
    ''' </summary>
    Public Interface _MdeBelegConverterVersandVK
        Property nBelegjahr() As Short
        ReadOnly Property oMdeBelegArt() As belteBex.MdeBelegart
        ReadOnly Property lErfassungsart() As OLAbfITool90.AbfErfassungsart
        ReadOnly Property lModeAutoFreigabe() As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES
        ReadOnly Property bSuppressMessages() As Boolean
        ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll
        Property oErrors() As OLSysIInterop90.ErrorCollection
        Property oMdeBeleg() As belteBex.MdeBeleg
        Property sTimestampText() As String
        Property bTimestampsEnabled() As Boolean
        Property lTimestampLocation() As belteBex.MDE_TIMESTAMP_LOCATIONS
        Property sTimestampFilename() As String
        Property sTimestampDir() As String
        ReadOnly Property oPrintAbfBelege() As belteBex.AbfBelege
        ReadOnly Property oPrintMdeBelege() As belteBex.MdeBelege
        ''' <summary>
        ''' Same parameter list as bInitialize on the Abf and Pps converters, including the
        ''' AbfMessage and ErrorCollection arguments.
        ''' </summary>
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal belegjahr As Short, ByVal mdeBelegart As String, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, ByVal lModeAutoFreigabe As belteBex.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES, ByVal suppressMessages As Boolean, ByVal oMsg As OLAbfIBasic90.AbfMessage, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function bSetMdeBelegart(ByVal mdeBelegart As String) As Boolean
        ''' <summary>
        ''' Dispose is a plain Sub with no IDisposable inheritance, so Using cannot wrap a variable
        ''' of this type. Callers must invoke it themselves, including on error paths.
        ''' </summary>
        Sub Dispose()
        ''' <summary>
        ''' Its signature equals the Abf converter's bBelegFreigabeAbf, but the two belong to
        ''' unrelated interfaces. A caller holding one type cannot invoke the other's method without
        ''' a separate reference.
        ''' </summary>
        Function bBelegFreigabeAbf(ByVal sBelIdList As String, ByVal lPosMode As belteBex.MDE_BELEGFREIGABE_POS_MODES, ByVal sPosIdList As String,                                      ByVal bAllBelege As Boolean, ByVal sMachineID4Beleg As String) As Boolean
        ''' <summary>
        ''' referenzBelId is a 32-bit Integer, the same width as lReferenzBelId on
        ''' MdeBuildAbfBelege.
        ''' </summary>
        Function bBelegFreigabeAbfDelete(ByVal referenzBelId As Integer) As Boolean
    End Interface

    ''' <summary>
    ''' Declares no members.
    ''' </summary>
    Public Interface __MdeBelegConverterVersandVK
    End Interface

    ''' <summary>
    ''' The same six events as the other converters, each typed by a delegate from this file.
    ''' </summary>
    Public Interface __MdeBelegConverterVersandVK_Event
        Event MessageBox As __MdeBelegConverterVersandVK_MessageBoxEventHandler
        Event MeterInit As __MdeBelegConverterVersandVK_MeterInitEventHandler
        Event MeterRemove As __MdeBelegConverterVersandVK_MeterRemoveEventHandler
        Event MeterUpdate As __MdeBelegConverterVersandVK_MeterUpdateEventHandler
        Event StatusInit As __MdeBelegConverterVersandVK_StatusInitEventHandler
        Event StatusRemove As __MdeBelegConverterVersandVK_StatusRemoveEventHandler
    End Interface

    ''' <summary>
    ''' The combined interface a caller declares WithEvents to reach both the members and the
    ''' events.
    ''' </summary>
    Public Interface MdeBelegConverterVersandVK
        Inherits _MdeBelegConverterVersandVK
        Inherits __MdeBelegConverterVersandVK_Event
    End Interface

End Namespace
