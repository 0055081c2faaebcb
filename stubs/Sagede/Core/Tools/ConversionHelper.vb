' Stand-in for the ERP host SDK's value conversions (Sagede.Core.Tools.ConversionHelper):
' database and COM values (Nothing, DBNull, strings, numbers) to typed values; what is empty or
' cannot be read as the type gives the type's empty value.
Imports System.Globalization

Namespace Sagede.Core.Tools

    Public NotInheritable Class ConversionHelper

        Private Shared Function IsEmpty(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull OrElse (TypeOf value Is String AndAlso CStr(value).Trim() = "")
        End Function

        Public Shared Function ToInt32(value As Object) As Integer
            If IsEmpty(value) Then Return 0
            If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
            Return Convert.ToInt32(ToDecimal(value))
        End Function

        Public Shared Function ToInt16(value As Object) As Short
            Return CShort(ToInt32(value))
        End Function

        Public Shared Function ToDecimal(value As Object) As Decimal
            If IsEmpty(value) Then Return 0D
            If TypeOf value Is Boolean Then Return If(CBool(value), -1D, 0D)
            If TypeOf value Is String Then
                Dim number As Decimal
                If Decimal.TryParse(CStr(value), NumberStyles.Any, CultureInfo.CurrentCulture, number) Then Return number
                If Decimal.TryParse(CStr(value), NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return number
                Return 0D
            End If
            Return Convert.ToDecimal(value, CultureInfo.CurrentCulture)
        End Function

        Public Shared Function ToDouble(value As Object) As Double
            Return CDbl(ToDecimal(value))
        End Function

        ''' <summary>Numbers are True when not 0; strings may also read "True"/"False".</summary>
        Public Shared Function ToBoolean(value As Object) As Boolean
            If IsEmpty(value) Then Return False
            If TypeOf value Is Boolean Then Return CBool(value)
            If TypeOf value Is String Then
                Dim b As Boolean
                If Boolean.TryParse(CStr(value).Trim(), b) Then Return b
            End If
            Return ToDecimal(value) <> 0D
        End Function

        ''' <summary>Empty values give DateTime.MinValue.</summary>
        Public Shared Function ToDateTime(value As Object) As DateTime
            If IsEmpty(value) Then Return DateTime.MinValue
            If TypeOf value Is DateTime Then Return CDate(value)
            If TypeOf value Is String Then
                Dim d As DateTime
                If DateTime.TryParse(CStr(value), CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return d
                If DateTime.TryParse(CStr(value), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                Return DateTime.MinValue
            End If
            Return Convert.ToDateTime(value, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Nothing and DBNull give "".</summary>
        Public Overloads Shared Function ToString(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

    End Class

End Namespace
