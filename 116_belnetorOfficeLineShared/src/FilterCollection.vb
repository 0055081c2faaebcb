' Own filter list: field name and value pairs a job selects its rows by.
Namespace belnetor.OfficeLine.Shared

    Public Class FilterCollection
        Inherits Dictionary(Of String, Object)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

    End Class

End Namespace
