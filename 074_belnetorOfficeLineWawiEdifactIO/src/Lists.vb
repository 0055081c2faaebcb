''' <summary>
''' Lists of the IO records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_IO115col
    Inherits System.Collections.Generic.List(Of EDI_IO115)
End Class

Public Class EDI_IO120col
    Inherits System.Collections.Generic.List(Of EDI_IO120)
End Class

Public Class EDI_IO200Col
    Inherits System.Collections.Generic.List(Of EDI_IO200)
End Class

Public Class EDI_IO210Col
    Inherits System.Collections.Generic.List(Of EDI_IO210)
End Class

Public Class EDI_IO220Col
    Inherits System.Collections.Generic.List(Of EDI_IO220)
End Class

Public Class EDI_IO300Col
    Inherits System.Collections.Generic.List(Of EDI_IO300)
End Class
