' Stand-in for the ERP host SDK's database connection (Sagede.OfficeLine.Data.GenericConnection):
' a real SqlClient connection, SQL text and parameterized commands, and one transaction that every
' command joins while it is open.
Imports System.Data
Imports System.Data.SqlClient

Namespace Sagede.OfficeLine.Data

    Public Class GenericConnection
        Implements IDisposable

        Private ReadOnly _connection As SqlConnection
        Private _transaction As SqlTransaction

        Public Sub New(connectionString As String)
            _connection = New SqlConnection(connectionString)
            Lookup = New GenericLookup(Me)
        End Sub

        Public ReadOnly Property Lookup As GenericLookup

        ''' <summary>The open SqlClient connection.</summary>
        Public ReadOnly Property Connection As SqlConnection
            Get
                If _connection.State <> ConnectionState.Open Then _connection.Open()
                Return _connection
            End Get
        End Property

        ''' <summary>The open transaction, or Nothing.</summary>
        Public ReadOnly Property Transaction As SqlTransaction
            Get
                Return _transaction
            End Get
        End Property

        Friend Function NewCommand(sql As String) As SqlCommand
            Dim cmd = Connection.CreateCommand()
            cmd.CommandText = sql
            cmd.Transaction = _transaction
            Return cmd
        End Function

        Public Function ExecuteNonQuery(sql As String) As Integer
            Using cmd = NewCommand(sql)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader(sql As String) As IGenericReader
            Return New GenericReader(NewCommand(sql).ExecuteReader())
        End Function

        Public Function ExecuteScalar(sql As String) As Object
            Using cmd = NewCommand(sql)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>A command for the SQL text; parameters are added with AppendInParameter.</summary>
        Public Function CreateSqlStringCommand(sql As String, Optional withTransaction As Boolean = True) As IGenericCommand
            Return New GenericCommand(Me, sql)
        End Function

        Public Sub BeginTransaction()
            _transaction = Connection.BeginTransaction()
        End Sub

        Public Sub CommitTransaction()
            _transaction.Commit()
            _transaction = Nothing
        End Sub

        Public Sub RollbackTransaction()
            _transaction.Rollback()
            _transaction = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _transaction IsNot Nothing Then RollbackTransaction()
            _connection.Dispose()
        End Sub

    End Class

End Namespace
