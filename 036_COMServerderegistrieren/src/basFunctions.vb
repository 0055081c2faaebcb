''' <summary>
''' Registers and unregisters COM server files through regsvr32, deletes COM registration keys under
''' HKEY_CLASSES_ROOT, and adds or removes shell context-menu verbs for .dll and .ocx files.
''' Context-menu state is kept in two places that must agree: the application's temporary and
''' permanent flags, and a per-machine key under HKLM\SOFTWARE that records the user and executable
''' path that installed the verbs. checkForPermanentContextmenu compares that key against the
''' current user and executable and sets the output form's menu items to match. Registry names are
''' checked case-insensitively by uppercasing, sorting and binary-searching them. User messages go
''' through abaMessage, and abaReplace fills their $n placeholders.
''' </summary>
Module basFunctions
    Private Const MODULNAME = "abaBasicFunctions"


    ''' <summary>
    ''' Walks up a registry path until its last segment is a braced GUID, and returns the path up to
    ''' and including that segment. Example: "CLSID\{ABC}\InprocServer32\" loses its trailing
    ''' backslash, "InprocServer32" is not braced, the call recurses on "CLSID\{ABC}" and returns
    ''' it. The path must contain a braced segment. If none is found, the walk reaches a string with
    ''' no backslash and calls Substring with length -1, which throws.
    ''' </summary>
    Function sRightParentKey(ByVal sSubKeyGUID As String) As String

        'Da verwenden wir einen kleinen Trick: Wir splitten den Subkeyname und suchen uns den "spontanen GUID"-Key heraus

        Dim iPos As Integer
        Dim i As Integer

        i = sSubKeyGUID.LastIndexOf("\")
        ' A trailing backslash would make the last segment empty, so it is removed and the split
        ' point is found again.
        If i = sSubKeyGUID.Length - 1 Then
            sSubKeyGUID = sSubKeyGUID.Substring(0, sSubKeyGUID.Length - 1)
            i = sSubKeyGUID.LastIndexOf("\")
        End If

        Dim ssubkey As String = sSubKeyGUID.Substring(i + 1, sSubKeyGUID.Length - i - 1)

        ' A segment counts as a GUID only if it starts with "{" and ends with "}". The content
        ' between the braces is not checked.
        If ssubkey.IndexOf("{") = 0 And ssubkey.IndexOf("}") = ssubkey.Length - 1 Then
            sRightParentKey = sSubKeyGUID
        Else
            sRightParentKey = sRightParentKey(sSubKeyGUID.Substring(0, i))
        End If

    End Function

    ''' <summary>
    ''' Returns everything after the first backslash. This drops the hive name, so
    ''' "HKEY_CLASSES_ROOT\CLSID\{X}" becomes "CLSID\{X}". If there is no backslash, IndexOf gives
    ''' -1, the start becomes 0 and the whole string is returned.
    ''' </summary>
    Function sFindSubKeyName(ByVal sSubKeyPath As String) As String

        Dim iStart As Integer = sSubKeyPath.IndexOf("\") + 1
        Dim iLength As Integer = sSubKeyPath.Length - iStart

        Return sSubKeyPath.Substring(iStart, iLength)

    End Function


    ''' <summary>
    ''' Deletes a whole key tree under HKEY_CLASSES_ROOT. It splits the given path at its last
    ''' backslash into a parent path, which is opened writable, and a final segment, which is
    ''' deleted with all its children. Example: "CLSID\{X}" opens "CLSID" and deletes "{X}".
    ''' </summary>
    Sub delSubKeys(ByVal sNameSubKey As String)

        Dim regPath, regAppTree, regAppTreeName As String
        Dim regDCOM As Microsoft.Win32.RegistryKey
        Dim regDCOMKey As Microsoft.Win32.RegistryKey
        Dim regCLSID As Microsoft.Win32.RegistryKey
        Dim regCLSIDKey As Microsoft.Win32.RegistryKey
        Dim regGUID As Microsoft.Win32.RegistryKey
        Dim regGUIDKey As Microsoft.Win32.RegistryKey


        'Als allererstes geht es darum, den "spontanen GUID" zu finden, da der Rootpfad der CLSID- hier und der AppID/Interface-Keys ist.

        regPath = sNameSubKey
        regAppTree = ""
        regAppTreeName = ""

        If sNameSubKey.Contains("Wow6432Node") = False Then
            ' Both branches give the text before the last backslash, because Length - (Length -
            ' idx) equals idx.
            regAppTree = regPath.Substring(0, regPath.LastIndexOf("\"))
        Else
            regAppTree = regPath.Substring(0, regPath.Length - (regPath.Length - regPath.LastIndexOf("\")))
        End If

        ' Like with no wildcard characters matches only the exact literal. So for any real key
        ' path, the name becomes the text after the last backslash.
        If (regPath Like "CLSID") = False Then
            regAppTreeName = regPath.Substring(regPath.LastIndexOf("\") + 1, regPath.Length - regPath.LastIndexOf("\") - 1)
        ElseIf (regPath Like "Interface") = False Then
            regAppTreeName = regPath.Substring(regPath.LastIndexOf("\") + 1, regPath.Length - regPath.LastIndexOf("\") - 1)
        Else
            regAppTreeName = regPath.Substring(0, regPath.LastIndexOf("\") + 1)
        End If

        regDCOM = Microsoft.Win32.Registry.ClassesRoot
        ' OpenSubKey returns Nothing when the parent is missing. The delete is then skipped
        ' instead of failing.
        regDCOMKey = regDCOM.OpenSubKey(regAppTree, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)


        Try
            If regDCOMKey IsNot Nothing Then
                ' DeleteSubKeyTree throws ArgumentException when the subkey does not exist. That
                ' case is silently ignored below, while permission failures are shown to the user.
                regDCOMKey.DeleteSubKeyTree(regAppTreeName)
            End If
        Catch ex As ArgumentException
            'SubKey could not be deleted
        Catch ex As Security.SecurityException
            MessageBox.Show(ex.Message)
        Catch ex As UnauthorizedAccessException
            MessageBox.Show(ex.Message)
        Finally
            ' Runs on every path, so both handles are released whether or not the delete
            ' succeeded.
            regDCOM.Close()
            If regDCOMKey IsNot Nothing Then regDCOMKey.Close()

            regDCOM = Nothing
            regDCOMKey = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs regsvr32 from the system directory with the quoted file path and blocks until it exits.
    ''' Quoting keeps paths with spaces as a single argument. Without /s, regsvr32 shows its own
    ''' result dialog. It runs only when the application flag bUseRegsvr32 is set, and otherwise it
    ''' only shows a notice.
    ''' </summary>
    Sub register(ByVal sFile As String)
        Dim regsvr As New Process
        Dim regstartinfo As String = Environment.SystemDirectory & "\regsvr32.exe"
        Dim regargument As String

        If My.Application.bUseRegsvr32 = True Then
            regargument = Chr(34) & sFile & Chr(34)
            regsvr.StartInfo.FileName = regstartinfo
            regsvr.StartInfo.Arguments = regargument
            regsvr.Start()
            regsvr.WaitForExit()
        Else
            MessageBox.Show("Bis jetzt ist nur das registrieren über die 'regsvr32.exe' möglich)", "TODO")
        End If
        regsvr.Dispose()

    End Sub

    ''' <summary>
    ''' Same as register, but passes /u first so regsvr32 calls the server's unregister entry point.
    ''' </summary>
    Sub deregister(ByVal sFile As String)
        Dim regsvr As New Process
        Dim regstartinfo As String = Environment.SystemDirectory & "\regsvr32.exe"
        Dim regargument As String

        If My.Application.bUseRegsvr32 = True Then
            regargument = "/u " & Chr(34) & sFile & Chr(34)
            regsvr.StartInfo.FileName = regstartinfo
            regsvr.StartInfo.Arguments = regargument
            regsvr.Start()
            regsvr.WaitForExit()
        Else
            MessageBox.Show("Bis jetzt ist nur das deregistrieren über die 'regsvr32.exe' möglich)", "TODO")
        End If
        regsvr.Dispose()

    End Sub

    ''' <summary>
    ''' Removes the three context-menu verbs from the shell classes that .ocx and .dll currently
    ''' point to. It acts only when a temporary or permanent menu flag is set. With bUser False
    ''' there are no prompts and the answer is taken as Yes. It returns True only after the deletion
    ''' has run.
    ''' </summary>
    Function delExtentionContextmenu(ByVal bUser As Boolean) As Boolean

        Dim regClasses As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim ocx As String
        Dim dll As String
        Dim rc As DialogResult

        ' The default value of an extension key names its file class, and the verbs live under
        ' that class's Shell key.
        ocx = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(".ocx").GetValue("")
        dll = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(".dll").GetValue("")

        If My.Application.bTemporaryContextmenuIsSet = True Or _
                My.Settings.bPermanentContextmenuIsSet = True Then

            If bUser Then rc = abaMessage(My.Resources.m010, "", MessageBoxButtons.YesNo, MessageBoxIcon.Information) _
            Else rc = Windows.Forms.DialogResult.Yes

            ' DialogResult.Yes and MsgBoxResult.Yes share the value 6, so this comparison matches
            ' the Yes answer.
            If rc = MsgBoxResult.Yes Then
                Using ocxShell As Microsoft.Win32.RegistryKey = regClasses.OpenSubKey(ocx & "\Shell", True)
                    ' The one-argument DeleteSubKeyTree throws if a verb is missing. All three
                    ' verbs must therefore exist under both classes, as createExtentionContextmenu
                    ' leaves them.
                    ocxShell.DeleteSubKeyTree("infoCOMServer")
                    ocxShell.DeleteSubKeyTree("regCOMServer")
                    ocxShell.DeleteSubKeyTree("unregCOMServer")
                End Using
                Using dllShell As Microsoft.Win32.RegistryKey = regClasses.OpenSubKey(dll & "\Shell", True)
                    dllShell.DeleteSubKeyTree("infoCOMServer")
                    dllShell.DeleteSubKeyTree("regCOMServer")
                    dllShell.DeleteSubKeyTree("unregCOMServer")
                End Using
                If bUser Then abaMessage(My.Resources.m009, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If
        Else
            If bUser Then abaMessage(My.Resources.m008, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Return False

    End Function

    ''' <summary>
    ''' Prepares and shows the shared register dialog's file picker for several .dll/.ocx files. The
    ''' start folder is the "Shared" folder under the ROOT value of the highest-numbered version
    ''' subkey of a fixed HKLM software key.
    ''' </summary>
    Function showOFDRegistrieren() As DialogResult
        Dim regOLCurrent As Microsoft.Win32.RegistryKey
        Dim sOLCurrentVersion As String
        Dim sOLDirectory As String

        My.Application.frmRegisterDialog.ofdRegistrieren.Reset()
        My.Application.frmRegisterDialog.ofdRegistrieren.Filter = "*.dll; *.ocx|*.dll;*.ocx|Alle Dateien (*.*)|*.*"
        My.Application.frmRegisterDialog.ofdRegistrieren.Multiselect = True

        Try
            regOLCurrent = Microsoft.Win32.Registry.LocalMachine
            regOLCurrent = regOLCurrent.OpenSubKey("SOFTWARE\SAGE\Office Line")
            ' Example: subkeys "7.0" and "8.0" select "8.0", because each name is compared
            ' numerically with CDec against the best one found so far.
            Dim Versions As String() = regOLCurrent.GetSubKeyNames
            sOLCurrentVersion = Versions(0)
            For Each s As String In Versions
                If CDec(s) >= CDec(sOLCurrentVersion) Then sOLCurrentVersion = s
            Next
            sOLDirectory = regOLCurrent.OpenSubKey(sOLCurrentVersion).GetValue("ROOT") + "\Shared"
            My.Application.frmRegisterDialog.ofdRegistrieren.InitialDirectory = sOLDirectory
        Catch
            My.Application.frmRegisterDialog.ofdRegistrieren.InitialDirectory = My.Application.Info.DirectoryPath()
        End Try

        Return My.Application.frmRegisterDialog.ofdRegistrieren.ShowDialog

    End Function

    ''' <summary>
    ''' Writes the info, register and unregister verbs under the Shell key of the .ocx and .dll file
    ''' classes. It does nothing when the temporary flag is already set. It does not set any flag
    ''' itself, so callers must update bTemporaryContextmenuIsSet or bPermanentContextmenuIsSet
    ''' afterwards.
    ''' </summary>
    Function createExtentionContextmenu() As Boolean

        Dim regClasses As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim bOCXExists, bDLLExists, bExtValueOCX, bExtValueDLL As Boolean
        Dim sOCX, sDLL As String
        Dim bOCXinfo, bDLLinfo, bOCXreg, bDLLreg, bOCXunreg, bDLLunreg As Boolean
        Dim sOCXinfo, sDLLinfo, sOCXreg, sDLLreg, sOCXunreg, sDLLunreg As String

        If My.Application.bTemporaryContextmenuIsSet = False Then

            ' An empty default value means the extension has no file class. The names
            ' "ocxfile"/"dllfile" are then used and written back to the extension key further
            ' down.
            bExtValueOCX = Not regClasses.OpenSubKey(".ocx").GetValue("") = ""
            bExtValueDLL = Not regClasses.OpenSubKey(".dll").GetValue("") = ""

            sOCX = IIf(bExtValueOCX = True, regClasses.OpenSubKey(".ocx").GetValue(""), "ocxfile")
            sDLL = IIf(bExtValueDLL = True, regClasses.OpenSubKey(".dll").GetValue(""), "dllfile")


            ' All existence checks run before any write, so the later create/delete decisions
            ' reflect the registry as it was before this call.
            bOCXExists = Not regClasses.OpenSubKey(sOCX) Is Nothing
            bDLLExists = Not regClasses.OpenSubKey(sDLL) Is Nothing

            sOCXinfo = sOCX & "\Shell\infoCOMServer"
            sDLLinfo = sDLL & "\Shell\infoCOMServer"
            sOCXreg = sOCX & "\Shell\regCOMServer"
            sDLLreg = sDLL & "\Shell\regCOMServer"
            sOCXunreg = sOCX & "\Shell\unregCOMServer"
            sDLLunreg = sDLL & "\Shell\unregCOMServer"

            bOCXinfo = Not regClasses.OpenSubKey(sOCXinfo) Is Nothing
            bDLLinfo = Not regClasses.OpenSubKey(sDLLinfo) Is Nothing
            bOCXreg = Not regClasses.OpenSubKey(sOCXreg) Is Nothing
            bDLLreg = Not regClasses.OpenSubKey(sDLLreg) Is Nothing
            bOCXunreg = Not regClasses.OpenSubKey(sOCXunreg) Is Nothing
            bDLLunreg = Not regClasses.OpenSubKey(sDLLunreg) Is Nothing

            'New Infotext-Entries should be created

            If bExtValueOCX = False Then regClasses.OpenSubKey(".ocx", True).SetValue("", sOCX)
            If bOCXExists = False Then
                regClasses.CreateSubKey(sOCX)
                ' A newly created class gets the description "OCX". The .dll class below gets the
                ' same text.
                regClasses.OpenSubKey(sOCX, True).SetValue("", "OCX")
            End If

            ' An existing verb is deleted with its whole subtree and then rebuilt, so a stale
            ' command from an earlier install never survives.
            If bOCXinfo = True Then regClasses.OpenSubKey(sOCX & "\Shell", True).DeleteSubKeyTree("infoCOMServer")
            regClasses.CreateSubKey(sOCXinfo & "\command")
            regClasses.OpenSubKey(sOCXinfo, True).SetValue("", "Dateiinformationen")
            ' The info verb starts this executable with "/k /i" and the clicked file. The shell
            ' replaces %1 with the file path.
            regClasses.OpenSubKey(sOCXinfo & "\command", True).SetValue("", """" & Application.ExecutablePath & """ /k /i " & """%1""")
            If bOCXreg = True Then regClasses.OpenSubKey(sOCX & "\Shell", True).DeleteSubKeyTree("regCOMServer")
            regClasses.CreateSubKey(sOCXreg & "\command")
            regClasses.OpenSubKey(sOCXreg, True).SetValue("", "COM-Server registrieren")
            ' The register verb calls regsvr32 directly, so it works without this program running.
            ' The unregister verb adds /u.
            regClasses.OpenSubKey(sOCXreg & "\command", True).SetValue("", Environment.SystemDirectory & "/regsvr32.exe ""%1""")
            If bOCXunreg = True Then regClasses.OpenSubKey(sOCX & "\Shell", True).DeleteSubKeyTree("unregCOMServer")
            regClasses.CreateSubKey(sOCXunreg & "\command")
            regClasses.OpenSubKey(sOCXunreg, True).SetValue("", "COM-Server deregistrieren")
            regClasses.OpenSubKey(sOCXunreg & "\command", True).SetValue("", Environment.SystemDirectory & "/regsvr32.exe /u ""%1""")


            If bExtValueDLL = False Then regClasses.OpenSubKey(".dll", True).SetValue("", sDLL)
            If bDLLExists = False Then
                regClasses.CreateSubKey(sDLL)
                regClasses.OpenSubKey(sDLL, True).SetValue("", "OCX")
            End If

            If bDLLinfo = True Then regClasses.OpenSubKey(sDLL & "\Shell", True).DeleteSubKeyTree("infoCOMServer")
            regClasses.CreateSubKey(sDLLinfo & "\command")
            regClasses.OpenSubKey(sDLLinfo, True).SetValue("", "Dateiinformationen")
            regClasses.OpenSubKey(sDLLinfo & "\command", True).SetValue("", """" & Application.ExecutablePath & """ /k /i " & """%1""")
            If bDLLreg = True Then regClasses.OpenSubKey(sDLL & "\Shell", True).DeleteSubKeyTree("regCOMServer")
            regClasses.CreateSubKey(sDLLreg & "\command")
            regClasses.OpenSubKey(sDLLreg, True).SetValue("", "COM-Server registrieren")
            regClasses.OpenSubKey(sDLLreg & "\command", True).SetValue("", Environment.SystemDirectory & "/regsvr32.exe ""%1""")
            If bDLLunreg = True Then regClasses.OpenSubKey(sDLL & "\Shell", True).DeleteSubKeyTree("unregCOMServer")
            regClasses.CreateSubKey(sDLLunreg & "\command")
            regClasses.OpenSubKey(sDLLunreg, True).SetValue("", "COM-Server deregistrieren")
            regClasses.OpenSubKey(sDLLunreg & "\command", True).SetValue("", Environment.SystemDirectory & "/regsvr32.exe /u ""%1""")

            Return True
        Else
            ' Nothing converted to Boolean is False.
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Writes a string value to the application's key under HKLM\SOFTWARE. CreateSubKey first
    ''' creates the key if needed, or opens it if it already exists. Both steps need write access to
    ''' HKLM.
    ''' </summary>
    Sub setAppRegistryValue(ByVal sValueName As String, ByVal sValue As String)

        Dim regLocalMachine As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        regLocalMachine.OpenSubKey("SOFTWARE", True).CreateSubKey("belnetor GmbH\COM-Server")
        regLocalMachine = regLocalMachine.OpenSubKey("SOFTWARE\belnetor GmbH\COM-Server", True)
        regLocalMachine.SetValue(sValueName, sValue)

    End Sub

    Sub delAppRegistryValue(ByVal sValueName As String)

        Dim regLocalMachine As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        regLocalMachine = regLocalMachine.OpenSubKey("SOFTWARE\belnetor GmbH\COM-Server", True)
        ' DeleteValue with one argument throws when the value is absent, so the value must have
        ' been written before.
        regLocalMachine.DeleteValue(sValueName)

    End Sub

    ''' <summary>
    ''' Sets the output form's three context-menu items from the saved permanent-menu state. Without
    ''' a permanent menu, adding is allowed. If another user installed it, all three items are
    ''' disabled. If the same user installed it from another executable path, the user may re-point
    ''' the verbs to this executable.
    ''' </summary>
    Sub checkForPermanentContextmenu()
        'Fragen ob permanenter extention
        'Key in App-Registry existiert?
        Dim regLocalMachine As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
        Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot

        If bIsPermanentContextmenuSet() = False Then
            frmAusgabe.menAddExtention.Enabled = True
            frmAusgabe.menAddPermanentExtention.Enabled = True
            frmAusgabe.menDelExtention.Enabled = False
        Else
            frmAusgabe.menAddExtention.Enabled = False
            frmAusgabe.menAddPermanentExtention.Enabled = False
            frmAusgabe.menDelExtention.Enabled = True

            Dim sUser As String = regLocalMachine.OpenSubKey("SOFTWARE\belnetor GmbH\COM-Server").GetValue("sUser")
            ' The user name is compared case-insensitively. A different installer locks this user
            ' out of all three menu actions.
            If String.Compare(sUser, My.User.Name, True) <> 0 Then
                abaMessage(abaReplace(My.Resources.m011, sUser), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                frmAusgabe.menAddExtention.Enabled = False
                frmAusgabe.menAddPermanentExtention.Enabled = False
                frmAusgabe.menDelExtention.Enabled = False
            Else
                Dim sPath As String = regLocalMachine.OpenSubKey("SOFTWARE\belnetor GmbH\COM-Server").GetValue("sPath")

                ' A path mismatch means the verbs call an executable other than this one.
                If String.Compare(sPath, Application.ExecutablePath, True) <> 0 Then
                    Dim rc As DialogResult = abaMessage(abaReplace(My.Resources.m012, sPath), "", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                    If rc = MsgBoxResult.Yes Then
                        ' Accepting rebuilds the verbs for this executable, switches from a
                        ' temporary to a permanent menu, and rewrites both stored values so the
                        ' next check sees a match.
                        createExtentionContextmenu()
                        My.Application.bTemporaryContextmenuIsSet = False
                        My.Settings.bPermanentContextmenuIsSet = True

                        setAppRegistryValue("sPath", Application.ExecutablePath)
                        setAppRegistryValue("sUser", My.User.Name)
                        frmAusgabe.menAddExtention.Enabled = False
                        frmAusgabe.menAddPermanentExtention.Enabled = False
                        frmAusgabe.menDelExtention.Enabled = True
                        abaMessage(abaReplace(My.Resources.m007, "Permanentes"), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        frmAusgabe.menAddExtention.Enabled = False
                        frmAusgabe.menAddPermanentExtention.Enabled = False
                        frmAusgabe.menDelExtention.Enabled = False
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' True only when the application key exists and both sUser and sPath hold non-empty values.
    ''' </summary>
    Function bIsPermanentContextmenuSet() As Boolean
        'Looks for Registry-Key HKLM\SOFTWARE\belnetor GmbH\COM-Server and returns True if all neccessary objects exists

        Dim regLocalMachine As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine


        If bRegistryKeyExitst(regLocalMachine, "SOFTWARE\belnetor GmbH\COM-Server") = False Then Return False

        ' Returns False when sUser or sPath is missing or empty. Both values are needed for
        ' True.
        If bIsRegistryValueSet(regLocalMachine.OpenSubKey("SOFTWARE\belnetor GmbH\COM-Server"), "sUser") = False Or _
            bIsRegistryValueSet(regLocalMachine.OpenSubKey("SOFTWARE\belnetor GmbH\COM-Server"), "sPath") = False Then Return False

        Return True

    End Function



    ''' <summary>
    ''' Checks existence one segment at a time, without opening the full path at once. The first
    ''' segment is looked up among mainkey's subkey names, and the rest is checked recursively under
    ''' the opened first segment. Example: "SOFTWARE\X\Y" checks "SOFTWARE", then "X\Y" under it.
    ''' </summary>
    Function bRegistryKeyExitst(ByVal mainkey As Microsoft.Win32.RegistryKey, ByVal subkey As String) As Boolean
        'Diese Funktion gibt zurück, ob ein angegebener Registry-Key vorhanden ist oder nicht.

        Dim intIndexOfBackslash As Integer
        Dim blnContainsBackslash As Boolean
        Dim keyMain As String, subKeySub As String 'benötigt für rekursiven Funktionsaufruf
        Dim arrGetKeys() As String
        Dim arrIndex As Integer

        intIndexOfBackslash = subkey.IndexOf("\"c)
        blnContainsBackslash = intIndexOfBackslash >= 0
        If blnContainsBackslash Then
            keyMain = subkey.Substring(0, subkey.IndexOf("\"c))
            subKeySub = subkey.Substring(intIndexOfBackslash + 1)
            Try
                ' And, unlike AndAlso, evaluates both calls even when the first one returns False.
                bRegistryKeyExitst = bRegistryKeyExitst(mainkey, keyMain) And bRegistryKeyExitst(mainkey.OpenSubKey(keyMain), subKeySub)
            Catch ex As ArgumentNullException
                bRegistryKeyExitst = False
            End Try
            Exit Function
        ElseIf mainkey Is Nothing Then
            ' A missing key reached during recursion leaves the function with the default result
            ' False.
            Exit Function
        Else
            arrGetKeys = mainkey.GetSubKeyNames

            For arrIndex = 0 To arrGetKeys.Length - 1
                ' Uppercasing and then sorting makes the binary search case-insensitive, matching
                ' how registry names compare.
                arrGetKeys(arrIndex) = arrGetKeys(arrIndex).ToUpper
            Next
            Array.Sort(arrGetKeys)

            If Array.BinarySearch(arrGetKeys, subkey.ToUpper) < 0 Then Return False Else Return True

        End If

    End Function

    ''' <summary>
    ''' Returns True only when the named value exists and is neither Nothing nor an empty string.
    ''' The name lookup is case-insensitive.
    ''' </summary>
    Function bIsRegistryValueSet(ByVal regkey As Microsoft.Win32.RegistryKey, ByVal valuename As String) As Boolean
        'Diese Funktion gibt zurück, ob ein Registry-Value existiert oder nicht.

        Dim IndexValueName As Integer
        Dim arrGetValues() As String
        Dim arrIndex As Integer

        'Bitte achten: Keine Rekursion, da der Value immer in einem Ordner liegen muss/soll

        arrGetValues = regkey.GetValueNames

        For arrIndex = 0 To arrGetValues.Length - 1
            arrGetValues(arrIndex) = arrGetValues(arrIndex).ToUpper
        Next
        Array.Sort(arrGetValues)

        ' A name that is not found gives a negative index. Reading the array at that index then
        ' throws, and the Catch turns this into False.
        IndexValueName = Array.BinarySearch(arrGetValues, valuename.ToUpper)

        Try
            ' The uppercased name is passed to GetValue, which works because registry value names
            ' are not case-sensitive.
            If regkey.GetValue(arrGetValues(IndexValueName)) = Nothing Or regkey.GetValue(arrGetValues(IndexValueName)) = "" Then
                Return False
            Else
                Return True
            End If
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Replaces the placeholders $1, $2 and so on with the arguments in order. Example: "Pfad: $1"
    ''' with "C:\a.dll" gives "Pfad: C:\a.dll". Placeholders without a matching argument remain in
    ''' the text.
    ''' </summary>
    Function abaReplace(ByVal Text As String, ByVal ParamArray args() As String) As String

        Dim i As Integer

        For i = 0 To args.Length - 1
            Text = Replace(Text, "$" & (i + 1).ToString, args(i))
        Next i

        Return Text

    End Function

    Function abaMessage(ByVal messageBoxText As String, Optional ByVal caption As String = "", Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Information) As DialogResult

        ' Resource texts use "|" for a line break and "~" for a tab, so they are stored on one
        ' line and expanded here.
        messageBoxText = Replace(messageBoxText, "|", vbCr & vbLf)
        messageBoxText = Replace(messageBoxText, "~", vbTab)

        If caption = "" Then caption = My.Application.Info.ProductName

        Return MessageBox.Show(messageBoxText, caption, buttons, icon)
    End Function


    ''' <summary>
    ''' Adds a COMFileInfo for the file to the file list of either the info form (bInfo True) or the
    ''' register dialog. The explicit flag adds it without checking for duplicates. The object is
    ''' built before the duplicate check, so it is constructed even when it is not added.
    ''' </summary>
    Sub addComponentToCBO(ByVal sFilename As String, Optional ByVal bInfo As Boolean = False, Optional ByVal explicit As Boolean = False)
        Dim bFileExists As Boolean = False

        Dim ocfi As New COMFileInfo(sFilename)

        If explicit Then
            If bInfo Then
                My.Application.frmInfo.cboDLLs.Items.Add(ocfi)
            Else
                My.Application.frmRegisterDialog.cboDLLs.Items.Add(ocfi)
            End If
        Else
            If bInfo Then
                For Each itm As COMFileInfo In My.Application.frmInfo.cboDLLs.Items
                    ' Compares against each listed file's full path, ignoring case.
                    If String.Compare(sFilename, My.Computer.FileSystem.GetFileInfo(itm.File).FullName, True) = 0 Then
                        bFileExists = True
                    End If
                Next

                If bFileExists = False Then
                    My.Application.frmInfo.cboDLLs.Items.Add(ocfi)
                End If
            Else
                For Each itm As COMFileInfo In My.Application.frmRegisterDialog.cboDLLs.Items
                    If String.Compare(sFilename, My.Computer.FileSystem.GetFileInfo(itm.File).FullName, True) = 0 Then
                        bFileExists = True
                    End If
                Next

                If bFileExists = False Then
                    My.Application.frmRegisterDialog.cboDLLs.Items.Add(ocfi)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the exception's message, stack trace and source with the caller's buttons, then asks
    ''' whether to continue. No executes Stop, which breaks into the debugger.
    ''' </summary>
    Function CatchException(ByVal ex As Exception, Optional ByVal title As String = "", Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        Dim rc As MsgBoxResult
        Dim s As String = String.Empty

        Try
            If title = String.Empty Then title = My.Application.Info.Title
            s = String.Format("Message: {0}" & Environment.NewLine & "StackTrace: {1}" & Environment.NewLine & "Source: {2}", _
                              ex.Message, ex.StackTrace, ex.Source)

            Beep()
            rc = MsgBox(s, buttons + MsgBoxStyle.Exclamation, title)
            If MsgBox("Programm '" & title & "' weiter fortsetzen ?" & Environment.NewLine & "(Nein = Stop)", MsgBoxStyle.Critical + MsgBoxStyle.YesNo, ex.Source) = MsgBoxResult.No Then
                Stop
            End If

            ' Ignore returns the answer, and Retry stops first and then returns it. Any other
            ' answer leaves through Exit Function and returns the enum's default value, not the
            ' button pressed.
            Select Case rc
                Case MsgBoxResult.Ignore
                Case MsgBoxResult.Retry
                    Stop
                Case Else
                    Exit Function
            End Select

            Return rc
        Catch eEx As Exception
            Return MsgBox("Ein unbekannter Fehler ist in der Fehlerbehandlungsroutine ""CatchException"" " _
                & "aufgetreten!" & Environment.NewLine & Err.Number & " " & eEx.Message, MsgBoxStyle.Exclamation, _
                title)
        End Try

    End Function

    Sub writeLog(ByVal message As String)
        Dim tempFolder As String = System.IO.Path.GetTempPath
        ' The file is opened with append set to False, so each call replaces the whole log with
        ' the latest message.
        Dim logFile As New System.IO.StreamWriter(tempFolder & "COMServerTool-Log.txt", False)

        logFile.Write(message)
        logFile.Close()
    End Sub

    ''' <summary>
    ''' Writes an empty builder, which leaves the log file in the temp folder existing but empty.
    ''' </summary>
    Sub writeLog()
        Dim s As New System.Text.StringBuilder

        writeLog(s.ToString())
    End Sub
End Module
