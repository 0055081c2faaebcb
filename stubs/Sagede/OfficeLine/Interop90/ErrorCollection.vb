' Stand-in for the ERP host SDK's COM wrapper of the error list
' (Sagede.OfficeLine.Interop90.ErrorCollection): the COM side of ApplicationStateInfo.
Namespace Sagede.OfficeLine.Interop90

    Public Class ErrorCollection
        Implements OLSysIInterop90.ErrorCollection

        Private ReadOnly _realObject As Sagede.OfficeLine.Shared.ApplicationStateInfo

        ''' <summary>A new, empty error list.</summary>
        Public Sub New()
            _realObject = New Sagede.OfficeLine.Shared.ApplicationStateInfo()
        End Sub

        Public Sub New(realObject As Sagede.OfficeLine.Shared.ApplicationStateInfo)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.OfficeLine.Shared.ApplicationStateInfo
            Return _realObject
        End Function

        Public ReadOnly Property Count As Integer Implements OLSysIInterop90.ErrorCollection.Count
            Get
                Return _realObject.Count
            End Get
        End Property

    End Class

End Namespace
