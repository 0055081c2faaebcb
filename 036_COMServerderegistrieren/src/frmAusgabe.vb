' Lists the COM type libraries registered under HKEY_CLASSES_ROOT\TypeLib, lets the user narrow
' them with a wildcard filter and tick entries, and then searches and deletes the registry
' references of the ticked entries. getTypeLibraries reads the registry into the shared
' goLstTypeLibraryCol, FilterTypeLibs derives the working set molstTypeLibEntryCol from it, and
' Fill_ListViewTypeLib shows that working set. Ticking list items sets IsSelected on entries,
' which RefreshTreeView and the reference search then read. Startup, the filter buttons and
' RefreshAll repeat the load, filter and fill steps in that order. Menu items also switch the
' context menu extension, regsvr32 use and the bOs32Bit/bOs64Bit flags.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Public Class frmAusgabe

    Public bClose As Boolean = False
    ''' <summary>
    ''' Holds a lowercased Like pattern such as "*excel*", or Nothing when no filter applies; it
    ''' starts from the current abaFilter.
    ''' </summary>
    Public sFilter As String = abaFilter
    ''' <summary>
    ''' While true, ItemChecked skips the tree refresh, and Fill_ListViewTypeLib checks every item
    ''' it adds.
    ''' </summary>
    Public bSelectAll As Boolean = False
    ''' <summary>
    ''' When unfiltered this is the same collection object as goLstTypeLibraryCol, so changes to one
    ''' show in the other.
    ''' </summary>
    Public molstTypeLibEntryCol As TypeLibEntryCol

    ''' <summary>
    ''' Stays true until a checked list item matches an entry, and RefreshTreeView draws nothing
    ''' while it is true.
    ''' </summary>
    Dim bFirstStart As Boolean = True
    Dim bFirstThreadReady As Boolean

    Dim OSQuestion As ReturnValueArchitectureQuestion
    Dim bOsQuestionAsked As Boolean

    Private Sub frmAusgabe_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        taskbar.Icon = New Icon(Me.Icon, New Size(16, 16))

        ' Turns off the check that throws when controls are accessed from a thread other than the
        ' one that created them.
        CheckForIllegalCrossThreadCalls = False

        ' Mono's X11 forms take no input after a form first shown disabled is enabled again, so the
        ' form is shown enabled and Shown disables it while it loads.
        Me.Enabled = True

    End Sub


    Private Sub frmAusgabe_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim rK As RegistryKey

        ' Input stays blocked while loading; Fill_ListViewTypeLib enables the form again at its
        ' end.
        Me.Enabled = False
        ' The detected architecture preselects the matching option; if neither value comes back,
        ' no option is selected.
        If checkOsArchitectureConsole() = ReturnValueOsArchitecture.Bit32 Then
            opt32Bit.Select()
        ElseIf checkOsArchitectureConsole() = ReturnValueOsArchitecture.Bit64 Then
            opt64Bit.Select()
        End If

        rK = Registry.ClassesRoot
        lblSTSStatus.Text = "Lade..."
        ' Lets the status text paint before the blocking registry scan starts.
        Application.DoEvents()

        getTypeLibraries()

        ' A SecurityException raised while filtering or filling shows the message with the TypeLib
        ' key path and closes the form.
        Try
            FilterTypeLibs(abaFilter)
            Fill_ListViewTypeLib()

        Catch ex As System.Security.SecurityException
            abaMessage(abaReplace(My.Resources.m016, "HKEY_CLASSES_ROOT\TypeLib"), "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Me.Close()

        End Try


    End Sub

    Private Sub frmAusgabe_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()

    End Sub

    Private Sub cmdFilter_Click(sender As Object, e As EventArgs) Handles cmdFilter.Click
        ' When a filter exists, the input box is prefilled with the stored pattern, asterisks
        ' included.
        Dim bDoFilter As Boolean = Not sFilter Is Nothing
        Dim sSearch As String

        Me.Enabled = False
        Me.Refresh()
        sSearch = InputBox("Geben sie einen Suchbegriff ein!", "Filtern", IIf(bDoFilter, sFilter, ""))

        ' An empty answer, which is also what Cancel returns, leaves the current filter and list
        ' unchanged.
        If sSearch <> "" Then
            lstDel.Items.Clear()
            ' Searching "Office" gives "*office*"; the lowercase form matches the lowercased names
            ' FilterTypeLibs compares, and abaFilter keeps it so RefreshAll reapplies it.
            sFilter = "*" & sSearch & "*"
            sFilter = sFilter.ToLower
            abaFilter = sFilter

            FilterTypeLibs(sFilter)
            Fill_ListViewTypeLib()

            lblFilter.Text = "Gefiltert"
            cmdDelFilter.Enabled = True

        End If

        Me.Enabled = True

    End Sub

    Private Sub cmdDelFilter_Click(sender As Object, e As EventArgs) Handles cmdDelFilter.Click

        ListViewTypeLib.Items.Clear()
        lstDel.Items.Clear()

        ' With both cleared, FilterTypeLibs makes the whole registry set the working set.
        abaFilter = Nothing
        sFilter = Nothing

        FilterTypeLibs(sFilter)
        Fill_ListViewTypeLib()

        lblFilter.Text = ""
        cmdDelFilter.Enabled = False
        chkSelectAll.Checked = False

    End Sub

    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        RefreshAll()

    End Sub

    Private Sub cmdSearchReferences_Click(sender As Object, e As EventArgs) Handles cmdSearchReferences.Click
        lblSTSStatus.Text = String.Format("Suche Verweise...")
        Application.DoEvents()

        ' The new instance is replaced at once by the search result.
        Dim tmpRegistrySubKeyCol As New RegistrySubKeyCol

        tmpRegistrySubKeyCol = callSearchReferenzes_NEW(molstTypeLibEntryCol, checkOsArchitecture())
        RefreshlstReferences(tmpRegistrySubKeyCol)
        lblSTSStatus.Text = String.Format("Bereit")
        Application.DoEvents()

    End Sub

    Private Sub cmdDel_Click(sender As Object, e As EventArgs) Handles cmdDel.Click
        DeleteReferences()

    End Sub

    Private Sub ÖffnenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles menReg.Click
        Me.Enabled = False

        ' The main form is disabled before the modal register dialog opens.
        My.Application.frmRegisterDialog = New frmRegister()
        My.Application.frmRegisterDialog.ShowDialog()

    End Sub

    Private Sub ErweiternToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles menAddExtention.Click
        createExtentionContextmenu()
        My.Application.bTemporaryContextmenuIsSet = True

        menAddExtention.Enabled = False
        menAddPermanentExtention.Enabled = True
        menDelExtention.Enabled = True

        abaMessage(abaReplace(My.Resources.m007, "Temporäres"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

    End Sub

    Private Sub menAddPermanentExtention_Click(sender As Object, e As EventArgs) Handles menAddPermanentExtention.Click

        ' The temporary flag is cleared only when the extension was created, but the permanent
        ' setting and both registry values are written in either case.
        If createExtentionContextmenu() = True Then
            My.Application.bTemporaryContextmenuIsSet = False

        End If

        My.Settings.bPermanentContextmenuIsSet = True

        setAppRegistryValue("sPath", Application.ExecutablePath)
        setAppRegistryValue("sUser", My.User.Name)

        menAddExtention.Enabled = False
        menAddPermanentExtention.Enabled = False
        menDelExtention.Enabled = True

        abaMessage(abaReplace(My.Resources.m007, "Permanentes"), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

    End Sub

    Private Sub menDelExtention_Click(sender As Object, e As EventArgs) Handles menDelExtention.Click

        ' Nothing changes when the deletion reports failure; the permanent state is handled before
        ' the temporary one.
        If delExtentionContextmenu(True) = False Then Exit Sub

        If My.Settings.bPermanentContextmenuIsSet = True Then
            delAppRegistryValue("sPath")
            delAppRegistryValue("sUser")
            My.Settings.bPermanentContextmenuIsSet = False

        ElseIf My.Application.bTemporaryContextmenuIsSet = True Then
            My.Application.bTemporaryContextmenuIsSet = False

        End If

        menAddExtention.Enabled = True
        menAddPermanentExtention.Enabled = True
        menDelExtention.Enabled = False

    End Sub

    Private Sub opt32Bit_CheckedChanged(sender As Object, e As EventArgs) Handles opt32Bit.CheckedChanged

        ' Switching options raises CheckedChanged on both buttons, and each handler sets both
        ' flags, so the flags stay mutually exclusive.
        bOs64Bit = False
        bOs32Bit = True

    End Sub

    Private Sub opt64Bit_CheckedChanged(sender As Object, e As EventArgs) Handles opt64Bit.CheckedChanged

        bOs64Bit = True
        bOs32Bit = False

    End Sub

    Private Sub taskbar_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles taskbar.MouseDoubleClick
        Me.Visible = True

    End Sub

    Private Sub menResized_Click(sender As Object, e As EventArgs) Handles menTaskbarResized.Click
        Me.Visible = True

    End Sub

    Private Sub menCancel_Click(sender As Object, e As EventArgs) Handles menTaskbarClose.Click
        bClose = True
        Me.Close()

    End Sub

    Private Sub BeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles menClose.Click
        bClose = True
        Me.Close()

    End Sub

    Private Sub treeTypeLibEntry_BeforeCollapse(sender As Object, e As TreeViewCancelEventArgs) Handles treeTypeLibEntry.BeforeCollapse
        ' Cancelling every collapse keeps the tree fully expanded.
        e.Cancel = True

    End Sub

    Private Sub menRegsvr32_Click(sender As Object, e As EventArgs) Handles menRegsvr32.Click

        ' Inverts Checked by hand; the CheckedChanged handler copies the new state into
        ' bUseRegsvr32.
        If menRegsvr32.Checked = True Then
            menRegsvr32.Checked = False
        Else
            menRegsvr32.Checked = True
        End If


    End Sub

    Private Sub menRegsvr32_CheckedChanged(sender As Object, e As EventArgs) Handles menRegsvr32.CheckedChanged
        My.Application.bUseRegsvr32 = menRegsvr32.Checked

    End Sub

    ''' <summary>
    ''' Each check change rebuilds the selection from scratch: all entries are cleared, then each
    ''' checked item's text is compared with Like against every entry's string and matching entries
    ''' are selected.
    ''' </summary>
    Private Sub ListViewTypeLib_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListViewTypeLib.ItemChecked
        Dim oCheckedItem As Object
        Dim sTypeLib As String

        lblSTSStatus.Text = ""
        For Each fcolTypeLibEntry As TypeLibEntry In molstTypeLibEntryCol
            fcolTypeLibEntry.IsSelected = False
        Next

        For Each oCheckedItem In ListViewTypeLib.CheckedItems
            sTypeLib = oCheckedItem.text
            For Each fcolTypeLibEntry As TypeLibEntry In molstTypeLibEntryCol
                If fcolTypeLibEntry.ToString() Like sTypeLib Then
                    fcolTypeLibEntry.IsSelected = True
                    bFirstStart = False

                End If
            Next

        Next

        ' During select-all this handler runs once per item, so the tree is rebuilt only once, by
        ' chkSelectAll_CheckedChanged.
        If Not bSelectAll Then
            RefreshTreeView()

        End If

    End Sub

    Private Sub cmdStop_Click(sender As Object, e As EventArgs) Handles cmdStop.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Marks all working-set entries, then refills the list; the refill checks or unchecks each
    ''' item, raising ItemChecked per item, and the tree is drawn once at the end.
    ''' </summary>
    Private Sub chkSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkSelectAll.CheckedChanged
        bSelectAll = chkSelectAll.Checked
        For Each colTypeLibEntry As TypeLibEntry In molstTypeLibEntryCol
            colTypeLibEntry.IsSelected = bSelectAll

        Next

        Fill_ListViewTypeLib()
        RefreshTreeView()


    End Sub

    Public Sub Fill_ListViewTypeLib()

        Me.Enabled = False

        ListViewTypeLib.BeginUpdate()

        ' One progress step per entry, so the bar fills when the loop ends.
        pbStatus.Maximum = molstTypeLibEntryCol.Count
        ListViewTypeLib.Items.Clear()

        'TypeLibraryCollektion sortieren
        For Each fctTypeLibEntry As TypeLibEntry In molstTypeLibEntryCol.OrderByDescending(Function(fctSubKey) fctSubKey.File)

            SyncLock (ListViewTypeLib.Items)
                Dim Item = New ListViewItem(fctTypeLibEntry.ToString)

                ListViewTypeLib.Items.Add(Item)
                ' The Tag keeps the entry so DeleteReferences can read its file after deletion.
                Item.Tag = fctTypeLibEntry
                Item.SubItems.Add(fctTypeLibEntry.File)

                ' Setting Checked raises ItemChecked, which recomputes the selection.
                If bSelectAll Then
                    Item.Checked = True
                Else
                    Item.Checked = False
                End If

            End SyncLock

            pbStatus.PerformStep()

        Next

        ListViewTypeLib.Sorting = Windows.Forms.SortOrder.Ascending
        ListViewTypeLib.Sort()

        pbStatus.Value = 0

        lblSTSStatus.Text = "Bereit"
        Application.DoEvents()

        ListViewTypeLib.EndUpdate()

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds one TypeLibEntry per GUID and version subkey, so a GUID key with versions 1.0 and 2.0
    ''' gives two entries; entries that Contains already reports are skipped.
    ''' </summary>
    Public Sub getTypeLibraries()
        'Objekte reinitialisieren oder anlegen
        If goLstTypeLibraryCol Is Nothing Then
            goLstTypeLibraryCol = New TypeLibEntryCol
        Else
            ' When no filter applies, the working set is this same object, so it is empty too
            ' until FilterTypeLibs runs again.
            goLstTypeLibraryCol.Clear()
        End If

        Dim tmpNewEntry As TypeLibEntry
        Dim rK As Microsoft.Win32.RegistryKey

        rK = Registry.ClassesRoot.OpenSubKey("TypeLib")

        ' The bar advances once per GUID key, not once per version.
        pbStatus.Maximum = rK.SubKeyCount
        lblSTSStatus.Text = "Durchsuche: '" & rK.Name & "'"
        Application.DoEvents()

        For Each sTlbGuid In rK.GetSubKeyNames
            Dim rKSubKey = rK.OpenSubKey(sTlbGuid)

            For Each sTlbVersion In rKSubKey.GetSubKeyNames
                tmpNewEntry = New TypeLibEntry(sTlbGuid, sTlbVersion)
                If goLstTypeLibraryCol.Contains(tmpNewEntry) = False Then
                    goLstTypeLibraryCol.Add(tmpNewEntry)

                End If
            Next
            pbStatus.PerformStep()

            ' Each GUID subkey handle is closed before the next is opened.
            rKSubKey.Close()
            rKSubKey = Nothing

        Next

        rK.Close()
        rK = Nothing

        pbStatus.Value = 0

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Rebuilds the tree with a "TypeLib" root node and one child from getTreeNode for each
    ''' selected entry.
    ''' </summary>
    Public Sub RefreshTreeView()
        'Node = Zweig im TreeView

        Dim nodMainNode As New TreeNode("TypeLib")      'Hauptnode
        Dim nodChildNodes As New TreeNode               'leerer Subnode; nur zum Umwandeln vom TypeLibEntry

        lblSTSStatus.Text = ""
        treeTypeLibEntry.Nodes.Clear()

        ' The tree is cleared first, so it stays empty until a user selection exists.
        If bFirstStart = True Then
            Exit Sub

        End If

        treeTypeLibEntry.Nodes.Add(nodMainNode)

        For Each fcolTypeLibEntry As TypeLibEntry In molstTypeLibEntryCol
            If fcolTypeLibEntry.IsSelected Then

                ' If getTreeNode throws, a message is shown and the application restarts.
                Try
                    nodMainNode.Nodes.Add(fcolTypeLibEntry.getTreeNode())
                Catch ex As Exception
                    MsgBox("Für den Ausgewählten Eintrag konnte keine TypeLibrary gefunden werden." & vbCr &
                           "Das Programm muss neu gestartet werden.", vbOKOnly + vbCritical, "NullReferenceException")
                    Application.Restart()

                End Try

                treeTypeLibEntry.ExpandAll()

            End If

        Next

    End Sub

    ''' <summary>
    ''' Shows the found registry keys in lstDel, with the key text, the name or an empty column, and
    ''' a tick taken from IsSelected; each key is also written to the log.
    ''' </summary>
    Public Sub RefreshlstReferences(RegistrySubKeyCol As RegistrySubKeyCol)
        ' The builder is never cleared, so each writeLog call receives every line so far; the
        ' third key logs three lines.
        Dim sLog As New System.Text.StringBuilder

        lstDel.Items.Clear()

        pbStatus.Maximum = RegistrySubKeyCol.Count
        For Each fctSubKey As RegistrySubKey In RegistrySubKeyCol

            ' Id, key and name are appended with no separator between them.
            sLog.AppendFormat("{0}", fctSubKey.Id)
            sLog.AppendFormat("{0}", fctSubKey.Key)
            sLog.AppendFormat("{0}", fctSubKey.Name)
            sLog.AppendLine()
            writeLog(sLog.ToString)

            Dim NewItem = New ListViewItem(fctSubKey.Key)
            If fctSubKey.Name IsNot Nothing Then
                NewItem.SubItems.Add(fctSubKey.Name.ToString())
            Else
                NewItem.SubItems.Add("")
            End If

            NewItem.Checked = fctSubKey.IsSelected
            lstDel.Items.Add(NewItem)

            pbStatus.PerformStep()

        Next

        pbStatus.Value = 0

    End Sub

    Private Sub DeleteReferences()
        Dim count As Integer
        Dim oCheckedItem As Object
        Dim fct As TypeLibEntry
        Dim sTypeLibs As String


        ' With no references listed yet, the search runs first so the confirmation count reflects
        ' its result.
        If lstDel.Items.Count = 0 Then
            Dim tmpRegistrySubKeyCol As New RegistrySubKeyCol

            tmpRegistrySubKeyCol = callSearchReferenzes_NEW(molstTypeLibEntryCol, checkOsArchitecture())
            RefreshlstReferences(tmpRegistrySubKeyCol)

        End If

        lblSTSStatus.Text = "Lösche Schlüssel..."

        ' The message shows how many items are checked; only a No answer stops the deletion.
        Select Case abaMessage(abaReplace(My.Resources.m015, lstDel.CheckedItems.Count.ToString), "", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)
            Case DialogResult.Yes

            Case DialogResult.No
                Exit Sub

        End Select

        count = lstDel.CheckedItems.Count

        pbStatus.Maximum = count
        For i = 0 To count - 1
            ' sFindSubKeyName turns each checked item's text into the subkey name passed to
            ' delSubKeys.
            delSubKeys(sFindSubKeyName(lstDel.CheckedItems(i).Text))

            pbStatus.PerformStep()

        Next

        ' Reloads the registry and refills the list, so the following loop reads the checks of the
        ' refreshed list.
        RefreshAll()
        Me.Refresh()

        lblSTSStatus.Text = "Bereit"
        pbStatus.Value = 0

        'Für alle gelöschten TL eine Messagebox ausgeben
        For Each oCheckedItem In ListViewTypeLib.CheckedItems
            fct = oCheckedItem.Tag
            sTypeLibs = String.Format("{0};", fct.File)
            abaMessage(abaReplace(My.Resources.m014, sTypeLibs.Remove(sTypeLibs.Length - 1)), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

        Next

    End Sub

    ''' <summary>
    ''' Clears all three views, then reloads, filters and fills them in that order.
    ''' </summary>
    Private Sub RefreshAll()
        ListViewTypeLib.Items.Clear()
        treeTypeLibEntry.Nodes.Clear()
        lstDel.Items.Clear()

        getTypeLibraries()

        ' The filter comes from abaFilter, while the label depends on the field sFilter.
        FilterTypeLibs(abaFilter)
        Fill_ListViewTypeLib()

        If sFilter IsNot Nothing Then
            lblFilter.Text = "Gefiltert"
        Else
            lblFilter.Text = ""
        End If

    End Sub 'RefreshAll

    ''' <summary>
    ''' The parameter hides the field of the same name, so the field itself is not changed here.
    ''' </summary>
    Private Sub FilterTypeLibs(Optional ByVal sFilter As String = Nothing)
        molstTypeLibEntryCol = New TypeLibEntryCol

        If Not sFilter Is Nothing Then
            For Each fcolTypeLibEntry As TypeLibEntry In goLstTypeLibraryCol
                ' Entry names are lowercased to match the lowercase pattern, so the filter ignores
                ' case.
                If fcolTypeLibEntry.ToString.ToLower Like sFilter Then
                    molstTypeLibEntryCol.Add(fcolTypeLibEntry)

                End If
            Next

            ' Enabled whenever a pattern applies, including at startup when abaFilter already
            ' holds one.
            cmdDelFilter.Enabled = True
        Else
            molstTypeLibEntryCol = goLstTypeLibraryCol

        End If

    End Sub 'FilterTypeLibs

End Class
