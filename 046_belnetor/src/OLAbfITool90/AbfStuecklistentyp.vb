' Declares a COM enum embedded from a type library, whose numeric values 0 to 3 must match that
' library.
Imports System.Runtime
Imports System.Runtime.InteropServices


Namespace OLAbfITool90
<Guid("85D8DFDA-C1E2-48C9-9AEA-3DC4CC3D79A6")> _
<TypeIdentifier("18577cb2-2056-4c70-b16c-812caa6c33e6", "OLAbfITool90.AbfStuecklistentyp")> _
Public Enum AbfStuecklistentyp
    olKeineStueckliste = 0
    olProduktion = 1
    olHandel = 2
    olLeistung = 3
End Enum
End Namespace
