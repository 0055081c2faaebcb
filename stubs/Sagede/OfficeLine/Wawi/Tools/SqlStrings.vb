' Stand-in for the ERP host SDK's SQL text helper (Sagede.OfficeLine.Wawi.Tools.SqlStrings).
Namespace Sagede.OfficeLine.Wawi.Tools

    Public NotInheritable Class SqlStrings

        ''' <summary>The text as a T-SQL string literal (quotes doubled); Nothing gives NULL.</summary>
        Public Shared Function ToSqlString(value As String) As String
            If value Is Nothing Then Return "NULL"
            Return "'" & value.Replace("'", "''") & "'"
        End Function

    End Class

End Namespace
