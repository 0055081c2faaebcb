' Stand-in for the ERP host's COM type library OLAbfITool90 (merchandise tools): its enums.
Namespace OLAbfITool90

    ''' <summary>The kind of document: sales or purchase side.</summary>
    Public Enum AbfErfassungsart
        olVerkauf = 0
        olEinkauf = 1
    End Enum

    ''' <summary>The unit an article quantity is counted in.</summary>
    Public Enum AbfArtikelMengenart
        olBasismenge = 0
        olLagermenge = 1
        olVerkaufsmenge = 2
        olEinkaufsmenge = 3
    End Enum

End Namespace
