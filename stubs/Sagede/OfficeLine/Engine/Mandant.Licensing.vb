' Stand-in for the ERP host SDK's licence administration of a company (Sagede.OfficeLine.Engine.Mandant):
' this stand-in holds no licences and takes none.
Imports Sagede.OfficeLine.Shared

Namespace Sagede.OfficeLine.Engine

    Partial Public Class Mandant

        ''' <summary>The host's licence dialog for an application. Refuses: no licence can be entered here.</summary>
        Public Function EditLicense(application As String, errors As ApplicationStateInfo) As Boolean
            errors.AppendError(1, application & ": not licensed, the licence administration is not available")
            Return False
        End Function

    End Class

End Namespace
