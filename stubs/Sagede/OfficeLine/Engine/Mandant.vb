' Stand-in for the ERP host SDK's company object (Sagede.OfficeLine.Engine.Mandant): the signed-in
' user, the database device, multi-user services, options, numbering (TAN) and customizing hooks.
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Shared.Customizing

Namespace Sagede.OfficeLine.Engine

    Public Class Benutzer
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
    End Class

    Public Class Mandant
        Implements IDisposable

        Friend Sub New(session As Session, id As Short)
            Me.Session = session
            Me.Id = id
            Benutzer = New Benutzer(session.UserName)
            MainDevice = New MainDevice(session.ConnectionString())
            MultiUserServiceMain = New MultiUserServiceMain()
            PropertyManager = New PropertyManager(Me)
        End Sub

        Public ReadOnly Property Session As Session
        Public ReadOnly Property Id As Short
        Public ReadOnly Property Benutzer As Benutzer
        Public ReadOnly Property MainDevice As MainDevice
        Public ReadOnly Property MultiUserServiceMain As MultiUserServiceMain
        Public ReadOnly Property PropertyManager As PropertyManager
        Public Property ParameterBag As New ParameterBag

        ''' <summary>
        ''' The next number of the named sequence of this company, kept in the table HostTan
        ''' (stubs/Sagede/Sql/Tables/HostTan.sql). The first number is 1.
        ''' </summary>
        Public Function GetTan(name As String) As Integer
            Dim con = MainDevice.GenericConnection
            Dim update = con.CreateSqlStringCommand("UPDATE HostTan SET Tan = Tan + 1 WHERE Mandant = @Mandant AND Name = @Name")
            update.AppendInParameter("Mandant", GetType(Short), Id)
            update.AppendInParameter("Name", GetType(String), name)
            If update.ExecuteNonQuery() = 0 Then
                Dim insert = con.CreateSqlStringCommand("INSERT INTO HostTan (Mandant, Name, Tan) VALUES (@Mandant, @Name, 1)")
                insert.AppendInParameter("Mandant", GetType(Short), Id)
                insert.AppendInParameter("Name", GetType(String), name)
                insert.ExecuteNonQuery()
            End If
            Dim read = con.CreateSqlStringCommand("SELECT Tan FROM HostTan WHERE Mandant = @Mandant AND Name = @Name")
            read.AppendInParameter("Mandant", GetType(Short), Id)
            read.AppendInParameter("Name", GetType(String), name)
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(read.ExecuteScalar())
        End Function

        ''' <summary>
        ''' Runs the callbacks registered for the hook list (DcmDefinitionManager.Register) until one
        ''' reports it handled the call. Returns whether one did.
        ''' </summary>
        Public Function ExecuteDCM(listName As String, context As IDcmContext) As Boolean
            Dim engineContext = TryCast(context, DcmContextEngine)
            If engineContext IsNot Nothing Then
                engineContext.Listname = listName
                engineContext.ListId = DcmDefinitionManager.DcmListId.Unknown
                If engineContext.Mandant Is Nothing Then engineContext.Mandant = Me
            End If
            For Each callback In DcmDefinitionManager.GetCallbacks(listName)
                If callback.Entry(context) Then Return True
            Next
            Return False
        End Function

        ''' <summary>The host's licence query. This stand-in holds no licences: every query answers "not licensed".</summary>
        Public Function IsLicensed(application As String, Optional errors As ApplicationStateInfo = Nothing) As Boolean
            If errors IsNot Nothing Then errors.AppendError(1, application & ": not licensed")
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            MainDevice.Dispose()
        End Sub

    End Class

End Namespace
