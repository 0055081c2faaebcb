' Stand-in for the ERP host SDK's COM string helper (Sagede.Core.Tools.COMInteropHelper).
Namespace Sagede.Core.Tools

    Public NotInheritable Class COMInteropHelper

        ''' <summary>
        ''' Strings from COM callers may arrive as Nothing: they become "". The variable passed in
        ''' holds the same value afterwards, so the call also works as a statement.
        ''' </summary>
        Public Shared Function HandleString(ByRef value As String) As String
            If value Is Nothing Then value = String.Empty
            Return value
        End Function

    End Class

End Namespace
