''' <summary>
''' Groups UInt16 enums for architecture-check results and application and window states; the state
''' values are powers of two, so they could combine as bits.
''' </summary>
Public Class basEnum

    Private gCurrentStateFormAusgabe As CurrentStateFormAusgabe = CurrentStateFormAusgabe.works

    Public Enum ReturnValueOsArchitecture As UInt16
        Bit32 = 1
        Bit64 = 2
        ''' <summary>
        ''' Zero is the value of an unassigned variable of this type.
        ''' </summary>
        undefined = 0
    End Enum

    Public Enum ReturnValueArchitectureQuestion As UInt16
        ok = 1
        problem = 2
        cancel = 4
    End Enum

    Public Enum CurrentStateApplication As UInt16
        runs = 1
        down = 2
        working = 4
        wait = 8

    End Enum

    Public Enum CurrentStateFormAusgabe As UInt16
        open = 1
        close = 2
        works = 4
        wait = 8
    End Enum

    Public Enum CurrentStateFormRegister As UInt16
        open = 1
        close = 2
        works = 4
        wait = 8
        register = 16
        info = 32
    End Enum

End Class
