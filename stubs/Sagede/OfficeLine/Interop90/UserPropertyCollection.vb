' Stand-in for the ERP host SDK's COM wrapper of a record's user-defined fields
' (Sagede.OfficeLine.Interop90.UserPropertyCollection): the COM side of UserDefinedFieldCollection.
Namespace Sagede.OfficeLine.Interop90

    Public Class UserPropertyCollection
        Implements OLSysIInterop90.UserPropertyCollection

        Private ReadOnly _realObject As Sagede.OfficeLine.Engine.UserDefinedFieldCollection

        Public Sub New(realObject As Sagede.OfficeLine.Engine.UserDefinedFieldCollection)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.OfficeLine.Engine.UserDefinedFieldCollection
            Return _realObject
        End Function

        Public ReadOnly Property Count As Integer Implements OLSysIInterop90.UserPropertyCollection.Count
            Get
                Return _realObject.Count
            End Get
        End Property

    End Class

End Namespace
