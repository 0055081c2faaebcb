' Stand-in for the ERP host SDK's named value of a macro process call (Sagede.Core.Data.NamedParameter).
Namespace Sagede.Core.Data

    Public Class NamedParameter

        Public Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public Property Value As Object

    End Class

End Namespace
