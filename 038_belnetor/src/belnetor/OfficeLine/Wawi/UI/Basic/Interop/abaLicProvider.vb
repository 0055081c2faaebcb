' Gives COM clients access to license editing. COM code creates the class by its ProgId.
' LicenseEdit unwraps the interop Mandant and ErrorCollection into their real objects and passes
' them, with the security-app constant, to LicenseProvider.LicenseEdit, which it calls through the
' type rather than through the stored instance.
Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Shared

Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' With ClassInterfaceType.None, COM sees only the interface named in ComDefaultInterface, and
    ''' the Guid is the registered class id, so changing it breaks existing registrations.
    ''' </summary>
    <ProgId("drareLia.ILicProvider")>
    <ComDefaultInterface(GetType(drareLia._ILicProvider))>
    <Guid("e434e94b-095f-443f-9c8c-a2c0e28e74c4")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaLicProvider
        Implements drareLia.ILicProvider

#Region " Fields und Properties "
        Private _realObject As UI.Basic.BusinessLogic.LicenseProvider

        Public Sub New(ByVal realObject As UI.Basic.BusinessLogic.LicenseProvider)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New UI.Basic.BusinessLogic.LicenseProvider
        End Sub
#End Region

#Region " Implementierte Interface-Methoden (Schnittstellendefinition drareLia.ILicProvider) "

        ''' <summary>Öffnet die Lizenzbearbeitung für die Sicherheitsstufe</summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="lSecurityApp">WuWi-Konstante</param>
        ''' <param name="oErrors">Fehlercollection</param>
        Public Sub LicenseEdit(ByVal oMan As OLSysIInterop90.Mandant, _
                               ByVal lSecurityApp As drareLia.SECURITY_APPS,
                               ByVal oErrors As OLSysIInterop90.ErrorCollection) _
            Implements drareLia.ILicProvider.LicenseEdit

            ' The CType casts need the interop Mandant and ErrorCollection classes themselves, so
            ' any other implementation of the COM interfaces throws InvalidCastException.
            Call UI.Basic.BusinessLogic.LicenseProvider.LicenseEdit(CType(oMan, Mandant).GetRealObject, _
                                                              lSecurityApp, _
                                                              CType(oErrors, ErrorCollection).GetRealObject)
        End Sub

#End Region

    End Class
End Namespace
