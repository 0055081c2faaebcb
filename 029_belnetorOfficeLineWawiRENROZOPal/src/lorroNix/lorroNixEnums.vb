' The lorroNix type library's enums and the event delegate the facade names but the embedded part
' above lacks, as plain .NET types.
Namespace Global.lorroNix

    ''' <summary>
    ''' bAbort is ByRef, so a Progress handler can write True back to whoever raised the event. The
    ''' process counters are Short and the tick counters Integer.
    ''' </summary>
    Public Delegate Sub __IPalInvManager_ProgressEventHandler(ByVal nProcess As Short, ByVal nProcesses As Short, ByVal lTick As Integer, ByVal lTicks As Integer, ByVal sCurrentStatus As String, ByRef bAbort As Boolean)

    ''' <summary>
    ''' NONE (0) is the default Sort argument of abaPaletten.ToPalPosReferenceCollection.
    ''' </summary>
    Public Enum PalettenPosRefSortModeEnum
        NONE = 0
        FIFO = 1
        LIFO = 2
        MengeAufsteigend = 3
        MengeAbsteigend = 4
    End Enum

    ''' <summary>
    ''' SortPalettenByNVE (0) is the default second key in abaPaletten.sortBy.
    ''' </summary>
    Public Enum SortPaletten
        SortPalettenByNVE = 0
        SortPalettenByHerstellungsdatum = 1
        SortPalettenByLagerplatz = 2
    End Enum

    Public Enum aoAbfBereichEnum
        aoAbfVerkauf = 0
        aoAbfEinkauf = 1
        aoAbfLager = 2
        aoAbfProduktion = 3
    End Enum

    Public Enum aoAbfLadungstraegerVerursacher
        aoLtVerursacherPalette = 0
        aoLtVerursacherBeleg = 1
        aoLtVerursacherManuell = 2
    End Enum

    Public Enum Ladungstraegertyp
        Ladungstraeger = 0
        Lagentrenner = 1
    End Enum

    Public Enum LadungstraegerBerechnungsart
        JePalette = 0
        JeLage = 1
        Manuell = 2
    End Enum

    Public Enum OnlineKommissionierungModus
        Keine = 0
        Online = 1
        Vorkommissionierung = 2
    End Enum

    Public Enum PalLagerWirkung
        Keine = 0
        Zugang = 1
        ''' <summary>
        ''' Abgang is -1, so stored values are signed and do not run 0 to 3. Sorting by value puts
        ''' Abgang before Keine.
        ''' </summary>
        Abgang = -1
        Umbuchung = 2
    End Enum

    Public Enum PalettenBestandCheck
        Keine = 0
        Warnung = 1
        Fehler = 2
    End Enum

End Namespace
