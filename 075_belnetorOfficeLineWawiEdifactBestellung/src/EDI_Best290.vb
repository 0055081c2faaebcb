''' <summary>
''' EDIFACT record EDI_Best290: holds the values the converter and the host exchange through its
''' COM wrapper. Clear empties every value.
''' </summary>
Public Class EDI_Best290
    Inherits EdifactRecord

    Public Property Best290_ABZUKEY As String
    Public Property Best290_ABZUCODE As String
    Public Property Best290_KALKSTUFE As String
    Public Property Best290_ABZUPROZ As Double
    Public Property Best290_ABZUBETRAG As Double
    Public Property Best290_ABZUTEXT1 As String
    Public Property Best290_MWSTSATZ As Double
    Public Property Best290_PosNr As Integer

    Public Sub New()
        Clear()
    End Sub

    Public Overrides Sub Clear()
        Best290_ABZUKEY = ""
        Best290_ABZUCODE = ""
        Best290_KALKSTUFE = ""
        Best290_ABZUPROZ = 0
        Best290_ABZUBETRAG = 0
        Best290_ABZUTEXT1 = ""
        Best290_MWSTSATZ = 0
        Best290_PosNr = 0
    End Sub

End Class
