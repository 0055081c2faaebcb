' Stand-in for the ERP host SDK's database devices (Sagede.OfficeLine.Data.GenericDevice and the
' company's MainDevice): a connection and lookups on it.
Namespace Sagede.OfficeLine.Data

    Public Class GenericDevice
        Implements IDisposable

        Public Sub New(connectionString As String)
            GenericConnection = New GenericConnection(connectionString)
        End Sub

        Public ReadOnly Property GenericConnection As GenericConnection

        Public ReadOnly Property Lookup As GenericLookup
            Get
                Return GenericConnection.Lookup
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            GenericConnection.Dispose()
        End Sub

    End Class

    ''' <summary>The company's main database.</summary>
    Public Class MainDevice
        Inherits GenericDevice

        Public Sub New(connectionString As String)
            MyBase.New(connectionString)
        End Sub

    End Class

End Namespace
