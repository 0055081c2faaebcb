' The belviMex type library's enums and event delegates, as plain .NET types.
Namespace belviMex

    Public Delegate Sub __EtikettenJob_PaletteCreatedEventHandler(ByVal sVersandeinheit As String, ByVal nBelegJahr As Short)
    Public Delegate Sub __IVerarbeitenJob_ProgressEventHandler(ByVal lTick As Integer, ByVal lTicks As Integer, ByVal sText As String, ByRef bCancel As Boolean)

    Public Interface __EtikettenJob
    End Interface

    Public Interface __IVerarbeitenJob
    End Interface

End Namespace
