Imports System 'for the convert class
Imports System.IO
Imports System.Runtime.InteropServices


''' <summary>
''' ''' handel with version information and description of unkown files
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Holds version and descriptive data of a file. All values are read-only and come only from the
''' private fields. ToString gives the file name alone.
''' </summary>
Public Class COMFileInfo
    ''' <summary>
    ''' lplpBuffer receives a pointer into pBlock, not a copy, so pBlock must stay allocated while
    ''' the result is read. puLen counts characters for string values and bytes otherwise. The call
    ''' returns False when the requested value is absent.
    ''' </summary>
    Declare Auto Function VerQueryValue Lib "version.dll" (ByVal pBlock As IntPtr, ByVal lpSubBlock As String, ByRef lplpBuffer As IntPtr, ByRef puLen As Int32) As Boolean
    Private sFile As String
    Private sVersion As String
    Private sBaseAdd As String
    Private sGUID As String
    Private sGblVersion As String
    Private sFlags As String
    Private sBuildFor As String
    Private sDescription As String
    Private sCompany As String
    ''' <summary>
    ''' Date fields hold Date.MinValue (1/1/0001) until set.
    ''' </summary>
    Private dtLastChange As Date
    Private dtBuild As Date

    ''' <summary>
    ''' Reads the version resource, the PE header (image base, link time) and the type library that
    ''' HKCR\TypeLib registers for this file.
    ''' </summary>
    Public Sub New(ByVal sFileName As String)
        sFile = My.Computer.FileSystem.GetFileInfo(sFileName).FullName
        dtLastChange = IO.File.GetLastWriteTime(sFile)

        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(sFile)
        sVersion = fvi.FileVersion
        sDescription = fvi.FileDescription
        sCompany = fvi.CompanyName

        Dim abFile() As Byte = IO.File.ReadAllBytes(sFile)
        Dim iPE As Integer = BitConverter.ToInt32(abFile, &H3C)
        dtBuild = New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(BitConverter.ToUInt32(abFile, iPE + 8)).ToLocalTime
        ' The optional header starts 24 bytes after "PE"; its magic tells PE32 (&H10B) from PE32+.
        If BitConverter.ToUInt16(abFile, iPE + 24) = &H20B Then
            sBaseAdd = "0x" & BitConverter.ToUInt64(abFile, iPE + 48).ToString("X16")
        Else
            sBaseAdd = "0x" & BitConverter.ToUInt32(abFile, iPE + 52).ToString("X8")
        End If

        ' VS_FIXEDFILEINFO starts with the signature &HFEEF04BD; flags mask, flags and OS follow at +24, +28, +32.
        For i As Integer = 0 To abFile.Length - 36 Step 4
            If BitConverter.ToUInt32(abFile, i) = &HFEEF04BDUI Then
                sFlags = CType(BitConverter.ToInt32(abFile, i + 28) And BitConverter.ToInt32(abFile, i + 24), VS_FF).ToString
                sBuildFor = CType(BitConverter.ToInt32(abFile, i + 32), VS_OS).ToString
                Exit For
            End If
        Next

        Dim rkTypeLib As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("TypeLib")
        If rkTypeLib Is Nothing Then Exit Sub
        For Each sTlbGuid As String In rkTypeLib.GetSubKeyNames
            For Each sTlbVersion As String In rkTypeLib.OpenSubKey(sTlbGuid).GetSubKeyNames
                For Each sPlatform As String In New String() {"0\win32", "0\win64"}
                    Dim rkPath As Microsoft.Win32.RegistryKey = rkTypeLib.OpenSubKey(sTlbGuid & "\" & sTlbVersion & "\" & sPlatform)
                    If rkPath IsNot Nothing AndAlso String.Compare(CStr(rkPath.GetValue("")), sFile, True) = 0 Then
                        sGUID = sTlbGuid
                        sGblVersion = sTlbVersion
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property File As String
        Get
            Return sFile


        End Get
    End Property

    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Version As String
        Get
            Return sVersion
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BaseAdd As String
        Get
            Return sBaseAdd
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GUID As String
        Get
            Return sGUID
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GblVersion As String
        Get
            Return sGblVersion
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Flags As String
        Get
            Return sFlags
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BuildFor As String
        Get
            Return sBuildFor
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Description As String
        Get
            Return sDescription
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Company As String
        Get
            Return sCompany
        End Get

    End Property
    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LastChange As Date
        Get
            Return dtLastChange
        End Get

    End Property

    ''' <summary>
    ''' File-Attribut
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Build As Date
        Get
            Return dtBuild
        End Get

    End Property
    ''' <summary>
    ''' file as string
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' Returns Nothing when sFile was never set.
        Return sFile
    End Function
End Class
