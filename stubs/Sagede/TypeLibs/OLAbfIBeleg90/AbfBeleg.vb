' Stand-in for the ERP host's COM type library OLAbfIBeleg90 (documents), as plain .NET interfaces:
' the document, its line and a line's bill of materials.
Namespace OLAbfIBeleg90

    Public Interface AbfBeleg
        ReadOnly Property lBelID As Integer
    End Interface

    Public Interface AbfBelegPosition
        ReadOnly Property lBelPosID As Integer
    End Interface

    Public Interface AbfBelegStueckliste
    End Interface

End Namespace
