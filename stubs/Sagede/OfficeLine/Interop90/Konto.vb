' Stand-in for the ERP host SDK's COM wrapper of an account (Sagede.OfficeLine.Interop90.Konto): the COM
' side of Sagede.OfficeLine.Rewe.Konto.
Namespace Sagede.OfficeLine.Interop90

    Public Class Konto
        Implements OLSysIInterop90.Konto

        Private ReadOnly _realObject As Sagede.OfficeLine.Rewe.Konto

        Public Sub New(realObject As Sagede.OfficeLine.Rewe.Konto)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Sagede.OfficeLine.Rewe.Konto
            Return _realObject
        End Function

        Public ReadOnly Property sKto As String Implements OLSysIInterop90.Konto.sKto
            Get
                Return _realObject.Kto
            End Get
        End Property

    End Class

End Namespace
