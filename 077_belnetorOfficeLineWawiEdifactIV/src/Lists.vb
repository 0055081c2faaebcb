''' <summary>
''' Lists of the IV records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_IV120col
    Inherits System.Collections.Generic.List(Of EDI_IV120)
End Class

Public Class EDI_IV200Col
    Inherits System.Collections.Generic.List(Of EDI_IV200)
End Class

Public Class EDI_IV225col
    Inherits System.Collections.Generic.List(Of EDI_IV225)
End Class
