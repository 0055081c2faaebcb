' Licence checks of the MDE engine: the host's licence administration decides (the stand-in refuses).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Public NotInheritable Class LicenseProvider

        Public Shared Function GetSecurityAppName(app As MdeEnum.SECURITY_APPS) As String
            Select Case app
                ' Every value other than the pallet one maps to "MDE", so an unlisted value falls
                ' back to the base licence name.
                Case MdeEnum.SECURITY_APPS.SECURITY_APP_PALETTEN : Return "MDE Palettenverwaltung"
                Case Else : Return "MDE"
            End Select
        End Function

        ''' <summary>
        ''' addIn and silent do not affect the result; only the mapped name and errors reach
        ''' Mandant.IsLicensed.
        ''' </summary>
        Public Shared Function ValidateLicense(man As Mandant, app As MdeEnum.SECURITY_APPS, addIn As Object, silent As Boolean, errors As ApplicationStateInfo) As Boolean
            Return man.IsLicensed(GetSecurityAppName(app), errors)
        End Function

        ''' <summary>
        ''' Uses the same name mapping as ValidateLicense, so checking and editing address one
        ''' licence entry.
        ''' </summary>
        Public Shared Sub LicenseEdit(man As Mandant, app As MdeEnum.SECURITY_APPS, errors As ApplicationStateInfo)
            man.EditLicense(GetSecurityAppName(app), errors)
        End Sub

    End Class

End Namespace
