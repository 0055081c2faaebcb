' Stand-in for the ERP host SDK's COM wrappers of the named-value bag and the multi-user semaphore
' (Sagede.OfficeLine.Interop90.ParameterBag, .Semaphore).
Namespace Sagede.OfficeLine.Interop90

    Public Class ParameterBag
        Implements OLSysIInterop90.ParameterBag

        Private ReadOnly _realObject As Sagede.OfficeLine.Shared.ParameterBag

        Public Sub New(realObject As Sagede.OfficeLine.Shared.ParameterBag)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.OfficeLine.Shared.ParameterBag
            Return _realObject
        End Function

        Public Function ExistParameter(name As String) As Boolean Implements OLSysIInterop90.ParameterBag.ExistParameter
            Return _realObject.ExistParameter(name)
        End Function

    End Class

    Public Class Semaphore
        Implements OLSysIInterop90.Semaphore

        Private ReadOnly _realObject As Sagede.Core.MultiUser.Semaphore

        Public Sub New(realObject As Sagede.Core.MultiUser.Semaphore)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.Core.MultiUser.Semaphore
            Return _realObject
        End Function

        Public ReadOnly Property Failed As Boolean Implements OLSysIInterop90.Semaphore.Failed
            Get
                Return _realObject.Failed
            End Get
        End Property

    End Class

End Namespace
