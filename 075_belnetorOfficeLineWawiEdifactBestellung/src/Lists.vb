''' <summary>
''' Lists of the Bestellung records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_Best115col
    Inherits System.Collections.Generic.List(Of EDI_Best115)
End Class

Public Class EDI_Best120col
    Inherits System.Collections.Generic.List(Of EDI_Best120)
End Class

Public Class EDI_Best130col
    Inherits System.Collections.Generic.List(Of EDI_Best130)
End Class

Public Class EDI_Best290Col
    Inherits System.Collections.Generic.List(Of EDI_Best290)
End Class

Public Class EDI_BestPosCol
    Inherits System.Collections.Generic.List(Of EDI_BestPos)
End Class

Public Class EDI_BestPosTextCol
    Inherits System.Collections.Generic.List(Of EDI_BestPosText)
End Class
