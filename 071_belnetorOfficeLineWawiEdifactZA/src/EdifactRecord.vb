''' <summary>
''' Common part of the ZA records: the user-defined fields the host attaches (UserProperties)
''' and access to one of them by name. Each record clears its own values in Clear.
''' </summary>
Public MustInherit Class EdifactRecord

    Public Property UserProperties As New Sagede.OfficeLine.Engine.UserDefinedFieldCollection()

    Public MustOverride Sub Clear()

    ''' <summary>
    ''' Value of the user-defined field name; Nothing when the host detached the fields.
    ''' </summary>
    Public Property UserDefinedProperty(ByVal name As String) As Object
        Get
            If UserProperties Is Nothing Then Return Nothing
            Return UserProperties(name).Value
        End Get
        Set(ByVal value As Object)
            UserProperties(name).Value = value
        End Set
    End Property

End Class
