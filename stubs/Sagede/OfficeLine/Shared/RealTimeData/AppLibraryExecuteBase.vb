' Stand-in for the ERP host SDK's application library call base (Sagede.OfficeLine.Shared.
' AppLibraryExecuteBase): a named function of an add-in the host calls for a company, with the
' running macro's temporary variables.
Imports Sagede.OfficeLine.Engine

Namespace Sagede.OfficeLine.Shared

    Public MustInherit Class AppLibraryExecuteBase

        Public Property FunctionName As String
        Public Property Mandant As Mandant
        ''' <summary>The running macro's variables; "_Canceled" = True cancels it.</summary>
        Public Property MacroTempVars As New Dictionary(Of String, Object)

        ''' <summary>Returns an empty string on success, else the message.</summary>
        Protected MustOverride Function Execute() As String

        ''' <summary>The host's part: sets the company and function name and calls Execute.</summary>
        Public Function Invoke(mandant As Mandant, functionName As String, macroTempVars As Dictionary(Of String, Object)) As String
            Me.Mandant = mandant
            Me.FunctionName = functionName
            Me.MacroTempVars = macroTempVars
            Return Execute()
        End Function

    End Class

End Namespace
