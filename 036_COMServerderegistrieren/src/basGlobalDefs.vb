''' <summary>
''' Holds program-wide shared state: a filter string, two Boolean flags and a TypeLibEntryCol.
''' </summary>
Module basGlobalDefs


    Public abaFilter As String
    Public bOs32Bit As Boolean
    Public bOs64Bit As Boolean
    Public goLstTypeLibraryCol As TypeLibEntryCol


End Module
