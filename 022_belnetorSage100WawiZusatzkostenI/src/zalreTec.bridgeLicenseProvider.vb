' Exposes the Zusatzkosten licence checks to COM. Each member unwraps the COM Mandant, and the
' ErrorCollection where there is one, via DirectCast and GetRealObject. It then forwards to the
' same-named member of Helper.LicenseProvider, except LicenseValid, which forwards to LicValid.
' The three HatLizenz checks take no error collection, so their Boolean is the whole outcome.
' GetSecurityAppName needs no Mandant at all and works on the enum value alone.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' Registered clients reach this class through ProgId zalreTec.LicProvider and its Guid. Its COM
''' default interface is _LicProvider.
''' </summary>
<ProgId("zalreTec.LicProvider"), ClassInterface(ClassInterfaceType.None), Guid("59c3450f-fbda-492e-9bff-cb0e81aad028"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._LicProvider))> _
Public Class LicenseProvider
    Implements zalreTec.LicProvider

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Helper.LicenseProvider

    ''' <summary>
    ''' Leaves _realObject Nothing. The members below still work because they call
    ''' Helper.LicenseProvider by type rather than through the field.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Helper.LicenseProvider)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Helper.LicenseProvider
        Return _realObject
    End Function

    ''' <summary>
    ''' As a Sub it returns no result. The only channel back shown here is the unwrapped oErrors
    ''' object handed to the helper.
    ''' </summary>
    Public Sub LicenseEdit(ByVal oMan As OLSysIInterop90.Mandant, ByVal lSecurityApp As zalreTec.SECURITY_APPS, ByVal oErrors As OLSysIInterop90.ErrorCollection) Implements zalreTec.LicProvider.LicenseEdit
        Helper.LicenseProvider.LicenseEdit(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lSecurityApp, DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Sub

    ''' <summary>
    ''' The COM name LicenseValid maps to the helper's LicValid. bSilentValidation and lSecurityApp
    ''' are forwarded without conversion.
    ''' </summary>
    Public Function LicenseValid(ByVal oMan As OLSysIInterop90.Mandant, ByVal lSecurityApp As zalreTec.SECURITY_APPS, ByVal bSilentValidation As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements zalreTec.LicProvider.LicenseValid
        Return Helper.LicenseProvider.LicValid(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lSecurityApp, bSilentValidation, DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    ''' <summary>
    ''' Unlike LicenseValid, these checks take no ErrorCollection, so a caller gets only True or
    ''' False.
    ''' </summary>
    Public Function HatLizenzZusatzkostenMitPreiskalkulation(oMan As OLSysIInterop90.Mandant, bSilentValidation As Boolean) As Boolean Implements LicProvider.HatLizenzZusatzkostenMitPreiskalkulation
        Return Helper.LicenseProvider.HatLizenzZusatzkostenMitPreiskalkulation(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, bSilentValidation)
    End Function

    Public Function HatLizenzZusatzkostenMitBelegzuordnung(oMan As OLSysIInterop90.Mandant, bSilentValidation As Boolean) As Boolean Implements LicProvider.HatLizenzZusatzkostenMitBelegzuordnung
        Return Helper.LicenseProvider.HatLizenzZusatzkostenMitBelegzuordnung(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, bSilentValidation)
    End Function

    Public Function HatLizenzChargenkosten(oMan As OLSysIInterop90.Mandant, bSilentValidation As Boolean) As Boolean Implements LicProvider.HatLizenzChargenkosten
        Return Helper.LicenseProvider.HatLizenzChargenkosten(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, bSilentValidation)
    End Function

    Public Function GetSecurityAppName(lSecurityApp As zalreTec.SECURITY_APPS) As String Implements LicProvider.GetSecurityAppName
        Return Helper.LicenseProvider.GetSecurityAppName(lSecurityApp)
    End Function

End Class
