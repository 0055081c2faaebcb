Imports Sagede.OfficeLine.Shared
Imports belnetor.Sage100.Wawi.Konditionen.Entities

Namespace belnetor.Sage100.Wawi.Konditionen

    ''' <summary>Creates condition managers from the host's COM objects. The document's manager needs the licence.</summary>
    Public Class KonditionenManagerAccess

        Private Const Lizenzname As String = "Konditionen"

        ''' <summary>Nothing when the host refuses the licence; not silent, the refusal goes to the document's errors.</summary>
        Public Shared Function Create(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, silence As Boolean) As KonditionenManager
            Dim man = DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
            Dim beleg = DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject()
            If Not man.IsLicensed(Lizenzname, If(silence, Nothing, beleg.Errors)) Then Return Nothing
            Return New KonditionenManager(man, beleg, Nothing, Nothing)
        End Function

        Public Shared Function Create(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition, konditionen As KonditionenAbfItem) As KonditionenManager
            Dim pos = DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject()
            Return New KonditionenManager(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject(), pos.Parent, pos, konditionen)
        End Function

        ''' <summary>The host's licence dialog for the conditions.</summary>
        Public Shared Sub ShowLicense(man As Sagede.OfficeLine.Engine.Mandant, errors As ApplicationStateInfo)
            man.EditLicense(Lizenzname, errors)
        End Sub

    End Class

End Namespace
