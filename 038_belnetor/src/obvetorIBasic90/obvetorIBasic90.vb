' Own COM type library obvetorIBasic90 as plain .NET interfaces: the import definition, log and
' string list that the basic-functions interfaces name are the ones of drareLia.
Namespace obvetorIBasic90

    Public Interface obvetorUIImportDef
        Inherits drareLia.abaUIImportDef
    End Interface

    Public Interface obvetorUIProtokoll
        Inherits drareLia.abaUIProtokoll
    End Interface

    Public Interface obvetorUIStringCollection
        Inherits drareLia.abaUIStringCollection
    End Interface

End Namespace
