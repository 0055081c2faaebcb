''' <summary>
''' Lists of the RI records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_RG200col
    Inherits System.Collections.Generic.List(Of EDI_RG200)
End Class

Public Class EDI_RG210col
    Inherits System.Collections.Generic.List(Of EDI_RG210)
End Class

Public Class EDI_RG220col
    Inherits System.Collections.Generic.List(Of EDI_RG220)
End Class

Public Class EDI_RG130col
    Inherits System.Collections.Generic.List(Of EDI_RG130)
End Class

Public Class EDI_RG140col
    Inherits System.Collections.Generic.List(Of EDI_RG140)
End Class
