' Routes each launch of the program by its command-line arguments through the application
' framework's events. With no arguments, Startup opens the frmAusgabe window as main form.
' "/Filter:=value" either opens that window pre-filtered or, with a second "/AutoDel" argument,
' runs ConsoleAutoDel and cancels startup. "/k" followed by "/r", "/u" or "/i" and a file
' registers, deregisters or shows file information. StartupNextInstance handles the same "/k"
' forms when a later launch is passed to the running instance, reusing the frmInfo window.
' Shutdown and UnhandledException both remove the temporary context-menu entries when the
' permanent setting is off.
Namespace My
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Shutdown and UnhandledException remove the extension context-menu entries only when this
        ''' is True and My.Settings.bPermanentContextmenuIsSet is False.
        ''' </summary>
        Public bTemporaryContextmenuIsSet As Boolean = False
        ''' <summary>
        ''' Kept after the first "/k /i" launch, so that later forwarded "/i" requests add to this
        ''' window instead of opening another.
        ''' </summary>
        Public frmInfo As frmRegister = Nothing
        Public frmAusgabe As frmAusgabe = Nothing
        Public frmRegisterDialog As frmRegister = Nothing
        Public bUseRegsvr32 As Boolean = True

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            ' And evaluates both operands, so the setting is read on every shutdown.
            If bTemporaryContextmenuIsSet And Not My.Settings.bPermanentContextmenuIsSet Then
                basFunctions.delExtentionContextmenu(False)
            End If
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            basFunctions.checkForPermanentContextmenu()

            If e.CommandLine.Count = 0 Then
                ' The default instance is the one whose menu items checkForPermanentContextmenu set.
                Me.frmAusgabe = My.Forms.frmAusgabe
                My.Application.MainForm = Me.frmAusgabe
            ElseIf e.CommandLine.Count > 0 Then
                Dim sArgument As String = e.CommandLine(0)
                Dim sFile, sOption As String

                If sArgument.StartsWith("/Filter:=") Then
                    ' The value is everything after the last "=": "/Filter:=abc" has its last "="
                    ' at index 8, so Substring(9, 12 - 8 - 1) gives "abc"; "/Filter:=a=b" would
                    ' give only "b".
                    basGlobalDefs.abaFilter = sArgument.Substring(sArgument.LastIndexOf("=") + 1, sArgument.Length - sArgument.LastIndexOf("=") - 1)
                    If e.CommandLine.Count = 1 Then
                        Me.frmAusgabe = My.Forms.frmAusgabe
                        ' Only the interactive window gets the filter wrapped in wildcards and
                        ' lower-cased like the window's own filter ("Abc" becomes "*abc*"); the
                        ' /AutoDel run below receives it unwrapped.
                        basGlobalDefs.abaFilter = String.Format("*{0}*", basGlobalDefs.abaFilter).ToLower
                        Me.frmAusgabe.sFilter = basGlobalDefs.abaFilter
                        My.Application.MainForm = Me.frmAusgabe
                    ElseIf e.CommandLine(1) = "/AutoDel" Then
                        Dim autoDel As New ConsoleAutoDel()
                        autoDel.Filter = basGlobalDefs.abaFilter
                        autoDel.Main()
                        ' Cancelling ends the run after the console pass, so no window is shown.
                        e.Cancel = True
                    End If
                ElseIf sArgument = "/k" Then
                    sOption = e.CommandLine(1)
                    ' FullName turns a relative path into an absolute one before register or
                    ' deregister receive it.
                    sFile = My.Computer.FileSystem.GetFileInfo(e.CommandLine(2)).FullName
                    Select Case sOption
                        Case "/r"
                            basFunctions.register(sFile)
                            e.Cancel = True
                        Case "/u"
                            basFunctions.deregister(sFile)
                            e.Cancel = True
                        Case "/i"
                            frmInfo = New frmRegister()
                            frmInfo.bInfo = True
                            My.Application.MainForm = frmInfo
                            ' addComponentToCBO gets the raw argument, not sFile;
                            ' StartupNextInstance locks the same frmInfo object around its own
                            ' additions.
                            SyncLock frmInfo
                                basFunctions.addComponentToCBO(e.CommandLine(2), True, False)
                                My.Application.MainForm = frmInfo
                            End SyncLock
                            frmInfo.Show()
                    End Select
                Else
                    ' Any first argument other than "/Filter:=…" or "/k" shows resource message
                    ' m013.
                    basFunctions.abaMessage(My.Resources.m013, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            End If
        End Sub

        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            ' Only exactly three arguments are treated as a "/k" request; any other non-zero count
            ' falls through to the m013 message below.
            If e.CommandLine.Count = 3 Then
                If e.CommandLine(0) = "/k" Then
                    Dim sFile As String
                    Dim sOption As String = e.CommandLine(1)
                    sFile = My.Computer.FileSystem.GetFileInfo(e.CommandLine(2)).FullName
                    Select Case sOption
                        Case "/r"
                            basFunctions.register(sFile)
                            ' Registering or deregistering from a forwarded launch leaves the
                            ' running window where it is.
                            e.BringToForeground = False
                            Exit Sub
                        Case "/u"
                            basFunctions.deregister(sFile)
                            e.BringToForeground = False
                            Exit Sub
                        Case "/i"
                            ' The first forwarded "/i" creates and shows the info window; later
                            ' ones only add the component to it.
                            If frmInfo Is Nothing Then
                                frmInfo = New frmRegister()
                                frmInfo.bInfo = True
                                SyncLock frmInfo
                                    basFunctions.addComponentToCBO(e.CommandLine(2), True, False)
                                End SyncLock
                                frmInfo.Show()
                            Else
                                SyncLock frmInfo
                                    basFunctions.addComponentToCBO(e.CommandLine(2), True, False)
                                End SyncLock
                            End If
                            e.BringToForeground = False
                            ' Activating frmInfo directly replaces the framework's
                            ' bring-to-foreground, which would target the main form.
                            frmInfo.Activate()
                            Exit Sub
                    End Select
                End If
            ElseIf e.CommandLine.Count = 0 Then
                ' A plain relaunch with no arguments only points MainForm back at the output
                ' window, if one exists.
                If Me.frmAusgabe IsNot Nothing Then My.Application.MainForm = Me.frmAusgabe
                Exit Sub
            End If

            ' Reached for three arguments not starting with "/k" and for a "/k" request whose
            ' option is not "/r", "/u" or "/i".
            basFunctions.abaMessage(My.Resources.m013, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            If Me.frmAusgabe IsNot Nothing Then My.Application.MainForm = Me.frmAusgabe
        End Sub

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' Same cleanup as on shutdown, so a crash does not leave the temporary menu entries
            ' behind.
            If bTemporaryContextmenuIsSet And Not My.Settings.bPermanentContextmenuIsSet Then
                basFunctions.delExtentionContextmenu(False)
            End If
        End Sub

    End Class
End Namespace
