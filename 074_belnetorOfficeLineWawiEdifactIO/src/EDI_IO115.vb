''' <summary>
''' EDIFACT record EDI_IO115: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_IO115
    Inherits EdifactRecord


    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
    End Sub

End Class
