' Checks the add-in's license through abaLicense and caches the add-in object per Mandant.
' LicValid is the entry point: it looks for a cached add-in in the Mandant's ParameterBag under a
' key made of the "addIn" prefix and the app value, then gets a license from GetLicense. It
' validates that license, stores the add-in under the same key if none is there yet, and copies
' the license errors into an ApplicationStateInfo. LicenseEdit reuses GetLicense to open the
' license editor, and ResetSecurity disposes the cached object.
Option Strict Off
Option Explicit On

Imports belnetor.OfficeLine.Wawi.abaTools
Imports belnetor.OfficeLine.Wawi.LagerEngine
Imports Sagede.Shared

Module Security

	' globale Constanten für Surveillance
	Private Const _sec_semaphore_Prefix As String = "addIn"
	Private Const _sec_DEMO_DAYS As Short = 10
	Private Const _sec_VERSION_REVISION As Short = 2
	Private Const _sec_CLIENT As Boolean = True
	Private Const _sec_SUPPORTS_LIGHT As Boolean = False

    '''' <summary>
	'''' Rückgabe des Namens der Applikation für eine Security-Komponente
	'''' </summary>
	Private Const _security_APP_NAME_WIEDER_BELEGE As String = "wiederkehrende Belege"
	''' <summary>
	''' Only the one app value in the Select has a name; any other value gets an empty name, which
	''' is still passed to bInit.
	''' </summary>
	Private Function SecurityAppName(ByRef lSecurityApp As abaEnum.SECURITY_APPS) As String

 		Select Case lSecurityApp
  			Case abaEnum.SECURITY_APPS.SECURITY_APP_WIEDER_BELEGE : Return _security_APP_NAME_WIEDER_BELEGE
		End Select

		Return ""
	End Function

	''' <summary>
	''' The returned Boolean is the bValidate result, and errors is created here if the caller
	''' passes Nothing. License errors are added to errors on both the failure path and the success
	''' path.
	''' </summary>
	Public Function LicValid(ByRef man As Sagede.OfficeLine.Engine.Mandant, lSecurityApp As abaEnum.SECURITY_APPS, addin As Object, silentValidation As Boolean, ByRef errors As Sagede.OfficeLine.Shared.ApplicationStateInfo) As Boolean
		Dim lic As abaLicense
		Dim errs As New LicErrorCollection

		' The bag is created first so the key lookups below can run on a Mandant that has none.
		If man.ParameterBag Is Nothing Then man.ParameterBag = New Sagede.OfficeLine.Shared.ParameterBag

		' A cached add-in is used only when the caller passes none; an explicit addin always wins.
		If addin Is Nothing Then
			If man.ParameterBag.ExistParameter(_sec_semaphore_Prefix & lSecurityApp) Then
				addin = man.ParameterBag.ObjectValues(_sec_semaphore_Prefix & lSecurityApp)
			End If
		End If

		lic = GetLicense(man, lSecurityApp, addin, silentValidation, errs)
		If (errors Is Nothing) Then errors = New Sagede.OfficeLine.Shared.ApplicationStateInfo

		' GetLicense yields Nothing only when bInit fails in non-silent mode, after a message box
		' has already been shown.
		If (lic Is Nothing) Then
			ConvertLicError2ApplicationStateInfo(errs, errors)
			Return False
		End If
		LicValid = lic.bValidate(addin, silentValidation, errs)

		' The add-in is cached when the key is missing, or when it exists but holds Nothing. Later
		' calls with addin = Nothing then reuse this object.
		If Not man.ParameterBag.ExistParameter(_sec_semaphore_Prefix & lSecurityApp) Then
			man.ParameterBag.ObjectValues(_sec_semaphore_Prefix & lSecurityApp) = addin
		End If

		If man.ParameterBag.ObjectValues(_sec_semaphore_Prefix & lSecurityApp) Is Nothing Then
			man.ParameterBag.ObjectValues(_sec_semaphore_Prefix & lSecurityApp) = addin
		End If
		ConvertLicError2ApplicationStateInfo(errs, errors)
	End Function
	' ------------------------------------------------------------------------------------------------------------------
	' Lizenzverwaltung
	' ------------------------------------------------------------------------------------------------------------------

	Public Function GetLicense(ByRef man As Sagede.OfficeLine.Engine.Mandant, ByRef lSecurityApp As abaEnum.SECURITY_APPS, addin As Object, ByRef silentValidation As Boolean, ByRef errors As belnetor.OfficeLine.Wawi.abaTools.LicErrorCollection) As belnetor.OfficeLine.Wawi.abaTools.abaLicense
		Dim lic As New belnetor.OfficeLine.Wawi.abaTools.abaLicense
		Dim lversion As Version
		Dim errs As New LicErrorCollection

		If (errors Is Nothing) Then errors = New belnetor.OfficeLine.Wawi.abaTools.LicErrorCollection

		' The major and minor numbers come from the running assembly, and the revision, demo days
		' and flags come from the module constants.
		lversion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version

		' Exceptions from bInit or MsgBox are swallowed, and the license object is still returned.
		Try
            ' In silent mode a failed bInit does not stop the method: errs is filled, but the
            ' object is returned as if init had succeeded. The errs collected here are also never
            ' copied into the caller's errors.
            If Not lic.bInit(man, lSecurityApp, SecurityAppName(lSecurityApp), lversion.Major, lversion.Minor, _sec_VERSION_REVISION, _sec_DEMO_DAYS, _sec_CLIENT, _sec_SUPPORTS_LIGHT, String.Empty, errs) Then
                If silentValidation = False Then
                    MsgBox(errs.sDescription, MsgBoxStyle.Critical)
                    Return Nothing
                End If
            End If
        Catch ex As Exception

        End Try

        Return lic

	End Function

	' ------------------------------------------------------------------------------------------------------------------
	' Konfiguration
	' ------------------------------------------------------------------------------------------------------------------

	Public Sub LicenseEdit(ByRef man As Sagede.OfficeLine.Engine.Mandant, ByRef lSecurityApp As abaEnum.SECURITY_APPS, ByRef errors As Sagede.OfficeLine.Shared.ApplicationStateInfo)
		Dim lic As abaLicense
		Dim errs As New LicErrorCollection

		' Runs non-silently, so an init failure is shown to the user in a message box.
		lic = GetLicense(man, lSecurityApp, Nothing, False, errs)
		lic.Edit()

	End Sub

	' ------------------------------------------------------------------------------------------------------------------
	' Administratives
	' ------------------------------------------------------------------------------------------------------------------

	Public Sub ResetSecurity(ByRef man As Sagede.OfficeLine.Engine.Mandant, ByRef lSecurityApp As abaEnum.SECURITY_APPS)
		If man.ParameterBag Is Nothing Then Return

		' The cached object must implement IDisposable for this cast to work. The bag entry itself
		' is left in place.
		If man.ParameterBag.ExistParameter(_sec_semaphore_Prefix & lSecurityApp) Then
            CType(man.ParameterBag.ObjectValues(_sec_semaphore_Prefix & lSecurityApp), IDisposable).Dispose()
        End If
	End Sub


	''' <summary>
	''' Each LicErrorItem becomes one Error-severity item carrying its number, description and
	''' source. Because errors is ByVal, a new instance created here stays local, so callers must
	''' pass a real one.
	''' </summary>
	Private Sub ConvertLicError2ApplicationStateInfo(ByRef licerrors As LicErrorCollection, errors As Sagede.OfficeLine.Shared.ApplicationStateInfo)
		If (errors Is Nothing) Then errors = New Sagede.OfficeLine.Shared.ApplicationStateInfo
		If (licerrors Is Nothing) Then Return

		Dim lic As LicErrorItem

		' oItem is read zero-based up to nCount - 1; an empty collection adds nothing.
		For i As Integer = 0 To licerrors.nCount - 1
			lic = licerrors.oItem(i)
			errors.Add(New Sagede.OfficeLine.Shared.ApplicationStateInfoItem(lic.lNumber, lic.sDescription, lic.sSource, Sagede.OfficeLine.Shared.ApplicationStateSeverity.Error))
		Next
	End Sub

End Module
