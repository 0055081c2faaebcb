' Stand-in for the ERP host SDK's base of customizing-hook contexts
' (Sagede.OfficeLine.Engine.DcmContextEngine): the hook list, the company and a bag of named values.
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Shared.Customizing

Namespace Sagede.OfficeLine.Engine

    Public Class DcmContextEngine
        Implements IDcmContext

        ''' <summary>Set by Mandant.ExecuteDCM.</summary>
        Public Property ListId As DcmDefinitionManager.DcmListId Implements IDcmContext.ListId
        Public Property Listname As String Implements IDcmContext.Listname
        Public Property Mandant As Mandant
        Public Property ParameterBag As New ParameterBag

    End Class

End Namespace
