Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

    ''' <summary>The import programs' licences, administered by the host. There is no way around them.</summary>
    Public Class LicenseProvider

        Public Shared Function GetSecurityAppName(app As SecurityApp) As String
            Select Case app
                Case SecurityApp.UiAbsatz : Return "Import Absatzplanung"
                Case Else : Return "Import Adressen"
            End Select
        End Function

        ''' <summary>Opens the host's licence administration for the program.</summary>
        Public Shared Sub LicenseEdit(man As Mandant, app As SecurityApp, errors As ApplicationStateInfo)
            man.EditLicense(GetSecurityAppName(app), errors)
        End Sub

    End Class

End Namespace
