''' <summary>
''' Lists of the BE records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_BE120col
    Inherits System.Collections.Generic.List(Of EDI_BE120)
End Class

Public Class EDI_BE200col
    Inherits System.Collections.Generic.List(Of EDI_BE200)
End Class

Public Class EDI_BE205col
    Inherits System.Collections.Generic.List(Of EDI_BE205)
End Class
