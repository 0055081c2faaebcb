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
