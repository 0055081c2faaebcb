' Stand-in for the ERP host SDK's error list (Sagede.OfficeLine.Shared.ApplicationStateInfo): the number of errors.
Namespace Sagede.OfficeLine.Shared

    Partial Public Class ApplicationStateInfo

        Public ReadOnly Property NumberOfErrors As Integer
            Get
                Return Me.Where(Function(i) i.Severity = ApplicationStateSeverity.Error).Count()
            End Get
        End Property

    End Class

End Namespace
