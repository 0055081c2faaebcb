' Stand-in for the ERP host SDK's conversion extension methods (Sagede.Core.Tools): the same
' conversions as ConversionHelper and DateTimeHelper, callable on the value.
Imports System.Runtime.CompilerServices

Namespace Sagede.Core.Tools

    Public Module ConversionExtensions

        <Extension()>
        Public Function ToInt32(value As Object) As Integer
            Return ConversionHelper.ToInt32(value)
        End Function

        <Extension()>
        Public Function ToInt16(value As Object) As Short
            Return ConversionHelper.ToInt16(value)
        End Function

        <Extension()>
        Public Function ToDecimal(value As Object) As Decimal
            Return ConversionHelper.ToDecimal(value)
        End Function

        <Extension()>
        Public Function ToBoolean(value As Object) As Boolean
            Return ConversionHelper.ToBoolean(value)
        End Function

        <Extension()>
        Public Function ToDateTime(value As Object) As DateTime
            Return ConversionHelper.ToDateTime(value)
        End Function

        <Extension()>
        Public Function IsValidDate(value As DateTime) As Boolean
            Return DateTimeHelper.IsValidDate(value)
        End Function

        <Extension()>
        Public Function IsValidDate(value As DateTime?) As Boolean
            Return DateTimeHelper.IsValidDate(value)
        End Function

    End Module

End Namespace
