Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

''' <summary>
''' The licence of one add-in application for a company. The host holds the licences: bValidate and
''' Edit ask it, and what it refuses is reported in the error collection.
''' </summary>
Public Class abaLicense

	Public Const LIC_ERROR_NOT_LICENSED As Integer = 25000
	Public Const LIC_ERROR_NOT_INITIALIZED As Integer = 25001

	Private _mandant As Mandant
	Private _appName As String
	Private _version As String

	''' <summary>Binds the licence to the company and the application (number, name, version).</summary>
	Public Function bInit(man As Mandant, app As Integer, appName As String, major As Integer, minor As Integer, revision As Integer,
	                      demoDays As Integer, client As Boolean, light As Boolean, key As String, errors As LicErrorCollection) As Boolean
		If man Is Nothing Then
			errors.Add(New LicErrorItem(LIC_ERROR_NOT_INITIALIZED, "Lizenzprüfung ohne Mandant nicht möglich.", "abaLicense"))
			Return False
		End If
		_mandant = man
		_appName = appName
		_version = String.Format("{0}.{1}.{2}", major, minor, revision)
		Return True
	End Function

	''' <summary>True when the host holds a valid licence of the application.</summary>
	Public Function bValidate(addin As Object, silent As Boolean, errors As LicErrorCollection) As Boolean
		If _mandant Is Nothing Then
			errors.Add(New LicErrorItem(LIC_ERROR_NOT_INITIALIZED, "Die Lizenz wurde nicht initialisiert.", "abaLicense"))
			Return False
		End If
		If _mandant.IsLicensed(_appName) Then Return True
		errors.Add(New LicErrorItem(LIC_ERROR_NOT_LICENSED, String.Format("Für die Anwendung '{0}' ({1}) liegt keine gültige Lizenz vor.", _appName, _version), "abaLicense"))
		Return False
	End Function

	''' <summary>Opens the host's licence administration for the application.</summary>
	Public Sub Edit()
		If _mandant Is Nothing Then Throw New InvalidOperationException("Die Lizenz wurde nicht initialisiert.")
		Dim hostErrors As New ApplicationStateInfo
		If Not _mandant.EditLicense(_appName, hostErrors) Then Throw New OfficeLineException(LIC_ERROR_NOT_LICENSED, hostErrors.GetDescriptionSummary)
	End Sub

End Class
