' Stand-in for the ERP host SDK's company options (Sagede.OfficeLine.Engine.PropertyManager): option
' values by number, read from the table HostProperties (stubs/Sagede/Sql/Tables/HostProperties.sql).
Imports Sagede.Core.Tools

Namespace Sagede.OfficeLine.Engine

    Public Class PropertyManager

        Private ReadOnly _mandant As Mandant

        Friend Sub New(mandant As Mandant)
            _mandant = mandant
            PropertiesAllUsers = New PropertiesAllUsers(Me)
        End Sub

        Public ReadOnly Property PropertiesAllUsers As PropertiesAllUsers

        ''' <summary>The option's value, or Nothing when the option is not set.</summary>
        Public Function GetValue(propertyId As Integer) As Object
            Dim cmd = _mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Wert FROM HostProperties WHERE Mandant = @Mandant AND PropertyId = @PropertyId")
            cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
            cmd.AppendInParameter("PropertyId", GetType(Integer), propertyId)
            Dim value = cmd.ExecuteScalar()
            If TypeOf value Is DBNull Then Return Nothing
            Return value
        End Function

    End Class

    ''' <summary>The options that hold for every user of the company.</summary>
    Public Class PropertiesAllUsers

        Private ReadOnly _manager As PropertyManager

        Friend Sub New(manager As PropertyManager)
            _manager = manager
        End Sub

        Public Function GetInt16(propertyId As Integer) As Short
            Return ConversionHelper.ToInt16(_manager.GetValue(propertyId))
        End Function

    End Class

End Namespace
