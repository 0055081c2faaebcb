Namespace belnetor.OfficeLine.Integration

    Partial Public Class BasicFunctions

        ''' <summary>The application's working date: today, without time.</summary>
        Public Shared ReadOnly Property AppDate As Date
            Get
                Return Date.Today
            End Get
        End Property

    End Class

End Namespace
