' Decides whether the registry search must also cover the 32-bit view, judging by whether
' HKEY_CLASSES_ROOT\WOW6432NODE\CLSID can be opened. The console variant maps that test straight
' to Bit64 or Bit32. The dialog variant compares the test with the shared flags bOs64Bit and
' bOs32Bit, asks the user when they disagree, and may change those flags; searchGuid then reads
' the flags to pick its key list.
Imports COM_Server_deregistrieren.basEnum
Imports Microsoft.Win32
Module basOSFunctions
    Function checkOsArchitectureConsole() As ReturnValueOsArchitecture
        Dim bWow64Req As Boolean
        Dim regKey As RegistryKey
        regKey = Registry.ClassesRoot
        Try
            bWow64Req = Not regKey.OpenSubKey("WOW6432NODE\CLSID") Is Nothing
        Catch SecEx As System.Security.SecurityException
            ' Leaving here returns the enum's default value rather than an explicit Bit32 or
            ' Bit64.
            Exit Function
        End Try
        If bWow64Req = False Then
            Return ReturnValueOsArchitecture.Bit32
        Else
            Return ReturnValueOsArchitecture.Bit64
        End If
    End Function
    Function checkOsArchitecture() As ReturnValueArchitectureQuestion
        Dim bWow64Req As Boolean
        Dim regKey As RegistryKey
        Dim sMessage As String
        regKey = Registry.ClassesRoot
        Try
            bWow64Req = Not regKey.OpenSubKey("WOW6432NODE\CLSID") Is Nothing
        Catch SecEx As System.Security.SecurityException
            sMessage = My.Resources.m003
            abaMessage(abaReplace(sMessage, "HKEY_CLASSES_ROOT\WOW6432NODE\CLSID"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Function
        End Try
        ' If neither flag is set, no branch assigns a result, so the enum's default value is
        ' returned.
        If bOs64Bit = True Then
            If bWow64Req = False Then
                sMessage = My.Resources.m004
                Select Case abaMessage(sMessage, "", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    Case DialogResult.Yes
                        ' Yes adopts the registry's verdict and switches to 32-bit. No keeps
                        ' 64-bit but reports problem, which callSearchReferenzes_NEW handles like
                        ' ok except that it opens Interface.
                        bOs32Bit = True
                        bOs64Bit = False
                        checkOsArchitecture = ReturnValueArchitectureQuestion.ok
                    Case DialogResult.No
                        bOs64Bit = True
                        checkOsArchitecture = ReturnValueArchitectureQuestion.problem
                    Case DialogResult.Cancel
                        checkOsArchitecture = ReturnValueArchitectureQuestion.cancel
                End Select
            Else
                checkOsArchitecture = ReturnValueArchitectureQuestion.ok
            End If
        ElseIf bOs32Bit = True Then
            If bWow64Req = True Then
                sMessage = My.Resources.m005
                Select Case abaMessage(sMessage, "", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    Case DialogResult.Yes
                        ' Yes sets bOs64Bit here without clearing bOs32Bit. searchGuid tests
                        ' bOs64Bit first, so the 64-bit key list is used.
                        bOs64Bit = True
                        checkOsArchitecture = ReturnValueArchitectureQuestion.ok
                    Case DialogResult.No
                        bOs32Bit = True
                        checkOsArchitecture = ReturnValueArchitectureQuestion.problem
                    Case DialogResult.Cancel
                        checkOsArchitecture = ReturnValueArchitectureQuestion.cancel
                End Select
            Else
                checkOsArchitecture = ReturnValueArchitectureQuestion.ok
            End If
        End If
    End Function
End Module
