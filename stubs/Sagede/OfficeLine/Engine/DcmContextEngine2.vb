' Stand-in for the ERP host SDK's hook context of the screen data layer
' (Sagede.OfficeLine.Engine.DcmContextEngine2): a hook context like DcmContextEngine.
Namespace Sagede.OfficeLine.Engine

    Public Class DcmContextEngine2
        Inherits DcmContextEngine
    End Class

End Namespace
