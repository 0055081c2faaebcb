''' <summary>
''' Lists of the ZA records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_ZA200Col
    Inherits System.Collections.Generic.List(Of EDI_ZA200)
End Class

Public Class EDI_ZA250Col
    Inherits System.Collections.Generic.List(Of EDI_ZA250)
End Class

Public Class EDI_ZA300Col
    Inherits System.Collections.Generic.List(Of EDI_ZA300)
End Class
