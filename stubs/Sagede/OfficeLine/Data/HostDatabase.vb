' Stand-in for the ERP host's database configuration: where the SQL Server (here the SQL Server
' stand-in, stubs/SqlServer) is found. No address is fixed in code:
'   server:   environment variable SAGEDE_SQLSERVER, else appSettings key "Sagede.SqlServer"
'             (e.g. "127.0.0.1,14330")
'   database: environment variable SAGEDE_DATABASE, else appSettings key "Sagede.Database",
'             else the database name the caller signs in to.
Imports System.Configuration
Imports System.Data.SqlClient

Namespace Sagede.OfficeLine.Data

    Public NotInheritable Class HostDatabase

        Private Shared Function Setting(variable As String, appSetting As String) As String
            Dim value = Environment.GetEnvironmentVariable(variable)
            If String.IsNullOrEmpty(value) Then value = ConfigurationManager.AppSettings(appSetting)
            Return value
        End Function

        Public Shared Function ConnectionString(database As String, userName As String, password As String) As String
            Dim server = Setting("SAGEDE_SQLSERVER", "Sagede.SqlServer")
            If String.IsNullOrEmpty(server) Then
                Throw New Sagede.OfficeLine.Shared.OfficeLineException("No SQL Server set: set SAGEDE_SQLSERVER or the appSettings key Sagede.SqlServer.")
            End If
            Dim overrideDatabase = Setting("SAGEDE_DATABASE", "Sagede.Database")
            Dim builder As New SqlConnectionStringBuilder()
            builder.DataSource = server
            builder.InitialCatalog = If(String.IsNullOrEmpty(overrideDatabase), database, overrideDatabase)
            builder.UserID = If(userName, String.Empty)
            builder.Password = If(password, String.Empty)
            builder.Pooling = False
            Return builder.ConnectionString
        End Function

    End Class

End Namespace
