' A COM-visible wrapper that gives COM callers fixed resource-type codes and account-kind
' identifiers under the ProgId belteBex.MdeEnum. The PPS_RESS_TYP_ properties return string
' literals and do not touch the wrapped instance. The MDE_KONTOART_ properties pass through to
' shared members of the wrapped .NET type. Two of them take a COM Mandant, unwrap it to its inner
' object and pass that on. The wrapped instance is reachable only through GetRealObject.
Imports Sagede.OfficeLine.Interop90

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("c0b393f7-5e1c-4e5d-9df7-737f8a2b5bf9")> _
<System.Runtime.InteropServices.ProgId("belteBex.MdeEnum")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeEnum))> _
Public Class MdeEnum
    Implements belteBex.MdeEnum

#Region "Ctor"
    ''' <summary>
    ''' Only GetRealObject reads this field, because every property below uses a literal or a shared
    ''' member of the wrapped type.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeEnum

    ''' <summary>
    ''' COM clients create the object through this public parameterless constructor, which gives the
    ''' wrapper a fresh inner instance.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeEnum
    End Sub
    ''' <summary>
    ''' Stores the given instance as it is; a Nothing argument is kept, and GetRealObject then
    ''' returns Nothing.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeEnum)
        _realObject = realObject
    End Sub
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeEnum
        Return _realObject
    End Function
#End Region

    Public ReadOnly Property PPS_RESS_TYP_AG() As String
        Get
            Return "AG"
        End Get
    End Property

    ''' <summary>
    ''' Returns "AP", the same value as PPS_RESS_TYP_AP, so a caller cannot tell the two apart by
    ''' value.
    ''' </summary>
    Public ReadOnly Property PPS_RESS_TYP_AG_AP() As String
        Get
            Return "AP"
        End Get
    End Property

    ''' <summary>
    ''' Returns "HR", the same value as PPS_RESS_TYP_HR.
    ''' </summary>
    Public ReadOnly Property PPS_RESS_TYP_AG_HR() As String
        Get
            Return "HR"
        End Get
    End Property

    Public ReadOnly Property PPS_RESS_TYP_AP() As String
        Get
            Return "AP"
        End Get
    End Property

    ''' <summary>
    ''' The code returned is "MA", not a value built from the AR in the property name.
    ''' </summary>
    Public ReadOnly Property PPS_RESS_TYP_AR() As String
        Get
            Return "MA"
        End Get
    End Property

    Public ReadOnly Property PPS_RESS_TYP_BG() As String
        Get
            Return "BG"
        End Get
    End Property


    Public ReadOnly Property PPS_RESS_TYP_FF() As String
        Get
            Return "FF"
        End Get
    End Property

    Public ReadOnly Property PPS_RESS_TYP_HR() As String
        Get
            Return "HR"
        End Get
    End Property

    ''' <summary>
    ''' Every read throws OfficeLineException, so a COM client that reads all properties in turn
    ''' stops here.
    ''' </summary>
    Public ReadOnly Property PPS_RESS_TYP_PP() As String
        Get
            Throw New Sagede.OfficeLine.Shared.OfficeLineException("PPS-Rueckmeldungstyp 'PP' wird nicht mehr unterstützt!")
        End Get
    End Property

    Public ReadOnly Property PPS_RESS_TYP_VS() As String
        Get
            Return "VS"
        End Get
    End Property

    Public ReadOnly Property PPS_RESS_TYP_WZ() As String
        Get
            Return "WZ"
        End Get
    End Property

    ''' <summary>
    ''' The argument must be this layer's Mandant class, or DirectCast throws InvalidCastException.
    ''' If it is Nothing, the GetRealObject call throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property MDE_KONTOART_IDENT_KREDITOR_OL(ByVal man As OLSysIInterop90.Mandant) As Object
        Get
            Return belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KONTOART_IDENT_KREDITOR_OL(DirectCast(man, Mandant).GetRealObject)
        End Get
    End Property

    Public ReadOnly Property MDE_KONTOART_IDENT_DEBITOR_OL(ByVal man As OLSysIInterop90.Mandant) As Object
        Get
            Return belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KONTOART_IDENT_DEBITOR_OL(DirectCast(man, Mandant).GetRealObject)
        End Get
    End Property

    ''' <summary>
    ''' Needs no Mandant and returns the shared value of the wrapped type as Object.
    ''' </summary>
    Public ReadOnly Property MDE_KONTOART_IDENT_KREDITOR_MDE() As Object
        Get
            Return belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KONTOART_IDENT_KREDITOR_MDE
        End Get
    End Property

    Public ReadOnly Property MDE_KONTOART_IDENT_DEBITOR_MDE() As Object
        Get
            Return belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KONTOART_IDENT_DEBITOR_MDE
        End Get
    End Property

End Class
