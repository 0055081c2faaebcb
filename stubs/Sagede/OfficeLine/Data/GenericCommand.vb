' Stand-in for the ERP host SDK's commands and readers (Sagede.OfficeLine.Data.IGenericCommand,
' IGenericReader): SqlClient commands with named parameters; readers that give typed values by
' column name, with NULL read as 0, "" or DateTime.MinValue.
Imports System.Data
Imports System.Data.SqlClient
Imports Sagede.Core.Tools

Namespace Sagede.OfficeLine.Data

    Public Interface IGenericCommand
        Property CommandText As String
        Sub AppendInParameter(name As String, type As Type, value As Object)
        Function ExecuteNonQuery() As Integer
        Function ExecuteReader() As IGenericReader
        Function ExecuteScalar() As Object
    End Interface

    Public Interface IGenericReader
        Inherits IDisposable
        Function Read() As Boolean
        Default ReadOnly Property Item(name As String) As Object
        Function IsDBNull(name As String) As Boolean
        Function GetString(name As String) As String
        Function GetInt16(name As String) As Short
        Function GetInt32(name As String) As Integer
        Function GetDecimal(name As String) As Decimal
        Function GetBoolean(name As String) As Boolean
        Function GetDateTime(name As String) As DateTime
    End Interface

    Friend Class GenericCommand
        Implements IGenericCommand

        Private ReadOnly _connection As GenericConnection
        Private ReadOnly _parameters As New List(Of SqlParameter)

        Public Sub New(connection As GenericConnection, sql As String)
            _connection = connection
            CommandText = sql
        End Sub

        Public Property CommandText As String Implements IGenericCommand.CommandText

        ''' <summary>The name may be given with or without the leading @.</summary>
        Public Sub AppendInParameter(name As String, type As Type, value As Object) Implements IGenericCommand.AppendInParameter
            If Not name.StartsWith("@") Then name = "@" & name
            _parameters.Add(New SqlParameter(name, If(value, DBNull.Value)))
        End Sub

        Private Function NewCommand() As SqlCommand
            Dim cmd = _connection.NewCommand(CommandText)
            For Each p In _parameters
                cmd.Parameters.Add(New SqlParameter(p.ParameterName, p.Value))
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer Implements IGenericCommand.ExecuteNonQuery
            Using cmd = NewCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As IGenericReader Implements IGenericCommand.ExecuteReader
            Return New GenericReader(NewCommand().ExecuteReader())
        End Function

        Public Function ExecuteScalar() As Object Implements IGenericCommand.ExecuteScalar
            Using cmd = NewCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

    End Class

    Friend Class GenericReader
        Implements IGenericReader

        Private ReadOnly _reader As IDataReader

        ' The rows are read into memory at once, so the connection is free for lookups and commands
        ' while the caller walks the reader (as on the host's own connection).
        Public Sub New(reader As IDataReader)
            Dim buffer As New DataSet With {.EnforceConstraints = False}
            Using reader
                buffer.Load(reader, LoadOption.OverwriteChanges, "rows")
            End Using
            _reader = buffer.Tables(0).CreateDataReader()
        End Sub

        Public Function Read() As Boolean Implements IGenericReader.Read
            Return _reader.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object Implements IGenericReader.Item
            Get
                Return _reader(name)
            End Get
        End Property

        Public Function IsDBNull(name As String) As Boolean Implements IGenericReader.IsDBNull
            Return TypeOf _reader(name) Is DBNull
        End Function

        Public Function GetString(name As String) As String Implements IGenericReader.GetString
            Return ConversionHelper.ToString(_reader(name))
        End Function

        Public Function GetInt16(name As String) As Short Implements IGenericReader.GetInt16
            Return ConversionHelper.ToInt16(_reader(name))
        End Function

        Public Function GetInt32(name As String) As Integer Implements IGenericReader.GetInt32
            Return ConversionHelper.ToInt32(_reader(name))
        End Function

        Public Function GetDecimal(name As String) As Decimal Implements IGenericReader.GetDecimal
            Return ConversionHelper.ToDecimal(_reader(name))
        End Function

        Public Function GetBoolean(name As String) As Boolean Implements IGenericReader.GetBoolean
            Return ConversionHelper.ToBoolean(_reader(name))
        End Function

        Public Function GetDateTime(name As String) As DateTime Implements IGenericReader.GetDateTime
            Return ConversionHelper.ToDateTime(_reader(name))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _reader.Dispose()
        End Sub

    End Class

End Namespace
