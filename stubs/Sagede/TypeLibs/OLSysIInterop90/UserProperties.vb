' Stand-in for the ERP host's COM type library OLSysIInterop90 (system objects), as plain .NET
' interfaces: user-defined fields of a record and the interfaces of records that carry them.
Namespace OLSysIInterop90

    Public Interface UserPropertyCollection
        ReadOnly Property Count As Integer
    End Interface

    ''' <summary>A master-data record with user-defined fields.</summary>
    Public Interface _Stammdaten
        Property UserProperties As UserPropertyCollection
    End Interface

    Public Interface IUserProperties
        Property UserProperties As UserPropertyCollection
        Property UserDefinedProperty(name As String) As Object
    End Interface

End Namespace
