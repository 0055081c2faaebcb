''' <summary>
''' the file clauses are flags indicating how a file finger print is build
''' </summary>
''' <remarks></remarks>
Enum VS_FF
    ''' <summary>
    ''' VS = Version Info : FF = name of flag ff_v = empty
    '''	ff_v = 0x0L
    ''' </summary>
    ''' <remarks></remarks>
    ff_v = 0
    ''' <summary>
    ''' ff_debug = file has debug information
    '''	ff_debug = 0x1L
    ''' </summary>
    ''' <remarks></remarks>
    ff_debug = 1
    ''' <summary>
    '''  ff_prerelease = file is a prerelease
    '''	ff_prerelease = 0x2L
    ''' </summary>
    ''' <remarks></remarks>
    ff_prerelease = 2
    ''' <summary>
    ''' ff_patched = file has been modified
    '''	ff_patched = 0x4L
    ''' </summary>
    ''' <remarks></remarks>
    ff_patched = 4
    ''' <summary>
    ''' ff_privatebuild = if a file has been repaired as a user demand this flag should be set
    '''	ff_privatebuild = 0x8L
    ''' </summary>
    ''' <remarks></remarks>
    ff_privatebuild = 8
    ''' <summary>
    '''  ff_infoinferred = file triggers an info if is has been loaded
    '''	ff_infoinferred = 0x10L
    ''' </summary>
    ''' <remarks></remarks>
    ff_infoinferred = 16
    ''' <summary>
    '''  ff_specialbuild = file is a special version
    '''	ff_specialbuild = 0x20L
    ''' </summary>
    ''' <remarks></remarks>
    ff_specialbuild = 32
End Enum
''' <summary>
''' the os clauses define which operating system is built for
''' </summary>
''' <remarks></remarks>
Enum VS_OS
    ''' <summary>
    ''' Unknown operating system
    ''' </summary>
    ''' <remarks></remarks>
    os_unknown = 0
    ''' <summary>
    ''' MS-DOS
    ''' </summary>
    ''' <remarks></remarks>
    os_dos = 65536
    ''' <summary>
    '''  micorsoft windows NT
    ''' </summary>
    ''' <remarks></remarks>
    os_winnt = 262144
    ''' <summary>
    ''' Microsoft windows 3.x
    ''' </summary>
    ''' <remarks></remarks>
    os_win16 = 1
    ''' <summary>
    ''' Microsoft windows PM-16
    ''' </summary>
    ''' <remarks></remarks>
    os_pm16 = 2
    ''' <summary>
    '''  Microsoft windows PM-32
    ''' </summary>
    ''' <remarks></remarks>
    os_pm32 = 3
    ''' <summary>
    ''' Microsoft windows 32-bit
    ''' </summary>
    ''' <remarks></remarks>
    os_win32 = 4
    ''' <summary>
    ''' DOS based windows-16
    ''' </summary>
    ''' <remarks></remarks>
    os_dos_win16 = 65537
    ''' <summary>
    ''' DOS based windows-32
    ''' </summary>
    ''' <remarks></remarks>
    os_dos_win32 = 65540
    ''' <summary>
    ''' NT based windows-16
    ''' </summary>
    ''' <remarks></remarks>
    os_nt_win16 = 262145
    ''' <summary>
    ''' NT based windows-32
    ''' </summary>
    ''' <remarks></remarks>
    os_nt_win32 = 262148
    ''' <summary>
    ''' (PM-16 based) windows-32
    ''' </summary>
    ''' <remarks></remarks>
    os_pm16_win32 = 3
End Enum
