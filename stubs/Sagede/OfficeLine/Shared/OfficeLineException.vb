' Stand-in for the ERP host SDK's exception type (Sagede.OfficeLine.Shared.OfficeLineException).
Namespace Sagede.OfficeLine.Shared

    Public Class OfficeLineException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(number As Integer, message As String)
            MyBase.New(message)
            Me.Number = number
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        Public ReadOnly Property Number As Integer

    End Class

End Namespace
