''' <summary>
''' Lists of the SR records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_SR120col
    Inherits System.Collections.Generic.List(Of EDI_SR120)
End Class

Public Class EDI_SR200col
    Inherits System.Collections.Generic.List(Of EDI_SR200)
End Class
