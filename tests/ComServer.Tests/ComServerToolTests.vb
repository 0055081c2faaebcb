' The type library and class below are what the regsvr32 test registers: this assembly acts as a COM server.
<Assembly: Guid("6C0B9A4E-3D2F-4E1A-9B8C-7A6D5E4F3C21")>
<Assembly: System.Reflection.AssemblyVersion("1.0.0.0")>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Only the attributes of this empty class matter: the register test expects its fixed CLSID to get
''' a ProgId subkey holding this ProgId after regsvr32 runs, and expects that CLSID key to be gone
''' again after deregistering.
''' </summary>
<ComVisible(True), Guid("0F1E2D3C-4B5A-4968-8776-A5B4C3D2E1F0"), ProgId("ComServerTests.DemoServer")>
Public Class DemoServer
End Class

Public Class ComServerToolTests
    ''' <summary>
    ''' LibGuid is the library the tests search for and delete; the three references below each
    ''' point back to it through a TypeLib subkey.
    ''' </summary>
    Const LibGuid As String = "{D1E2F3A4-2222-3333-4444-55555555ABCD}"
    Const ClsidRef As String = "CLSID\{AAAAAAAA-0000-0000-0000-00000000000A}"
    Const InterfaceRef As String = "Interface\{BBBBBBBB-0000-0000-0000-00000000000B}"
    Const WowClsidRef As String = "Wow6432Node\CLSID\{CCCCCCCC-0000-0000-0000-00000000000C}"
    ''' <summary>
    ''' OtherLib has no reference pointing to it and must survive every deletion, which shows that
    ''' only the selected library is removed.
    ''' </summary>
    Const OtherLib As String = "TypeLib\{99999999-2222-3333-4444-555555555555}"

    ''' <summary>
    ''' Runs once per test class before any registry access. Deleting the folder first means no keys
    ''' from an earlier run are left in the registry files.
    ''' </summary>
    Shared Sub New()
        ' Mono keeps HKEY_CLASSES_ROOT/HKEY_LOCAL_MACHINE in files under this folder.
        Dim store As String = IO.Path.Combine(IO.Path.GetTempPath(), "ComServer.Tests-registry")
        If IO.Directory.Exists(store) Then IO.Directory.Delete(store, True)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store)
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from this same registry.
    ''' DeleteSubKeyTree with False does not throw when a key is missing. Tests run one at a time
    ''' because the assembly disables parallelization, which they need since they share one
    ''' registry.
    ''' </summary>
    Sub New()
        Dim cr As RegistryKey = Registry.ClassesRoot
        For Each sKey In {"TypeLib", "CLSID", "Interface", "Wow6432Node", ".dll", ".ocx", "dllfile", "ocxfile", "ComServerTests.DemoServer"}
            cr.DeleteSubKeyTree(sKey, False)
        Next
        cr.CreateSubKey("TypeLib\" & LibGuid & "\1.0").SetValue("", "DemoLib Typbibliothek")
        cr.CreateSubKey("TypeLib\" & LibGuid & "\1.0\0\win32").SetValue("", "/opt/demo/demolib.dll")
        ' Only version 2.1 with a name is written and no win32 path, so the library is listed but
        ' has no file.
        cr.CreateSubKey(OtherLib & "\2.1").SetValue("", "Andere Bibliothek")
        ' One reference each in CLSID, Interface and the Wow6432Node view, all named "DemoLib";
        ' the search has to find all three.
        For Each sRef In {ClsidRef, InterfaceRef, WowClsidRef}
            cr.CreateSubKey(sRef).SetValue("", "DemoLib")
            cr.CreateSubKey(sRef & "\TypeLib").SetValue("", LibGuid)
        Next
        ' An empty Interface node in the Wow6432Node view. Two tests delete it to show that the
        ' search skips a view node that is missing.
        cr.CreateSubKey("Wow6432Node\Interface")
        cr.CreateSubKey(".dll").SetValue("", "dllfile")
        ' The default value of .ocx is left empty. The context menu test expects "ocxfile" there
        ' afterwards, so createExtentionContextmenu has to fill it in.
        cr.CreateSubKey(".ocx").SetValue("", "")
        ' The filter is a shared field, so it is reset here; otherwise a filter set by one test
        ' would carry over into the next.
        basGlobalDefs.abaFilter = Nothing
    End Sub

    Shared Function Exists(sKey As String) As Boolean
        Return Registry.ClassesRoot.OpenSubKey(sKey) IsNot Nothing
    End Function

    <Fact>
    Sub WindowListsTheTypeLibrariesFilteredByTheCommandLineFilter()
        basGlobalDefs.abaFilter = "*demolib*"
        Dim frm As New frmAusgabe()
        frm.Show()
        ' Lets the messages queued by Show be handled, so the list is filled before the test reads
        ' it.
        Application.DoEvents()
        Try
            ' The lower-case pattern matches "DemoLib", so the filter ignores case. Clearing the
            ' filter lists both libraries in name order, with "Andere" before "DemoLib".
            Assert.Equal({"DemoLib Typbibliothek (Ver 1.0)"}, frm.ListViewTypeLib.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

            frm.cmdDelFilter.PerformClick()
            Assert.Equal({"Andere Bibliothek (Ver 2.1)", "DemoLib Typbibliothek (Ver 1.0)"}, frm.ListViewTypeLib.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Finally
            ' Closing the form in Finally keeps a failed assert from leaving it open for later
            ' tests.
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Without a filter both libraries are listed, and the tree's root gets one child per checked
    ''' library. Item 1 is DemoLib because items are in name order, and its node shows the GUID in
    ''' lower case with braces.
    ''' </summary>
    <Fact>
    Sub UncheckingSelectAllClearsEveryEntryAndItemChecksRebuildTheTreeAgain()
        Dim frm As New frmAusgabe()
        frm.Show()
        Application.DoEvents()
        Try
            frm.chkSelectAll.Checked = True
            Assert.Equal(2, frm.ListViewTypeLib.CheckedItems.Count)
            Assert.Equal(2, frm.treeTypeLibEntry.Nodes(0).Nodes.Count)

            frm.chkSelectAll.Checked = False
            Assert.Equal(0, frm.ListViewTypeLib.CheckedItems.Count)
            Assert.Equal(0, frm.treeTypeLibEntry.Nodes(0).Nodes.Count)

            frm.ListViewTypeLib.Items(1).Checked = True
            Assert.Equal({LibGuid.ToLower()}, frm.treeTypeLibEntry.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Selects only the entries whose text starts with "DemoLib", then sets 64-bit on and 32-bit
    ''' off before searching with the "ok" answer. Two tests share this helper.
    ''' </summary>
    Shared Function SearchDemoLib() As RegistrySubKeyCol
        Dim col As TypeLibEntryCol = New ConsoleAutoDel().getTypeLibraries4Console()
        For Each entry As TypeLibEntry In col
            entry.IsSelected = entry.ToString().StartsWith("DemoLib")
        Next
        basGlobalDefs.bOs64Bit = True
        basGlobalDefs.bOs32Bit = False
        Return callSearchReferenzes_NEW(col, basEnum.ReturnValueArchitectureQuestion.ok)
    End Function

    <Fact>
    Sub SearchFindsReferencesInBothViewsAndDeletingThemLeavesOtherLibraries()
        Dim found As RegistrySubKeyCol = SearchDemoLib()
        Dim keys = found.Select(Function(k) sFindSubKeyName(k.Key).ToUpper()).ToList()
        ' Assert.Equal compares in order: the Wow6432Node CLSID first, then CLSID, Interface and
        ' last the library's own TypeLib key. Both sides are upper-cased so that case differences
        ' in key names do not matter.
        Assert.Equal({WowClsidRef, ClsidRef, InterfaceRef, "TypeLib\" & LibGuid}.Select(Function(k) k.ToUpper()), keys)

        For Each k In found
            delSubKeys(sFindSubKeyName(k.Key))
        Next
        ' The referencing keys are gone, while the CLSID parent and OtherLib remain, so each
        ' deletion removes only the named subtree.
        Assert.False(Exists(ClsidRef) Or Exists(InterfaceRef) Or Exists(WowClsidRef) Or Exists("TypeLib\" & LibGuid))
        Assert.True(Exists("CLSID") And Exists(OtherLib))
    End Sub

    <Fact>
    Sub SearchSkipsAMissingViewNodeAndFindsReferencesWithoutName()
        ' Removes the view node and the default name of the CLSID reference. The expected list is
        ' unchanged, so the reference is still found through its TypeLib subkey alone.
        Registry.ClassesRoot.DeleteSubKeyTree("Wow6432Node\Interface")
        Registry.ClassesRoot.OpenSubKey(ClsidRef, True).DeleteValue("")
        Dim found As RegistrySubKeyCol = SearchDemoLib()
        Assert.Equal({WowClsidRef, ClsidRef, InterfaceRef, "TypeLib\" & LibGuid}.Select(Function(k) k.ToUpper()), found.Select(Function(k) sFindSubKeyName(k.Key).ToUpper()))
    End Sub

    <Fact>
    Sub AutoDelDeletesTheFilteredLibraryWithItsReferences()
        Dim autoDel As New ConsoleAutoDel()
        autoDel.Filter = "DemoLib"
        ' With Filter set, Main searches and deletes in one pass without showing a form.
        autoDel.Main()

        Assert.False(Exists(ClsidRef) Or Exists(InterfaceRef) Or Exists(WowClsidRef) Or Exists("TypeLib\" & LibGuid))
        Assert.True(Exists(OtherLib))
    End Sub

    <Fact>
    Sub AutoDelSkipsAMissingViewNodeAndDeletesReferencesWithoutName()
        Registry.ClassesRoot.DeleteSubKeyTree("Wow6432Node\Interface")
        Registry.ClassesRoot.OpenSubKey(ClsidRef, True).DeleteValue("")
        Dim autoDel As New ConsoleAutoDel()
        autoDel.Filter = "DemoLib"
        autoDel.Main()

        Assert.False(Exists(ClsidRef) Or Exists(InterfaceRef) Or Exists(WowClsidRef) Or Exists("TypeLib\" & LibGuid))
    End Sub

    <Fact>
    Sub ContextMenuVerbsAreWrittenForDllAndOcxAndRemovedAgain()
        ' The command values are checked by their ending only, because they begin with a path that
        ' depends on the system.
        Assert.True(createExtentionContextmenu())

        Assert.Equal("ocxfile", Registry.ClassesRoot.OpenSubKey(".ocx").GetValue(""))
        For Each sClass In {"dllfile", "ocxfile"}
            Assert.EndsWith(" /k /i ""%1""", Registry.ClassesRoot.OpenSubKey(sClass & "\Shell\infoCOMServer\command").GetValue(""))
            Assert.EndsWith("regsvr32.exe ""%1""", Registry.ClassesRoot.OpenSubKey(sClass & "\Shell\regCOMServer\command").GetValue(""))
            Assert.EndsWith("regsvr32.exe /u ""%1""", Registry.ClassesRoot.OpenSubKey(sClass & "\Shell\unregCOMServer\command").GetValue(""))
        Next

        ' The flag is set before the call; under that state delExtentionContextmenu(False) is
        ' expected to return True and leave both Shell keys with no subkeys.
        COM_Server_deregistrieren.My.MyProject.Application.bTemporaryContextmenuIsSet = True
        Assert.True(delExtentionContextmenu(False))
        Assert.Empty(Registry.ClassesRoot.OpenSubKey("dllfile\Shell").GetSubKeyNames())
        Assert.Empty(Registry.ClassesRoot.OpenSubKey("ocxfile\Shell").GetSubKeyNames())
    End Sub

    <Fact>
    Sub FileInfoReadsVersionResourcePeHeaderAndTheRegisteredTypeLibrary()
        Dim sExe As String = GetType(frmAusgabe).Assembly.Location
        ' Registering the test's own executable as OtherLib's win32 file lets COMFileInfo report
        ' that library's GUID and version 2.1 for the file.
        Registry.ClassesRoot.CreateSubKey(OtherLib & "\2.1\0\win32").SetValue("", sExe)

        Dim info As New COMFileInfo(sExe)

        Assert.Equal("1.0.0.0", info.Version)
        Assert.Equal("belnetor GmbH", info.Company)
        Assert.Equal("COM-Server deregistrieren", info.Description)
        Assert.Equal("0x00400000", info.BaseAdd)
        ' The unpatched file gives "os_win32"; the next test patches the same field to get the NT
        ' value.
        Assert.Equal("os_win32", info.BuildFor)
        Assert.Equal("{99999999-2222-3333-4444-555555555555}", info.GUID)
        Assert.Equal("2.1", info.GblVersion)
    End Sub

    <Fact>
    Sub FileInfoNamesTheNtWindows32Target()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "ComServer.Tests-nt32.dll")
        Dim abFile() As Byte = IO.File.ReadAllBytes(GetType(frmAusgabe).Assembly.Location)
        ' dwFileOS follows the VS_FIXEDFILEINFO signature at +32: VOS_NT (&H40000) + VOS__WINDOWS32 (4).
        For i As Integer = 0 To abFile.Length - 36 Step 4
            If BitConverter.ToUInt32(abFile, i) = &HFEEF04BDUI Then BitConverter.GetBytes(&H40004).CopyTo(abFile, i + 32)
        Next
        IO.File.WriteAllBytes(sFile, abFile)

        Assert.Equal("os_nt_win32", New COMFileInfo(sFile).BuildFor)
    End Sub

    <Fact>
    Sub RegisterAndDeregisterRunRegsvr32OnTheFile()
        ' The code starts Environment.SystemDirectory & "\regsvr32.exe"; on Mono that is "/regsvr32.exe".
        IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ComServerToolTests).Assembly.Location), "regsvr32.exe"), "/regsvr32.exe", True)
        Dim sDll As String = GetType(DemoServer).Assembly.Location
        Dim sClsid As String = "CLSID\{0F1E2D3C-4B5A-4968-8776-A5B4C3D2E1F0}"

        register(sDll)
        Assert.Equal("ComServerTests.DemoServer", Registry.ClassesRoot.OpenSubKey(sClsid & "\ProgId").GetValue(""))
        Assert.Equal(sDll, Registry.ClassesRoot.OpenSubKey("TypeLib\{6C0B9A4E-3D2F-4E1A-9B8C-7A6D5E4F3C21}\1.0\0\win32").GetValue(""))

        deregister(sDll)
        Assert.False(Exists(sClsid))
        Assert.False(Exists("TypeLib\{6C0B9A4E-3D2F-4E1A-9B8C-7A6D5E4F3C21}\1.0"))
    End Sub
End Class
