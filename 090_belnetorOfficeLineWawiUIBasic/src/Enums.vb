Namespace belnetor.OfficeLine.Wawi.UI.Basic

    ''' <summary>Level of a log entry; drareLia.UITraceLevel carries the same values.</summary>
    Public Enum TraceLevel
        Info = 0
        Warning = 1
        [Error] = 2
    End Enum

    ''' <summary>The programs that keep import definitions (stored as ProgrammID); drareLia.SECURITY_APPS carries the same values.</summary>
    Public Enum SecurityApp
        UiAdressen = 1
        UiAbsatz = 2
    End Enum

    ''' <summary>Kind of a log; drareLia.UIProtokollTypen carries the same values.</summary>
    Public Enum ProtokollTyp
        Import = 1
    End Enum

End Namespace
