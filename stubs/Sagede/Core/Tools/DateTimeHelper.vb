' Stand-in for the ERP host SDK's date helpers (Sagede.Core.Tools.DateTimeHelper).
Namespace Sagede.Core.Tools

    Public NotInheritable Class DateTimeHelper

        ''' <summary>A date counts as set when it lies after 1899; DateTime.MinValue is "no date".</summary>
        Public Shared Function IsValidDate(value As DateTime) As Boolean
            Return value.Year > 1899
        End Function

        Public Shared Function IsValidDate(value As DateTime?) As Boolean
            Return value.HasValue AndAlso IsValidDate(value.Value)
        End Function

        ''' <summary>The date as a quoted T-SQL literal in the language-neutral form 'yyyyMMdd HH:mm:ss'.</summary>
        Public Shared Function DateToAdo(value As DateTime) As String
            Return "'" & value.ToString("yyyyMMdd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function

    End Class

End Namespace
