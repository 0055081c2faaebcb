''' <summary>
''' Lists of the IL records; each COM list wrapper works on one of them.
''' </summary>

Public Class EDI_IL120col
    Inherits System.Collections.Generic.List(Of EDI_IL120)
End Class

''' <summary>
''' Each class adds no members to List(Of T). Add accepts duplicates and Nothing, the index starts
''' at 0, and reading past Count throws ArgumentOutOfRangeException.
''' </summary>
Public Class EDI_IL140col
    Inherits System.Collections.Generic.List(Of EDI_IL140)
End Class

Public Class EDI_IL145col
    Inherits System.Collections.Generic.List(Of EDI_IL145)
End Class

Public Class EDI_IL150col
    Inherits System.Collections.Generic.List(Of EDI_IL150)
End Class

Public Class EDI_IL190col
    Inherits System.Collections.Generic.List(Of EDI_IL190)
End Class

''' <summary>
''' Holds EDI_IL200 records only. The element type is fixed at compile time, so adding an object of
''' another record class does not compile.
''' </summary>
Public Class EDI_IL200Col
    Inherits System.Collections.Generic.List(Of EDI_IL200)
End Class

Public Class EDI_IL210Col
    Inherits System.Collections.Generic.List(Of EDI_IL210)
End Class

Public Class EDI_IL220Col
    Inherits System.Collections.Generic.List(Of EDI_IL220)
End Class

Public Class EDI_IL240Col
    Inherits System.Collections.Generic.List(Of EDI_IL240)
End Class

Public Class EDI_IL300Col
    Inherits System.Collections.Generic.List(Of EDI_IL300)
End Class
