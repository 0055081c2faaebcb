''' <summary>
''' Holds the program's fixed strings: registry paths for COM class, type-library and interface
''' lookups, the key names and captions of the shell context-menu verbs, and the command-line
''' suffixes written into those verbs.
''' </summary>
Module basConst

    Private MODULNAME As String = "basConst"

    Public Const APPLICATION_NAME As String = "COM-Server deregistrieren"

    ' Registry Hive Konstanten
    Public Const CLSID32 As String = "CLSID"
    ''' <summary>
    ''' On 64-bit Windows, 32-bit class registrations are redirected under WOW6432Node.
    ''' </summary>
    Public Const CLSID64 As String = "WOW6432NODE\CLSID"
    Public Const TYPELIB As String = "TypeLib"
    Public Const INTERFACES As String = "Interface"
    Public Const OL_FOLDER As String = "SOFTWARE\SAGE\Office Line"
    Public Const DEFAULT_OCX_STANDARD_REFERENCE As String = "ocxfile"
    Public Const DEFAULT_DLL_STANDARD_REFERENCE As String = "dllfile"

    ' Registry File Konstanten
    Public Const KEYNAME_COMSERVER_INFO As String = "infoCOMServer"
    Public Const KEYNAME_COMSERVER_REGISTER As String = "regCOMServer"
    Public Const KEYNAME_COMSERVER_UNREGISTER As String = "unregCOMServer"

    Public Const DESCRIPTION_COMSERVER_INFO As String = "Dateiinformationen"
    Public Const DESCRIPTION_COMSERVER_REGISTER As String = "COM-Server registrieren"
    Public Const DESCRIPTION_COMSERVER_UNREGISTER As String = "COM-Server deregistrieren"

    ''' <summary>
    ''' Explorer replaces %1 with the clicked file, giving "/k", option, path as arguments 0, 1 and
    ''' 2, the layout Startup and StartupNextInstance expect.
    ''' </summary>
    Public Const COMMAND_INFO As String = " /k /i ""%1"""
    Public Const COMMAND_REGISTER As String = " /k /r ""%1"""
    Public Const COMMAND_REGISTER_WITH_REGSVR32 As String = "/regsvr32.exe ""%1"""
    Public Const COMMAND_UNREGISTER As String = " /k /u ""%1"""
    Public Const COMMAND_UNREGISTER_WITH_REGSVR32 As String = "/regsvr32.exe /u ""%1"""

    ' Registry  Konstanten
    Public Const REGISTRY_APP_COMPANY As String = "belnetor GmbH"
    Public Const REGISTRY_APP_PRODUCT As String = "COM-Server"
    ''' <summary>
    ''' Joined at compile time into a two-level subkey path.
    ''' </summary>
    Public Const REGISTRY_APP_KEY As String = REGISTRY_APP_COMPANY & "\" & REGISTRY_APP_PRODUCT
    Public Const REGISTRY_APP_PATH As String = "sPath"
    Public Const REGISTRY_APP_USERNAME As String = "sUser"

End Module
