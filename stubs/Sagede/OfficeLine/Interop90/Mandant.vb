' Stand-in for the ERP host SDK's COM wrapper of the company object
' (Sagede.OfficeLine.Interop90.Mandant): the COM side of Sagede.OfficeLine.Engine.Mandant.
Namespace Sagede.OfficeLine.Interop90

    Public Class Mandant
        Implements OLSysIInterop90.Mandant

        Private ReadOnly _realObject As Sagede.OfficeLine.Engine.Mandant

        Public Sub New(realObject As Sagede.OfficeLine.Engine.Mandant)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.OfficeLine.Engine.Mandant
            Return _realObject
        End Function

        Public ReadOnly Property Id As Short Implements OLSysIInterop90.Mandant.Id
            Get
                Return _realObject.Id
            End Get
        End Property

    End Class

End Namespace
