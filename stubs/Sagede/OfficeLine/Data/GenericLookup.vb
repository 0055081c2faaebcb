' Stand-in for the ERP host SDK's single-value lookups (Sagede.OfficeLine.Data ... Lookup): one
' column of the first row of a table that meets a WHERE clause (the clause text as the caller
' builds it; empty = no clause).
Imports Sagede.Core.Tools

Namespace Sagede.OfficeLine.Data

    Public Class GenericLookup

        Private ReadOnly _connection As GenericConnection

        Friend Sub New(connection As GenericConnection)
            _connection = connection
        End Sub

        Private Shared Function Where(condition As String) As String
            If String.IsNullOrWhiteSpace(condition) Then Return String.Empty
            Return " WHERE " & condition
        End Function

        ''' <summary>The column's value in the first matching row; Nothing when no row matches or it is NULL.</summary>
        Public Function GetValue(column As String, table As String, condition As String) As Object
            Dim value = _connection.ExecuteScalar("SELECT TOP 1 " & column & " FROM " & table & Where(condition))
            If TypeOf value Is DBNull Then Return Nothing
            Return value
        End Function

        Public Function RowExists(column As String, table As String, condition As String) As Boolean
            Using reader = _connection.ExecuteReader("SELECT TOP 1 " & column & " FROM " & table & Where(condition))
                Return reader.Read()
            End Using
        End Function

        Public Function GetString(column As String, table As String, condition As String) As String
            Return ConversionHelper.ToString(GetValue(column, table, condition))
        End Function

        Public Function GetInt16(column As String, table As String, condition As String) As Short
            Return ConversionHelper.ToInt16(GetValue(column, table, condition))
        End Function

        Public Function GetInt32(column As String, table As String, condition As String) As Integer
            Return ConversionHelper.ToInt32(GetValue(column, table, condition))
        End Function

        Public Function GetDecimal(column As String, table As String, condition As String) As Decimal
            Return ConversionHelper.ToDecimal(GetValue(column, table, condition))
        End Function

        Public Function GetDateTime(column As String, table As String, condition As String) As DateTime
            Return ConversionHelper.ToDateTime(GetValue(column, table, condition))
        End Function

        ''' <summary>The largest value of the column among the matching rows; Nothing when there is none.</summary>
        Public Function Max(column As String, table As String, condition As String) As Object
            Dim value = _connection.ExecuteScalar("SELECT MAX(" & column & ") FROM " & table & Where(condition))
            If TypeOf value Is DBNull Then Return Nothing
            Return value
        End Function

    End Class

End Namespace
